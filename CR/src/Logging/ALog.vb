' Sends log messages either to registered forms or to daily files. Whenever at least one form is
' registered, a message goes only to the forms. Otherwise it goes to NLog, or to a dated .txt file
' written directly when USE_NLOG is false. The constructor must set the directory and base name,
' publish the logName context item and only then configure NLog, because the file target's path
' layout reads that item. Forms are kept in a name-keyed dictionary and removed on FormClosing.
' The dictionary is locked for every change, and logging works from a copy of it.
Imports NLog
Imports NLog.LogManager
Imports NLog.Config
Imports NLog.Targets
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Forms


Namespace Logging
Public MustInherit Class ALog
    Inherits ALogBase

    ''' <summary>
    ''' Pairs a form logger with a delegate bound to its own DelegateFunc, so a message can be
    ''' marshalled onto the form's UI thread.
    ''' </summary>
    Public Class ParameterDelegate

        Private Delegate Sub OneParamDel(ByVal obj As Object)

        Protected _ifrm As IFormLogger

        Private _del As OneParamDel

        Public Sub New(ByVal Frm As IFormLogger)
            _ifrm = Frm
            ' Binding to DelegateFunc means Invoke re-enters this method on the UI thread, where
            ' InvokeRequired is false and the form is written to directly.
            _del = AddressOf DelegateFunc
        End Sub

        Public ReadOnly Property Frm() As Form
            Get
                Return TryCast(_ifrm, Form)
            End Get

        End Property

        Public ReadOnly Property IFrm() As IFormLogger
            Get
                Return _ifrm
            End Get
        End Property

        Public Sub DelegateFunc(ByVal obj As Object)
            Dim f As Form = TryCast(_ifrm, Form)
            ' Messages are dropped when the logger is not a Form or its AllowLog is false.
            If f IsNot Nothing AndAlso _ifrm.AllowLog Then
                If f.InvokeRequired Then
                    f.Invoke(_del, obj)
                Else
                    _ifrm.LogMessage(CType(obj, String))
                End If
            End If

        End Sub

    End Class


    Private WithEvents lm As LogManager

    Private _fileNameNoEx As String = ""

    Private _logDirectory As String = ""
    ''' <summary>
    ''' Registered forms keyed by form name. A second form with an already registered name is never
    ''' added.
    ''' </summary>
    Private _lstForm As New Dictionary(Of String, OneParameterDelegate)
    Private _log As Logger
    ''' <summary>
    ''' Shared, so direct file writes from every ALog instance in the process are serialized.
    ''' </summary>
    Private Shared locker As New Object

    ''' <summary>
    ''' Chooses NLog or direct .txt writes, and also picks the extension in GetChangingFileName.
    ''' </summary>
    Public Overridable ReadOnly Property USE_NLOG As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Goes straight to NLog at Info level, skipping the forms and the ShouldLogDebug check.
    ''' </summary>
    Sub logmsg(msg As String)

        _log.Info(msg)

    End Sub


    ''' <summary>
    ''' With directory Logs and name App, the result is Logs\App_yyyy-MM-dd.log when USE_NLOG is
    ''' true and .txt otherwise. The ext argument is ignored.
    ''' </summary>
    Public Overrides Function GetChangingFileName(dtnow As Date, Optional ext As String = "") As String

        Dim log = Path.Combine(_logDirectory, _fileNameNoEx)


        If USE_NLOG = False Then
            log = log & "_" & Format(dtnow, "yyyy-MM-dd") & ".txt"
        Else
            log = log & "_" & Format(dtnow, "yyyy-MM-dd") & ".log"
        End If
        Return log

    End Function

    ''' <summary>
    ''' Must match the date part written by GetChangingFileName so that ALogBase.DeleteOldLogFiles
    ''' can parse dates back out of file names.
    ''' </summary>
    Public Overrides Function FileDatFormat() As String
        Return "yyyy-MM-dd"
    End Function

    Private Function GetFileName()
        Return Path.Combine(_logDirectory, _fileNameNoEx) & ".txt"
    End Function

    Private Sub lm_ConfigurationReloaded(sender As Object, e As LoggingConfigurationReloadedEventArgs)


    End Sub

    ''' <summary>
    ''' Stores directory\name under NLog's global context key logName, which the FileName layout in
    ''' ConfigureNlog reads with ${gdc:item=logName}.
    ''' </summary>
    Private Sub setLogName()

        Dim dir = Path.Combine(_logDirectory, _fileNameNoEx)
        NLog.GlobalDiagnosticsContext.Set("logName", dir)
    End Sub

    ''' <summary>
    ''' Replaces the NLog configuration for the whole process with a single file target that takes
    ''' Debug and above from every logger name, then fetches the logger used here.
    ''' </summary>
    Public Sub ConfigureNlog()
        Dim conf As New LoggingConfiguration()
        Dim Text1 As New FileTarget()
        ' Writes the time with milliseconds, the uppercase level and the message, and adds the
        ' exception text on a new line only when an exception is attached.
        Text1.Layout = "${date:format=HH\:mm\:ss.fff} - ${level:uppercase=true}: ${message}${onexception:${newline}EXCEPTION\: ${exception:format=ToString}}"

        Text1.FileName = "${gdc:item=logName}_${date:format=yyyy-MM-dd}.log"

        ' With KeepFileOpen off, the file is opened per write, so the direct writes in Log can
        ' append to the same file between NLog writes. Archives roll daily, numbered in sequence,
        ' and at most 30 are kept.
        Text1.KeepFileOpen = False
        Text1.ArchiveNumbering = ArchiveNumberingMode.Sequence
        Text1.ArchiveEvery = FileArchivePeriod.Day
        Text1.MaxArchiveFiles = 30

        conf.AddTarget("file", Text1)

        Dim rule1 As LoggingRule = New LoggingRule("*", LogLevel.Debug, Text1)
        conf.LoggingRules.Add(rule1)

        LogManager.Configuration = conf


        _log = LogManager.GetLogger("Anything")


    End Sub

    Protected Sub New()
        MyBase.New()

        ' Directorypath and GetfileNameNoex are overridable members called from the base
        ' constructor, so the subclass overrides run before the subclass's own constructor body.
        _logDirectory = Directorypath

        _fileNameNoEx = GetfileNameNoex

        ' In VB a Nothing string compares equal to "", so a Nothing directory writes this note,
        ' also the blank note below, and also takes the fallback.
        If _logDirectory Is Nothing Then
            Directory.CreateDirectory("C:\\Prirobex\\Log")
            LogtoFile("C:\Prirobex\Log\LogFail.txt", "_logDirectory Is Nothing"
            )
        End If
        If _logDirectory = "" Then
            Directory.CreateDirectory("C:\\Prirobex\\Log")
            LogtoFile("C:\\Prirobex\\Log\\LogFail.txt", "_logDirectory Is blank")

        End If

        If _logDirectory = "" Then

            ' Falls back to the application's own folder.
            _logDirectory = My.Application.Info.DirectoryPath

        End If

        ' Does nothing if the folder already exists.
        Directory.CreateDirectory(_logDirectory)

        setLogName()
        _log = LogManager.GetCurrentClassLogger()

        ConfigureNlog()
        ' No form can be registered yet, so this message reaches the file only when ShouldLogDebug
        ' is true.
        Logindebug("Startup log test")

    End Sub
    ''' <summary>
    ''' Only Forms are registered. A form whose name is already a key gets no entry and no closing
    ''' handler.
    ''' </summary>
    Public Overrides Sub InitFormLogger(ifrm As IFormLogger)
        MyBase.InitFormLogger(ifrm)
        Dim f As Form = TryCast(ifrm, Form)
        If f IsNot Nothing Then
            SyncLock _lstForm
                If Not _lstForm.ContainsKey(ifrm.Form.Name) Then
                    _lstForm.Add(ifrm.Form.Name, New OneParameterDelegate(ifrm))
                    _lastform = f

                    AddHandler f.FormClosing, AddressOf Me.Frm_Closing
                End If
            End SyncLock

        End If
    End Sub


    ''' <summary>
    ''' Finds the entry whose form is the one closing and removes it by name. Exit For is required
    ''' because continuing to enumerate a dictionary after Remove would throw.
    ''' </summary>
    Private Sub Frm_Closing(sender As Object, e As CancelEventArgs)

        SyncLock _lstForm
            For Each d As OneParameterDelegate In _lstForm.Values

                If d.Frm Is sender Then
                    _lstForm.Remove(d.Frm.Name)
                    Exit For
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Forms receive the info text and the exception message. NLog receives the whole exception,
    ''' with info used as the format string for args.
    ''' </summary>
    Public Overrides Sub LogException(info As String, ex As Exception, ParamArray args As Object())

        If LogAllForms(info & " " & ex.Message) Then
            Return

        End If


        If USE_NLOG = False Then
            Log(info & " " & ex.Message.ToString)
        Else

            _log.Error(ex, info, args)

        End If


    End Sub

    ''' <summary>
    ''' Written at Warn level regardless of ShouldLogDebug.
    ''' </summary>
    Public Overrides Sub LogAlways(ByVal msg As String)

        If LogAllForms(msg) Then
            Return

        End If


        If USE_NLOG = False Then
            Log(msg)
        Else
            _log.Warn(msg)

        End If


    End Sub

    Public Overrides Sub LogMessage(msg As String, onlyindebug As Boolean)
        If LogAllForms(msg) Then
            Return

        End If


        ' Non-debug messages are written with Log even when USE_NLOG is true. In that case
        ' GetChangingFileName yields the same directory\name_yyyy-MM-dd.log path that NLog writes
        ' to.
        If onlyindebug = False Then
            Log(msg)
        Else
            If ShouldLogDebug Then
                If USE_NLOG = False Then
                    Log(msg)

                Else

                    _log.Info(msg)

                End If

            End If

        End If

    End Sub

    Public Overrides Sub Logindebug(msg As String)

        If LogAllForms(msg) Then
            Return

        End If

        If ShouldLogDebug Then
            If USE_NLOG = False Then
                Log(msg)
            Else
                _log.Info(msg)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Appends a timestamped line to an explicit path under the shared lock. With FileShare.None,
    ''' the open fails if another handle holds the file, and nothing here catches that, so a failure
    ''' inside the constructor propagates out of it.
    ''' </summary>
    Private Sub LogtoFile(ByVal spath As String, ByVal message As String)
        SyncLock locker


            Using fs As New FileStream(spath, FileMode.Append, FileAccess.Write, FileShare.None)
                Dim sw As New StreamWriter(fs)
                sw.Write(GetShortTime(Now) & " " & message & ControlChars.CrLf)
                sw.Flush()
                fs.Close()

            End Using

        End SyncLock


    End Sub

    ''' <summary>
    ''' Same as LogtoFile, but the path comes from GetChangingFileName(Now), so writes move to a new
    ''' file when the date changes.
    ''' </summary>
    Public Sub Log(ByVal message As String)
        SyncLock locker

            Using fs As New FileStream(GetChangingFileName(Now), FileMode.Append, FileAccess.Write, FileShare.None)
                Dim sw As New StreamWriter(fs)
                sw.Write(GetShortTime(Now) & " " & message & ControlChars.CrLf)
                sw.Flush()
                fs.Close()

            End Using

        End SyncLock

    End Sub

    ''' <summary>
    ''' A copy of the registered forms' delegates taken under the lock, so forms can register or
    ''' close while the copy is logged to.
    ''' </summary>
    Private Function FormDelegates() As List(Of OneParameterDelegate)
        SyncLock _lstForm
            Return New List(Of OneParameterDelegate)(_lstForm.Values)
        End SyncLock
    End Function

    Private Sub Logforms(ByVal msg As String, ByRef loggedtoform As String)
        For Each GUIdel As OneParameterDelegate In FormDelegates()
            LogToForm(GUIdel, msg)
            loggedtoform = True

        Next

    End Sub

    ''' <summary>
    ''' Returns True as soon as any form is registered, even if that form is disposed or its
    ''' delegate failed, because LogToForm swallows errors and logged is set after each call.
    ''' </summary>
    Private Function LogAllForms(ByVal msg As String) As Boolean
        Dim logged As Boolean = False

        Try
            For Each GUIdel As OneParameterDelegate In FormDelegates()
                LogToForm(GUIdel, msg)

                logged = True

            Next
        Catch ex As Exception

        End Try


        Return logged

    End Function

    Private Sub LogToForm(ByVal del As OneParameterDelegate, ByVal Msg As String)
        ' Skips forms that were disposed but are still registered.
        If del.IFrm IsNot Nothing AndAlso del.Frm.IsDisposed = False Then
            Try
                If Not del Is Nothing Then

                    ' Adds an HH:mm:ss prefix. DelegateSub takes care of marshalling to the form's
                    ' thread.
                    del.DelegateSub(Format(Now, "HH:mm:ss") & " " & Msg)

                End If
            Catch ex As Exception

            End Try

        End If

    End Sub

End Class
End Namespace
