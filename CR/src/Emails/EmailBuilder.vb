' Builds a MailMessage from an IMessage, configures an SmtpClient for the server type in the
' stored details, and sends it. Outcomes are logged through LoggingClass and reported via the
' Boolean result, the ByRef error string and message.MessageSent. SendTestMessage wraps
' SendMessage around a message from the overridable GetTestMessage. EmailserverDetails must be set
' before sending. Subclasses can override the test message and each of the three client setups.
Imports System.Windows.Forms
Imports System.Net
Imports System.Net.Mail
Imports CR.Logging

Namespace Emails

Public Class EmailBuilder

    Inherits LoggingClass

    Private _EmailserverDetails As IEmailserverDetails



    Private Shared _inst As EmailBuilder
    ''' <summary>
    ''' The shared instance is built with the parameterless constructor, so its EmailserverDetails
    ''' starts as Nothing and must be assigned before SendMessage.
    ''' </summary>
    Public Shared ReadOnly Property Inst As EmailBuilder
        Get
            If _inst Is Nothing Then
                _inst = New EmailBuilder
            End If
            Return _inst
        End Get
    End Property

    Private Sub New()

    End Sub

    Sub New(smptDetails As IEmailserverDetails)
        _EmailserverDetails = smptDetails
    End Sub

    Protected Overridable Function GetTestMessage(sitename As String, destination As String, application As String) As IMessage
        Return New Reg.TestMessage(sitename, destination, application)
    End Function

    Public Function SendTestMessage(ByRef serr As String, sitename As String, destination As String, Optional applicationname As String = "") As Boolean
        Try
            If applicationname = "" Then
                ' An empty application name falls back to the product name from the assembly info.
                applicationname = My.Application.Info.ProductName
            End If


            Dim message As IMessage = GetTestMessage(sitename, destination, applicationname)

            Dim rval As Boolean = SendMessage(message, serr)


            ' serr is ByRef and is only written by SendMessage on failure, so this logs whatever
            ' text it holds after the call.
            If serr <> "" Then
                LogAlways("sending test message" + serr)
            End If
            Return rval

        Catch ex As Exception
            LogException("sending test message", ex)
        End Try
        Return False
    End Function

    Public Function SendMessage(message As IMessage, ByRef serror As String) As Boolean
        Dim destination As String = ""
        Try


            Dim mail As New MailMessage
            mail.From = New MailAddress(_EmailserverDetails.AddressFrom)

            Dim dlist As List(Of String) = message.DestinationList
            Dim dest As String


            ' Each address is trimmed before it is added. destination gathers them as "a;b;" only
            ' for the log and error text.
            For icount As Integer = 0 To dlist.Count - 1
                dest = Trim(dlist(icount))
                destination = destination + dest + ";"
                mail.To.Add(dest)
            Next

            mail.Subject = message.Subject
            ' The message's Footer supplies the whole mail body.
            mail.Body = message.Footer
            If message.AtachmentObjects IsNot Nothing Then
                For Each atobj As IAttachmentCreator In message.AtachmentObjects
                    If atobj IsNot Nothing Then
                        Dim err As String = ""
                        Dim attachment As Attachment = atobj.CreateAttachment(err)
                        If attachment IsNot Nothing Then
                            mail.Attachments.Add(attachment)
                        Else
                            ' An attachment that fails is logged and skipped, and the mail is
                            ' still sent without it.
                            LogAlways(err)
                        End If
                    End If
                Next
            End If

            Dim client As SmtpClient
            client = New SmtpClient(_EmailserverDetails.SMTPServer)
            Try

                ' Buildsmpt changes the client in place, so its return value is not needed.
                Buildsmpt(client, _EmailserverDetails)

                client.Send(mail)

            Finally
                ' Runs whether or not Send succeeds. Disposing each attachment also releases the
                ' streams from CSVAttachmentCreator.
                client.Dispose()
                For Each att As Attachment In mail.Attachments
                    att.Dispose()
                Next
                mail.Dispose()
            End Try
            LogInDebug("Email Sent " + destination + "  " + message.Subject)
            ' Sent is recorded only after Send returns. Any exception, including a Nothing
            ' DestinationList or details object, ends up in the Catch block with MessageSent
            ' False.
            message.MessageSent = True
            Return True
        Catch ex As Exception
            LogException("sending email", ex)
            Dim innermess As String = ""
            If ex.InnerException IsNot Nothing Then
                innermess = ex.InnerException.Message
            End If
            ' Adds the inner exception's message, because SMTP failures often carry the useful
            ' detail there.
            serror = "Error creating email " + ex.Message + " " + innermess + "  to " + destination
            message.MessageSent = False
        End Try
        Return False
    End Function
    Public Property EmailserverDetails() As IEmailserverDetails
        Get
            Return _EmailserverDetails
        End Get
        Set(ByVal value As IEmailserverDetails)
            _EmailserverDetails = value
        End Set
    End Property

    Private Function Buildsmpt(client As SmtpClient, value As ISMPTDetails) As SmtpClient

        ' An SmptType not listed here leaves the client exactly as constructed.
        Select Case value.SmptType
            Case SMPTType.Gmail
                Return GetGmailSMPT(client, value)
            Case SMPTType.DefaultSMPT
                Return GetDefaultSMPT(client, value)
            Case SMPTType.Default_With_Identification
                Return GetSMPTDefaultwithAuthentication(client, value)
        End Select

    End Function

    Protected Overridable Function GetDefaultSMPT(client As SmtpClient, value As ISMPTDetails) As SmtpClient

        ' -1 means no port was configured, so the SmtpClient default (25) stays in effect.
        If value.SMPTPort <> -1 Then
            client.Port = value.SMPTPort
        End If
        Return client
    End Function

    Protected Overridable Function GetGmailSMPT(client As SmtpClient, value As ISMPTDetails) As SmtpClient

        Dim nc As New NetworkCredential(value.SMTPUserName, value.Password)
        client.UseDefaultCredentials = False
        client.Credentials = nc
        If value.SMPTPort <> -1 Then
            client.Port = value.SMPTPort
        Else
            ' Without a configured port, Gmail uses 587, with SSL switched on below.
            client.Port = 587
        End If
        client.EnableSsl = True
        Return client
    End Function

    Protected Overridable Function GetSMPTDefaultwithAuthentication(client As SmtpClient, value As ISMPTDetails) As SmtpClient

        ' Sets credentials only. The port and SSL keep the SmtpClient defaults.
        Dim nc As New NetworkCredential(value.SMTPUserName, value.Password)
        client.UseDefaultCredentials = False
        client.Credentials = nc

        Return client
    End Function
End Class
End Namespace
