' Describes an email message: recipient list, subject, footer, attachment creators and a flag
' recording whether it was sent.
Imports CR.Files.Folders
Imports System.Net.Mail
Imports System.Xml.XPath
Imports System.Security
Imports CR.IO
Namespace Emails
Public Interface IMessage

    Property DestinationList As List(Of String)
    Property Subject As String
    Property Footer As String
    Property MessageSent As Boolean
    Property AtachmentObjects As List(Of IAttachmentCreator)
End Interface
End Namespace
