Imports System.Net.Sockets
Imports System.IO
Imports UpgraderApp.Registration

Namespace RegService
''' <summary>
''' One registration client's work, called again and again from its host's thread: ask the
''' registration server (Upstream settings: IPAddress, RegistrationPort) about this group and hand
''' the answer to the host. The request is one line "REG|group|date" (the date from the host's
''' IDateGetter while ISTESTING); the answer is one line, the status name, followed by the licence
''' bytes. Registered stands only with a licence that opens for this site, and none opens here
''' (ServerReply.Encryptedbase), so the client is never registered by any answer.
''' </summary>
Public Class ClientRegistrationServiceFuncs
    Inherits CR.Logging.LoggingClass

    ''' <summary>
    ''' Set by test hosts: the date asked about comes from the host's IDateGetter.
    ''' </summary>
    Public Shared ISTESTING As Boolean

    Private _grand As IRegGrandparent
    Private _parent As Object
    Private _settings As SULogic.ClientUploadsettings

    Public Sub New(ByVal grand As IRegGrandparent, ByVal parent As Object)
        _grand = grand
        _parent = parent
    End Sub

    Public Sub Init()
        _settings = SULogic.ClientUploadsettings.Deserialise()
    End Sub

    Private Function GetDate() As Date
        If ISTESTING AndAlso TypeOf _parent Is CR.IDateGetter Then Return CType(_parent, CR.IDateGetter).getdate()
        Return Now
    End Function

    Public Sub ThreadFunctions()
        If _settings Is Nothing Then Init()
        Dim dt = GetDate()
        Try
            Using cl As New TcpClient()
                cl.ReceiveTimeout = 5000
                cl.SendTimeout = 5000
                Dim ar = cl.BeginConnect(_settings.IPAddress, _settings.RegistrationPort, Nothing, Nothing)
                If Not ar.AsyncWaitHandle.WaitOne(5000) Then Throw New IOException("no answer within 5 s")
                cl.EndConnect(ar)
                Dim strm = cl.GetStream()
                Dim req = Text.Encoding.ASCII.GetBytes("REG|" & _grand.ApplicationGroup.ToString & "|" & Format(dt, "yyyy-MM-dd") & vbLf)
                strm.Write(req, 0, req.Length)
                Dim ms As New MemoryStream
                strm.CopyTo(ms)
                Dim reply = ms.ToArray()
                Dim nl = Array.IndexOf(reply, CByte(10))
                If nl < 0 Then nl = reply.Length
                Dim sstatus = Text.Encoding.ASCII.GetString(reply, 0, nl).Trim()
                Dim lic As New CR.Bytes.ByteAppender(reply.Skip(nl + 1).ToArray())
                Dim st As RegStatus
                If Not [Enum].TryParse(sstatus, st) Then st = RegStatus.NotKnown
                If st = RegStatus.Registered Then st = CheckLicence(lic)
                LogAlways("registration server " & _settings.IPAddress & ":" & _settings.RegistrationPort & " answered " & st.ToString)
                _grand.SetRegistrationStatus(st, lic)
            End Using
        Catch ex As Exception
            LogAlways("registration server " & _settings.IPAddress & ":" & _settings.RegistrationPort & " could not be reached: " & ex.Message)
            _grand.SetRegistrationStatus(RegStatus.ServerNotReachable, New CR.Bytes.ByteAppender)
        End Try
    End Sub

    ''' <summary>
    ''' A Registered answer stands only with a licence that opens for this site.
    ''' </summary>
    Private Function CheckLicence(ByVal lic As CR.Bytes.ByteAppender) As RegStatus
        If ServerReply.Encryptedbase.DecryptapplicationBa(lic.Buff, SiteName) Is Nothing Then Return RegStatus.NotRegistered
        Return RegStatus.Registered
    End Function

    ''' <summary>
    ''' The site this machine registers as: the Upstream settings' Name.
    ''' </summary>
    Public ReadOnly Property SiteName As String
        Get
            Return _settings.Name
        End Get
    End Property
End Class
End Namespace
