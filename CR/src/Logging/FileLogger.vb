' Echoes each message to one form and appends it to a dated .txt file written directly, without
' NLog. LogMessage is the hub: LogException, LogAlways and Logindebug all pass through it. The
' form receives every message, including debug-only ones when debug logging is off, while the file
' receives debug-only messages only when ShouldLogDebug is true. File write failures are reported
' to My.Application.Log instead of being thrown.
Imports System.IO
Imports CR.FileWindows
Imports System.Windows.Forms

Namespace Logging
Public MustInherit Class FileLogger
    Inherits ALogBase

    Protected _del As OneParameterDelegate
    Private _delForm As Object


    Protected Sub New()
        MyBase.New()

    End Sub


    Public Overrides Sub InitFormLogger(ifrm As IFormLogger)
        MyBase.InitFormLogger(ifrm)
        ' Only one form receives messages, and a later call replaces _del. Closing the form
        ' that currently receives messages clears _del.
        AddHandler ifrm.Form.FormClosing, AddressOf _frm_FormClosing
        _del = New OneParameterDelegate(ifrm)
        _delForm = ifrm.Form

    End Sub


    ''' <summary>
    ''' Records the exception message and one level of inner exception message, without a stack
    ''' trace.
    ''' </summary>
    Public Overrides Sub LogException(info As String, ex As Exception, ParamArray args As Object())
        Dim s = info & " "
        s = s & ex.Message
        If ex.InnerException IsNot Nothing Then
            s = s & " " & ex.InnerException.Message
        End If
        LogMessage(s, False)

    End Sub

    Public Overrides Sub LogAlways(msg As String)
        LogMessage(msg, False)

    End Sub

    Public Overrides Sub LogMessage(msg As String, onlyindebug As Boolean)
        If _del IsNot Nothing Then
            _del.DelegateSub(Format(Now, "HH:mm:ss") & " " & msg)
        End If

        If onlyindebug = False OrElse Me.ShouldLogDebug Then
            Dim sFilename = ""

            Try
                sFilename = GetChangingFileName(Now)
                Dim fi As New FileInfo(sFilename)

                ' The folder is recreated as needed on each write, so logging continues if it is
                ' deleted while running.
                Directory.CreateDirectory(fi.DirectoryName)
                LogtoFile(sFilename, msg)

            Catch ex As Exception
                My.Application.Log.WriteEntry("log fail filepath" & sFilename & " " & ex.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Writes the message as given, with no timestamp and no form echo, regardless of the debug
    ''' flag. A Function with no Return yields Nothing.
    ''' </summary>
    Public Function LogDirectofile(ByVal msg As String)
        Dim sFilename = ""
        Try
            sFilename = GetChangingFileName(Now)
            Dim fi As New FileInfo(sFilename)

            Directory.CreateDirectory(fi.DirectoryName)
            Try
                SyncLock Me

                    Using fs As New FileStream(sFilename, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                        Dim sw As New StreamWriter(fs)
                        sw.Write(msg & ControlChars.CrLf)
                        sw.Flush()
                    End Using
                End SyncLock

            Catch ex As Exception
                My.Application.Log.WriteEntry("log fail filepath" & sFilename & " " & ex.Message)
            End Try
        Catch ex As Exception
            My.Application.Log.WriteEntry("log fail filepath" & sFilename & " " & ex.Message)
        End Try


    End Function

    Public Overrides Sub Logindebug(msg As String)
        LogMessage(msg, True)
    End Sub


    ''' <summary>
    ''' With directory Logs and name App, this gives Logs\App_yyyy-MM-dd.txt. The ext argument is
    ''' ignored.
    ''' </summary>
    Public Overrides Function GetChangingFileName(dtnow As Date, Optional ext As String = "") As String
        Return Path.Combine(Directorypath, GetfileNameNoex) & "_" & Format(dtnow, "yyyy-MM-dd") & ".txt"
    End Function


    ''' <summary>
    ''' SyncLock Me serializes writes within this instance. FileShare.ReadWrite lets other handles,
    ''' such as LoadFile reading the file, stay open during the write.
    ''' </summary>
    Sub LogtoFile(ByVal spath As String, ByVal message As String)
        Try
            SyncLock Me
                Using fs As New FileStream(spath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                    Dim sw As New StreamWriter(fs)
                    sw.Write(GetShortTime(Now) & " " & message & ControlChars.CrLf)
                    sw.Flush()
                End Using
            End SyncLock

        Catch ex As Exception
            My.Application.Log.WriteEntry("log fail filepath" & spath & " " & ex.Message)
        End Try


    End Sub

    Private Sub _frm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs)
        ' Each InitFormLogger call attaches this handler to that form, so every closing form
        ' detaches it. Only the form currently receiving messages clears _del.
        RemoveHandler DirectCast(sender, Form).FormClosing, AddressOf _frm_FormClosing
        If sender Is _delForm Then
            _del = Nothing
            _delForm = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Uses each file's creation time, not the date in its name, and applies to every file in the
    ''' folder. The first exception ends the pass silently.
    ''' </summary>
    Public Sub DeleteOldlogs(daycount As Long)
        Try
            Dim dir As DirectoryInfo = New DirectoryInfo(Me.Directorypath)
            If dir.Exists Then
                For Each fi In dir.GetFiles
                    If fi.CreationTime < Now.AddDays(-daycount) Then
                        fi.Delete()
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
