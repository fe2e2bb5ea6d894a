Imports System.Net.Mail
Namespace Emails
''' <summary>
''' If this object is a string it has to be shorter than the name of the file so make sure the file name is at least 11 chars
''' </summary>
Public Interface IAttachmentCreator
    ''' <summary>
    ''' serr is ByRef so error text can be returned to the caller.
    ''' </summary>
    Function CreateAttachment(ByRef serr As String) As System.Net.Mail.Attachment
End Interface
Public Interface IFileAtachmentCreator
    Inherits IAttachmentCreator
    ''' <summary>
    ''' Writes the file named by FileName; serr carries any error text back.
    ''' </summary>
    Sub CreatFile(ByRef serr As String)
    Property FileName As String
End Interface
Public Interface ICSVCreator
    Function GetCSVString() As String
End Interface
End Namespace
