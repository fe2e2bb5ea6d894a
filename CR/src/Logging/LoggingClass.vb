' Facade implementing IDebugger that forwards to the ALogBase held in Logger. It adds a switch for
' special messages, a one-time first message, and fire-and-forget Task variants.
Imports System.Threading.Tasks
Namespace Logging
''' <summary>
''' Wraps an ALogBase. Without a logger, LogData, LogAlways and LogException fall back to one
''' My.Application.Log shared by all threads, while LogSpecial, LogFirst and LogInDebug drop the message.
''' </summary>
Public Class LoggingClass
    Implements IDebugger


    Protected _logger As ALogBase
    Private Shared ReadOnly _appLog As Microsoft.VisualBasic.Logging.Log = My.Application.Log
    ''' <summary>
    ''' False by default, so LogSpecial drops messages until this is set.
    ''' </summary>
    Public ShoulLogSpecial As Boolean
    Private _Firstlog As Boolean
    Public Sub LogSpecial(msg As String)
        If ShoulLogSpecial AndAlso _logger IsNot Nothing Then
            _logger.LogMessage(msg, False)
        End If
    End Sub

    Public Sub InitformLogger(frm As IFormLogger)
        If _logger IsNot Nothing Then
            _logger.InitFormLogger(frm)
        End If
    End Sub

    Public Overridable Property Logger() As ALogBase Implements IDebugger.Logger
        Get
            Return _logger
            
        End Get
        Set(ByVal value As ALogBase)
            _logger = value

        End Set
    End Property

    ''' <summary>
    ''' The default log fuction
    ''' </summary>
    Public Overridable Sub LogData(ByVal msg As String, ByVal bonlyinDebug As Boolean)

        If _logger IsNot Nothing Then
            _logger.LogMessage(msg, bonlyinDebug)

        Else
            _appLog.WriteEntry("no logger " & msg)
        End If
    End Sub

    Public Overridable Sub LogAlways(ByVal msg As String)
        If _logger IsNot Nothing Then
            _logger.LogAlways(msg)

        Else
            _appLog.WriteEntry("no logger " & msg)
        End If
    End Sub

    ''' <summary>
    ''' Passes on only the first message sent after a logger exists. Calls made without a logger do
    ''' not use up that first message. The message is debug-only.
    ''' </summary>
    Public Overridable Sub LogFirst(ByVal msg As String)
        If _Firstlog Then
            Exit Sub
        End If
        If _logger IsNot Nothing Then
            _Firstlog = True
            _logger.Logindebug(msg)

        End If
    End Sub

    Public Overridable Sub LogInDebug(ByVal msg As String)
        If _logger IsNot Nothing Then
            _logger.Logindebug(msg)

        End If
    End Sub

    Public Overridable Sub LogException(preamble As String, ex As Exception)
        If _logger IsNot Nothing Then
            ' True becomes the single args element, which ALog hands to NLog as a format argument
            ' for the preamble.
            _logger.LogException(preamble, ex, True)

        Else
            _appLog.WriteEntry("no logger " & preamble & " " & ex.Message)
        End If

    End Sub

    ''' <summary>
    ''' The task is started but not awaited, so messages from several tasks may arrive out of order,
    ''' and exceptions stay inside the task.
    ''' </summary>
    Sub LogAlwaysTask(ByVal msg As String)
        Dim t As New Task(Sub()

                              LogAlways(msg)
                          End Sub)
        t.Start()

    End Sub

    Sub LogInDebugTask(ByVal msg As String)
        Dim t As New Task(Sub()

                              LogInDebug(msg)
                          End Sub)
        t.Start()

    End Sub
End Class
End Namespace
