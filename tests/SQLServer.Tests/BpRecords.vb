Imports CR.Connections
Imports SQLLib.ObjectBased
Imports SQLLib.Serv

' Bpobject records (a region and its customers; BPRecord is in SQLLib.Tests' Records.vb) and the service DBFGen runs
' its commands through. Region has no Custs list here, unlike SQLLib.Tests' one: DBFuncs.SaveObject would write it
' as a column.

Public Class Region
    Inherits BPRecord
    Public Class Holder
        Inherits BPHolder
        Public RName As New BuilderProp("RName")
        Public Sub New()
            MyBase.New(GetType(Region))
        End Sub
    End Class
    Public Property RName As String
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Regions"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "RegionID"
        End Get
    End Property
    Public Overrides Function GetNewBPholder() As BPHolder
        Return New Holder
    End Function
End Class

Public Class Cust
    Inherits BPRecord
    Public Class Holder
        Inherits BPHolder
        Public Name As New BuilderProp("Name")
        Public Region As New ParentProp("Region")
        Public Sub New()
            MyBase.New(GetType(Cust))
        End Sub
    End Class
    Public Property Name As String
    Public Property Region As Region
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Cust"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "CustID"
        End Get
    End Property
    Public Overrides Function GetNewBPholder() As BPHolder
        Return New Holder
    End Function
End Class

Public Class ExService
    Inherits SimpleExService
    Protected Overrides Function GetConData() As IConnectionData
        Return Db.Con
    End Function
End Class
