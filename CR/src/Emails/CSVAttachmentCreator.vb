' Turns the text from an ICSVCreator into either an in-memory mail attachment or a file on disk,
' both named by _FileName. Errors are reported through the ByRef serr string instead of being
' thrown.
Imports System.Net.Mail
Imports System.IO
Imports System.Text

Namespace Emails
Public Class CSVAttachmentCreator
    Implements IFileAtachmentCreator

    Private _csvb As ICSVCreator
    Private _FileName As String

    Public Property FileName() As String Implements IFileAtachmentCreator.FileName
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    Sub New(csvb As ICSVCreator, FileName As String)
        _csvb = csvb
        _FileName = FileName
    End Sub

    Public Function CreateAttachment(ByRef serr As String) As Net.Mail.Attachment Implements IAttachmentCreator.CreateAttachment
        Try
            Dim csvtxt As String = _csvb.GetCSVString()

            ' ASCII encoding turns each character outside the 7-bit range into '?'.
            Dim chrs As Byte() = System.Text.Encoding.ASCII.GetBytes(csvtxt)

            Dim csv As New MemoryStream(chrs)
            csv.Seek(0, SeekOrigin.Begin)

            ' The attachment holds the MemoryStream, and disposing the attachment releases it. On
            ' failure this returns Nothing with serr naming the file. On success serr is left as
            ' the caller passed it.
            Return New System.Net.Mail.Attachment(csv, _FileName, "application/csv")
        Catch ex As Exception
            serr = _FileName + "  " + ex.Message
        End Try
        Return Nothing
    End Function

    Public Sub CreatFile(ByRef serr As String) Implements IFileAtachmentCreator.CreatFile
        Try
            Dim csvtxt As String = _csvb.GetCSVString()

            ' Deleting first means the append-mode StreamWriter starts from an empty file, so the
            ' file holds only this CSV text.
            If IO.File.Exists(_FileName) Then
                File.Delete(_FileName)
            End If
            Using f As New StreamWriter(_FileName, True)
            f.Flush()
            f.Write(csvtxt)
            f.Close()
            End Using
            serr = ""
        Catch ex As Exception
            serr = ex.Message
        End Try

    End Sub
End Class
End Namespace
