Imports System.IO

Namespace Logging
''' <summary>
''' The Upgrader's log: Logs\Upgrader_yyyy-MM-dd.txt beside the program.
''' </summary>
Public Class UpgradeLogger
    Inherits CR.Logging.FileLogger

    ''' <summary>
    ''' Created on the first read of Inst and kept for the rest of the process, so every caller
    ''' writes through the one logger.
    ''' </summary>
    Private Shared _inst As UpgradeLogger

    Public Shared ReadOnly Property Inst As UpgradeLogger
        Get
            If _inst Is Nothing Then _inst = New UpgradeLogger
            Return _inst
        End Get
    End Property

    ''' <summary>
    ''' Logs sits in the program's own folder, so the log follows the installation rather than the
    ''' working directory.
    ''' </summary>
    Public Overrides ReadOnly Property Directorypath As String
        Get
            Return Path.Combine(My.Application.Info.DirectoryPath, "Logs")
        End Get
    End Property

    Public Overrides ReadOnly Property GetfileNameNoex As String
        Get
            Return "Upgrader"
        End Get
    End Property

    ''' <summary>
    ''' False keeps debug-level lines out of the Upgrader's log.
    ''' </summary>
    Public Overrides ReadOnly Property ShouldLogDebug As Boolean
        Get
            Return False
        End Get
    End Property
End Class

''' <summary>
''' The registration client's log, in its own folder Logs\RegClient.
''' </summary>
Public Class RegClientLogger
    Inherits CR.Logging.FileLogger

    ''' <summary>
    ''' A separate instance from UpgradeLogger's, so the two logs never share a logger object.
    ''' </summary>
    Private Shared _inst As RegClientLogger

    Public Shared ReadOnly Property Inst As RegClientLogger
        Get
            If _inst Is Nothing Then _inst = New RegClientLogger
            Return _inst
        End Get
    End Property

    ''' <summary>
    ''' Path.Combine nests RegClient inside Logs, keeping these files apart from the Upgrader's,
    ''' which sit directly in Logs.
    ''' </summary>
    Public Overrides ReadOnly Property Directorypath As String
        Get
            Return Path.Combine(My.Application.Info.DirectoryPath, "Logs", "RegClient")
        End Get
    End Property

    Public Overrides ReadOnly Property GetfileNameNoex As String
        Get
            Return "RegClient"
        End Get
    End Property

    Public Overrides ReadOnly Property ShouldLogDebug As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
