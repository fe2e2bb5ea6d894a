' Builds and sends SMTP email. A Message collects destination addresses and attachment creators.
' Send turns it into a MailMessage: it adds trimmed recipients, asks each creator for an
' attachment, and copies Subject and Footer into the subject and body. It then hands the mail to
' an SmtpClient subclass configured from the server settings. Attachments are disposed in a
' Finally, so this happens on success and on failure, and the outcome is both returned and stored
' in the message's messageSent flag. SetSettings swaps in a new client when settings change, and
' SendTest runs a TestMessage through the same path.
Imports System.IO
Imports System.Net.Mail

Namespace Emails

    Public Class EmailCreator
        Inherits CR.Logging.LoggingClass

        ''' <summary>
        ''' Buidattachments treats a Nothing result from CreateAttachment as a failure and logs
        ''' whatever text was put in serr. Name is only used in the log entry when CreateAttachment
        ''' throws.
        ''' </summary>
        Public Interface IAttachmentCreator
            Function CreateAttachment(ByRef serr As String) As System.Net.Mail.Attachment
            ReadOnly Property Name As String

        End Interface

        Public Interface IAttachmentCreatorwithfilename
            Inherits IAttachmentCreator
            Function GetFilename() As String
            Function GetCSVString() As String
            Sub CreatFile(sfileName As String, ByRef serr As String)
        End Interface

        Public Interface IEmailUser
            Property EmailAddress As String
        End Interface
        Public Interface IEmailUserwithID
            Inherits IEmailUser
            Property UserId As String
            Property ShouldRecieveEmail As Boolean
        End Interface

        Public Interface IEmailserverSettings
            Inherits ISMPTSetting
            Property AddressFrom As String


        End Interface

        ''' <summary>
        ''' A Port of -1 means no port is set explicitly; SmptClientHolder then keeps the SmtpClient
        ''' default, or uses 587 when IsGmail is set.
        ''' </summary>
        Public Interface ISMPTSetting
            Property Hostname As String
            Property UserName As String
            Property Password As String
            Property Port As Integer
            Property IsGmail As Boolean
        End Interface

        ''' <summary>
        ''' Destinations and attachment creators only accumulate here and are not checked. An
        ''' address is first validated when Send calls AddDestinations, and a bad one makes the
        ''' whole send fail.
        ''' </summary>
        Public Class Message

            Protected _destinations As New List(Of String)
            Protected _attachmentObjects As New List(Of IAttachmentCreator)
            Public Property messageSent As Boolean
            Public Overridable Property Subject As String
            Public Overridable Property Footer As String

            Public Sub AddDestination(ByVal dest As String)
                _destinations.Add(dest)
            End Sub


            Public Sub AddDestination(ByVal user As IEmailUser)
                _destinations.Add(user.EmailAddress)
            End Sub

            Public Sub SetDestinationsFromUsers(Of t As IEmailUser)(lstUser As IList(Of t))
                For Each user In lstUser
                    Me._destinations.Add(user.EmailAddress)
                Next
            End Sub

            ''' <summary>
            ''' Keeps the caller's list object rather than a copy, so later AddDestination calls
            ''' also append to that list.
            ''' </summary>
            Public Sub SetDestinations(ByVal dest As List(Of String))
                _destinations = dest
            End Sub


            Friend Function AddDestinations(ByVal mail As MailMessage) As String

                Dim res = ""
                For Each dest In _destinations
                    res = res & Trim(dest) & ";"
                    mail.To.Add(Trim(dest))
                Next

                Return res
            End Function


            Public Sub AddAttachment(ByVal ac As IAttachmentCreator)
                _attachmentObjects.Add(ac)

            End Sub


            ''' <summary>
            ''' Nothing entries are skipped. A failed creator is logged through ec and the loop
            ''' moves on, so the mail is still sent without that attachment. serr keeps the last
            ''' failure text and reaches Send's caller even when Send returns True.
            ''' </summary>
            Friend Sub Buidattachments(ByVal ec As EmailCreator, ByVal mail As MailMessage, ByRef serr As String)

                For Each Attachmentcreator In _attachmentObjects
                    If Not Attachmentcreator Is Nothing Then
                        Try
                            Dim file = Attachmentcreator.CreateAttachment(serr)
                            If Not file Is Nothing Then
                                mail.Attachments.Add(file)
                            Else
                                ec.LogAlways(serr)
                            End If
                        Catch ex As Exception
                            ec.LogException("building attachement" & Attachmentcreator.Name, ex)
                        End Try
                    End If
                Next
            End Sub


            ''' <summary>
            ''' Disposes every attachment currently on the mail, which releases any streams they
            ''' hold. Send calls this after sending and again in its Finally.
            ''' </summary>
            Public Overridable Sub DisposeAttachments(ByVal mail As System.Net.Mail.MailMessage)

                For Each a In mail.Attachments
                    a.Dispose()
                Next
            End Sub

        End Class

        ''' <summary>
        ''' The Subject and Footer setters discard the value, so the text is always built from the
        ''' site name and application given to the constructor.
        ''' </summary>
        Public Class TestMessage
            Inherits Message
            Private _sitename As String
            Private _application As String
            Public Sub New(ByVal sitename As String, ByVal destination As String, ByVal application As String)
                _sitename = sitename
                AddDestination(destination)
                _application = application
            End Sub
            Public Overrides Property Subject As String
                Get
                    Return _sitename & " - " & _application & " Test message "
                End Get
                Set(value As String)

                End Set
            End Property

            Public Overrides Property Footer As String
                Get
                    Return "This is only a test "
                End Get
                Set(value As String)

                End Set
            End Property
        End Class


        Private _client As SmptClientHolder
        Protected _settings As IEmailserverSettings

        Public Sub New(ByVal value As IEmailserverSettings)

            _settings = value
            _client = New SmptClientHolder(value)
        End Sub

        ''' <summary>
        ''' Builds the replacement client before disposing the old one, so _client never refers to a
        ''' disposed client.
        ''' </summary>
        Public Sub SetSettings(ByVal value As IEmailserverSettings)
            _settings = value
            Dim oldClient = _client
            _client = New SmptClientHolder(value)
            If oldClient IsNot Nothing Then oldClient.Dispose()
        End Sub


        ''' <summary>
        ''' A blank applicationname falls back to the product name of the running application. serr
        ''' is logged whenever it is non-empty, because Send can fill it even when it returns True.
        ''' </summary>
        Public Function SendTest(ByVal sitename As String, destination As String, ByRef serr As String, Optional applicationname As String = "") As Boolean
            Try
                If applicationname = "" Then applicationname = My.Application.Info.ProductName
                Dim t As New TestMessage(sitename, destination, applicationname)
                Dim res = Me.Send(t, serr)
                If serr <> "" Then
                    LogAlways("sending test message" & serr)
                End If
                Return res
            Catch ex As Exception
                LogException("sending test message", ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Returns True only when SmtpClient.Send completes. Any exception puts its message in
        ''' serror, sets messageSent to False and returns False. An attachment failure alone does
        ''' not stop the send.
        ''' </summary>
        Public Overridable Function Send(ByVal message As Message, ByRef serror As String) As Boolean

            Dim sDestinations = ""
            Dim mail = New MailMessage()
            Try

                mail.From = New MailAddress(_settings.AddressFrom)

                sDestinations = message.AddDestinations(mail)
                message.Buidattachments(Me, mail, serror)

                mail.Subject = message.Subject
                mail.Body = message.Footer


                ' The attachments must still be open here, because the client reads their content
                ' while sending; disposing them comes only afterwards.
                _client.Send(mail)
                message.DisposeAttachments(mail)


                LogAlways("Email Sent " & sDestinations & "  " & message.Subject)
                message.messageSent = True
                Return True
            Catch ex As Exception
                serror = ex.Message
                LogException("sending email", ex)
                message.messageSent = False
                Return False
            Finally
                message.DisposeAttachments(mail)
            End Try

        End Function


        ''' <summary>
        ''' Settings are applied once in the constructor, so changed settings take effect only
        ''' through SetSettings, which builds a new holder.
        ''' </summary>
        Protected Class SmptClientHolder
            Inherits SmtpClient
            Public Sub New(ByVal value As ISMPTSetting)
                MyBase.New(value.Hostname)
                If value.Port <> -1 Then
                    Me.Port = value.Port
                End If

                If value.IsGmail Then
                    ' Example: IsGmail True with Port -1 gives port 587 with SSL. IsGmail True
                    ' with Port 465 keeps 465, and SSL is still turned on.
                    If value.Port = -1 Then Me.Port = 587
                    EnableSsl = True
                End If


                ' With an empty UserName no credentials are set and the client keeps its defaults.
                ' Password is only used when a user name is present.
                If value.UserName <> "" Then

                    Dim credential = New System.Net.NetworkCredential(value.UserName, value.Password)
                    Me.UseDefaultCredentials = False
                    Me.Credentials = credential

                End If
            End Sub
        End Class

    End Class
End Namespace
