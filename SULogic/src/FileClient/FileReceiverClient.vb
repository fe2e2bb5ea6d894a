Imports System.IO
Imports CR.Bytes
Imports CR.Logging
Imports SULogic.Bytes
Imports TComm.SycroSocket

Namespace FileClient
''' <summary>
''' The client side of FileServer: asks for one application's files and writes each, once whole,
''' into the application's folder, or into TestDirectoryPath when that is set. A file already
''' holding the same bytes is left alone; one it replaces is kept first in the folder's
''' PreviousVersion (see RevertToPrevious). The parent hears AfterFileDataReceived for every piece
''' received.
''' </summary>
Partial Public Class FileReceiver
    Inherits Client

    Private _parent As ClientParent.IParent
    Private _formdel As OneParameterDelegate
    Private _dinfo As DirectoryPathInfo
    Private _targetdir As String
    Private _pending As ByteAppender
    Private _fb As FileBytes
    Private _fname As String
    Private _done As Long
    Private _total As Long
    Private _finished As Boolean
    Private _stopped As Boolean

    ''' <summary>
    ''' When set, the received files go here in place of the application's folder.
    ''' </summary>
    Public Property TestDirectoryPath As String = ""

    ''' <summary>
    ''' How the last ReceiveFiles ended: "" when all files arrived, else why not.
    ''' </summary>
    Public Property Message As String = ""

    Public Property FilesReceived As Integer

    ''' <summary>
    ''' settings is the server to ask; dinfo Nothing uses DirectoryPathInfo.Current; logger Nothing
    ''' logs to UpgradeLogger.
    ''' </summary>
    Public Overloads Sub Init(settings As TordeLix.SycroSocket.ISettings, parent As ClientParent.IParent, formlogger As IFormLogger, logger As ALogBase, dinfo As DirectoryPathInfo)
        _parent = parent
        _dinfo = dinfo
        If formlogger IsNot Nothing Then _formdel = New OneParameterDelegate(formlogger)
        MyBase.Init(settings, If(logger, Logging.UpgradeLogger.Inst))
    End Sub

    Private Function GetApplication(appName As String) As DirectoryPathInfo.DirectoryFiles
        Dim dinfo = If(_dinfo, DirectoryPathInfo.Current)
        If dinfo Is Nothing Then Return Nothing
        If appName = "" Then Return dinfo.Upgrader
        Return dinfo.GetApplication(appName)
    End Function

    ''' <summary>
    ''' The application's folder in this machine's settings ("" = the Upgrader's own); "" when
    ''' the settings do not know it.
    ''' </summary>
    Public Function GetApplicationDirectory(appName As String) As String
        Dim app = GetApplication(appName)
        Return If(app Is Nothing, "", app.FileDirectory)
    End Function

    ''' <summary>
    ''' A server on this machine works from these same settings, so the application's folder is
    ''' where the files come from: TestDirectoryPath becomes the application's Test Directory Path.
    ''' Elsewhere it is cleared.
    ''' </summary>
    Public Sub SetTestDirectory(appName As String, Optional always As Boolean = False)
        Dim app = GetApplication(appName)
        If app IsNot Nothing AndAlso (always OrElse IsServerOnThisMachine()) Then
            TestDirectoryPath = app.TestDirectoryPath
        Else
            TestDirectoryPath = ""
        End If
    End Sub

    Private Function IsServerOnThisMachine() As Boolean
        Dim ip As Net.IPAddress = Nothing
        If Not Net.IPAddress.TryParse(_settings.IPAddress, ip) Then Return False
        If Net.IPAddress.IsLoopback(ip) Then Return True
        Try
            Return Net.Dns.GetHostAddresses(Net.Dns.GetHostName()).Contains(ip)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one request on the calling thread; True when every file arrived and was written.
    ''' appName "" with isupgrader asks for the Upgrader's own files.
    ''' </summary>
    Public Function ReceiveFiles(appName As String, isupgrader As Boolean) As Boolean
        _targetdir = If(TestDirectoryPath <> "", TestDirectoryPath, GetApplicationDirectory(appName))
        Message = ""
        FilesReceived = 0
        _pending = New ByteAppender
        _fb = Nothing
        _done = 0
        _total = 0
        _finished = False
        _stopped = False
        Dim what = If(appName = "", "the Upgrader", appName)
        If _targetdir = "" Then
            Message = "No folder for " & what & " in the settings"
            LogAlways(Message)
            Return False
        End If
        Dim firstupload = Not Directory.Exists(_targetdir) OrElse Directory.GetFiles(_targetdir).Length = 0
        LogAlways("asking " & _settings.IPAddress & ":" & _settings.Port & " for " & what & " into " & _targetdir)
        SendReceive(Messages.Build(Messages.GetFiles, If(firstupload, 1, 0), If(isupgrader, 1, 0), appName))
        If Message = "" AndAlso Not _finished Then
            Message = If(_stopped, "Stopped", "The connection ended before all files arrived")
        End If
        If Message = "" Then
            LogAlways("received " & FilesReceived & " files, " & _total & " bytes")
        Else
            LogAlways(Message)
        End If
        Return Message = ""
    End Function

    ''' <summary>
    ''' Ends a ReceiveFiles running on another thread.
    ''' </summary>
    Public Sub Stopme()
        _stopped = True
        CloseandShutdown()
    End Sub

    Protected Overrides Sub OnConnectfail(ex As Exception, sb As SockBuff)
        If Message = "" AndAlso Not _finished AndAlso Not _stopped Then
            Message = "No connection to " & _settings.IPAddress & ":" & _settings.Port & ": " & ex.Message
        End If
        MyBase.OnConnectfail(ex, sb)
    End Sub

    Public Overrides Function HandleReceive(sb As SockBuff) As ByteAppender
        If sb.BytesReadorwritten <= 0 Then
            sb.TryReceive = False
            Return Nothing
        End If
        _pending.Append(sb.ba.GetBuffAt(0, sb.BytesReadorwritten))
        Do
            If _fb IsNot Nothing Then
                If _pending.Length > 0 Then
                    Dim rest = _fb.HandleBa(New EncryptedBa(_pending.Buff), _pending.Length)
                    _pending = If(rest, New ByteAppender)
                    If _parent IsNot Nothing Then _parent.AfterFileDataReceived(_fname, _done + _fb.Received, _total)
                End If
                If Not _fb.IsComplete Then Exit Do
                Try
                    WriteFile()
                Catch ex As Exception
                    Message = "Could not write " & _fname & " into " & _targetdir & ": " & ex.Message
                    sb.TryReceive = False
                    Exit Do
                End Try
            Else
                Dim msg = Messages.TryRead(_pending, 3)
                If msg Is Nothing Then Exit Do
                Select Case msg(0)
                    Case Messages.List
                        _total = CLng(msg(2))
                        LogAlways("server sends " & msg(1) & " files, " & _total & " bytes")
                    Case Messages.FileStart
                        _fname = Path.GetFileName(msg(2))
                        _fb = New FileBytes(CLng(msg(1)))
                    Case Messages.EndOfFiles
                        _finished = True
                    Case Else
                        Message = If(msg.Length > 1, msg(1), String.Join("|", msg))
                        _finished = True
                End Select
                If _finished Then
                    sb.TryReceive = False
                    Exit Do
                End If
            End If
        Loop
        Return Nothing
    End Function

    Private Sub WriteFile()
        Dim data = _fb.GetFileBytes().Buff
        Dim spath = Path.Combine(_targetdir, _fname)
        Directory.CreateDirectory(_targetdir)
        Dim same = False
        If File.Exists(spath) Then
            same = File.ReadAllBytes(spath).SequenceEqual(data)
            If Not same Then
                Dim prev = Path.Combine(_targetdir, DirectoryPathInfo.DirectoryFiles.PreviousFolderName)
                Directory.CreateDirectory(prev)
                File.Copy(spath, Path.Combine(prev, _fname), True)
            End If
        End If
        If Not same Then File.WriteAllBytes(spath, data)
        _done += _fb.FileLength
        FilesReceived += 1
        _fb = Nothing
        LogAlways(If(same, "unchanged ", "wrote ") & spath & " " & data.Length & " bytes")
    End Sub

    Public Overrides Sub LogAlways(msg As String)
        MyBase.LogAlways(msg)
        If _formdel IsNot Nothing Then _formdel.DelegateSub(msg)
    End Sub

    Public Overrides Sub LogException(preamble As String, ex As Exception)
        MyBase.LogException(preamble, ex)
        If _formdel IsNot Nothing Then _formdel.DelegateSub(preamble & " " & ex.Message)
    End Sub
End Class
End Namespace
