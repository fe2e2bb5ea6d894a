' Defines the contract for an archivable record: a settable archive date and a Long ID, each
' paired with a read-only string property, plus a way to set the primary-key field name.
Imports SQLLib.Serv

Namespace Archiving
Public Enum ArchivTableType
  DateTime = 1
  LongId = 2
  Date_and_Id = 3
End Enum
Public Interface IArchiveObject
  Inherits ITableNameSetter

  Property ArchDateTime As Date
  ReadOnly Property GetStartLetters As String

  ReadOnly Property ArchDataTimeProperty As String
  Property ArchiveID As Long
  ReadOnly Property ArchiveIDProperty As String

End Interface

Public Interface ITableNameSetter
    Sub SetPrimaryKeyName(fieldName As String)
End Interface
End Namespace
