Imports System.IO
Imports CR.Bytes
Imports CR.Logging
Imports SULogic.Bytes
Imports SULogic.FileClient
Imports TComm.SycroSocket

''' <summary>
''' Serves the managed applications' files (DirectoryPathInfo) to file clients, one connection at a
''' time, on the Downstream settings (ServerUploadSettings.Current). A client asks for one
''' application; the server answers with the list and then each file, encrypted in chunks of the
''' settings' Receivebuflen bytes (see FileClient.Messages). Files are those at the top of the
''' application's folder with one of its Extensions (all when none are listed), except those whose
''' name starts with an ExclusionList entry and, after the first upload, those in
''' AllExcludeFilesList.
''' </summary>
Public Class FileServer
    Inherits Server

    Private _dinfo As DirectoryPathInfo
    Private _parent As ClientParent.IParent
    Private _formdel As OneParameterDelegate
    Private _pending As ByteAppender
    Private _client As SockBuff

    ''' <summary>
    ''' dinfo Nothing serves DirectoryPathInfo.Current; parent, when given, hears of each file sent
    ''' (AfterFileDataReceived); formlogger shows the log lines; logger Nothing logs to
    ''' UpgradeLogger.
    ''' </summary>
    Public Overloads Sub Init(dinfo As DirectoryPathInfo, parent As ClientParent.IParent, formlogger As IFormLogger, logger As ALogBase)
        _dinfo = dinfo
        _parent = parent
        If formlogger IsNot Nothing Then _formdel = New OneParameterDelegate(formlogger)
        If ServerUploadSettings.Current Is Nothing Then ServerUploadSettings.Deserialise()
        MyBase.Init(ServerUploadSettings.Current, If(logger, Logging.UpgradeLogger.Inst))
    End Sub

    ''' <summary>
    ''' A second Start while listening is only logged: a second bind would fail and leave the
    ''' listener without its running flag, so that Stop could no longer close it.
    ''' </summary>
    Public Shadows Sub ConnectandStart()
        If IsConnected Then
            LogAlways("already listening on " & _settings.IPAddress & ":" & _settings.Port)
            Exit Sub
        End If
        LogAlways("listening on " & _settings.IPAddress & ":" & _settings.Port)
        MyBase.ConnectandStart()
    End Sub

    Public Overrides Sub CloseandShutdown()
        If IsConnected Then LogAlways("stopping")
        MyBase.CloseandShutdown()
        Dim sb = _client
        If sb IsNot Nothing Then
            sb.Shutdown(Net.Sockets.SocketShutdown.Both)
            sb.CloseAlways()
        End If
    End Sub

    ''' <summary>
    ''' Collects the request, then sends the whole answer and ends the connection.
    ''' </summary>
    Public Overrides Function HandleReceive(sb As SockBuff) As ByteAppender
        If sb.BytesReadorwritten <= 0 Then
            sb.TryReceive = False
            Return Nothing
        End If
        If _pending Is Nothing Then
            _client = sb
            _pending = New ByteAppender
            LogAlways("client connected " & sb.ToString())
        End If
        _pending.Append(sb.ba.GetBuffAt(0, sb.BytesReadorwritten))
        Dim req = Messages.TryRead(_pending, 4)
        If req Is Nothing Then Return Nothing
        sb.TryReceive = False
        Try
            If req.Length = 4 AndAlso req(0) = Messages.GetFiles Then
                SendFiles(sb, req(3), req(2) = "1", req(1) = "1")
            Else
                sb.Send(Messages.Build(Messages.ErrorText, "Unknown request"))
            End If
        Catch ex As Exception
            LogException("sending to " & sb.ToString(), ex)
        End Try
        Return Nothing
    End Function

    Protected Overrides Sub AfterTryReceiveSendLoop(sb As SockBuff)
        _pending = Nothing
        _client = Nothing
        sb.Shutdown(Net.Sockets.SocketShutdown.Both)
        sb.CloseAlways()
    End Sub

    ''' <summary>
    ''' A connection that failed part way leaves nothing behind for the next client.
    ''' </summary>
    Protected Overrides Sub OnConnectfail(ex As Exception, sb As SockBuff)
        _pending = Nothing
        _client = Nothing
        If sb IsNot Nothing Then sb.CloseAlways()
    End Sub

    Private Sub SendFiles(sb As SockBuff, appname As String, isupgrader As Boolean, firstupload As Boolean)
        Dim dinfo = If(_dinfo, DirectoryPathInfo.Current)
        Dim app As DirectoryPathInfo.DirectoryFiles = Nothing
        If dinfo IsNot Nothing Then
            If appname = "" AndAlso isupgrader Then app = dinfo.Upgrader Else app = dinfo.GetApplication(appname)
        End If
        If app Is Nothing OrElse Not Directory.Exists(app.FileDirectory) Then
            Dim msg = If(app Is Nothing, "Unknown application " & appname, "No folder " & app.FileDirectory & " for " & appname)
            LogAlways(msg)
            sb.Send(Messages.Build(Messages.ErrorText, msg))
            Exit Sub
        End If
        Dim files = GetFiles(app, firstupload)
        Dim total As Long = files.Sum(Function(f) f.Length)
        LogAlways("sending " & files.Count & " files, " & total & " bytes of " & If(app.ApplicationName, appname) & " from " & app.FileDirectory)
        sb.Send(Messages.Build(Messages.List, files.Count, total))
        Dim sent As Long = 0
        Dim chunk = Math.Max(256, _settings.Receivebuflen)
        For Each fi In files
            Dim data = File.ReadAllBytes(fi.FullName)
            sb.Send(Messages.Build(Messages.FileStart, data.Length, fi.Name))
            Dim pos = 0
            While pos < data.Length
                Dim len = Math.Min(chunk, data.Length - pos)
                Dim eba As New EncryptedBa
                eba.Append(New ByteAppender(data).GetBuffAt(pos, len))
                eba.Encrypt(pos)
                sb.Send(eba)
                pos += len
            End While
            sent += data.Length
            LogAlways("sent " & fi.Name & " " & data.Length & " bytes")
            If _parent IsNot Nothing Then _parent.AfterFileDataReceived(fi.Name, sent, total)
        Next
        sb.Send(Messages.Build(Messages.EndOfFiles))
    End Sub

    ''' <summary>
    ''' The files of the application that are sent, in name order.
    ''' </summary>
    Public Shared Function GetFiles(app As DirectoryPathInfo.DirectoryFiles, firstupload As Boolean) As List(Of FileInfo)
        Dim exts = app.Extensions.Select(Function(e) "." & e.Trim().TrimStart("."c).ToLowerInvariant()).ToList()
        Dim result As New List(Of FileInfo)
        For Each fi In New DirectoryInfo(app.FileDirectory).GetFiles().OrderBy(Function(f) f.Name)
            If exts.Count > 0 AndAlso Not exts.Contains(fi.Extension.ToLowerInvariant()) Then Continue For
            If app.ExclusionList.Any(Function(s) s <> "" AndAlso fi.Name.StartsWith(s, StringComparison.OrdinalIgnoreCase)) Then Continue For
            If Not firstupload AndAlso app.AllExcludeFilesList.Any(Function(s) String.Equals(s.Split("\"c, "/"c).Last(), fi.Name, StringComparison.OrdinalIgnoreCase)) Then Continue For
            result.Add(fi)
        Next
        Return result
    End Function

    Public Overrides Sub LogAlways(msg As String)
        MyBase.LogAlways(msg)
        If _formdel IsNot Nothing Then _formdel.DelegateSub(msg)
    End Sub

    Public Overrides Sub LogException(preamble As String, ex As Exception)
        MyBase.LogException(preamble, ex)
        If _formdel IsNot Nothing Then _formdel.DelegateSub(preamble & " " & ex.Message)
    End Sub
End Class
