' Hosts an ApplicationOnClientApp in a form that acts as both its logger and its parent. On load,
' the form reads upload settings and directory paths, then initialises the app with itself.
' Toolbar items start the app's connection, stop it, or stop it and close the form. Each logged
' message is appended to the list box until Clear empties it.
Imports SULogic
Imports SULogic.FileClient
Imports SULogic.ParentApps.Application
Imports CR.Logging

Public Class frmApplicationOnClientApp
    Implements IFormLogger
    Implements IGrandParent

    Private _App As ApplicationOnClientApp
#Region "Implements  IFormLogger"

    Public ReadOnly Property Form As Form Implements IFormLogger.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Set true on load and false just before the Exit item shuts the app down.
    ''' </summary>
    Public Property AllowLog As Boolean Implements IFormLogger.AllowLog


    Public ReadOnly Property IsUpgraderApp As Boolean Implements IGrandParent.IsUpgraderApp
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ApplicationName As String Implements IGrandParent.ApplicationName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ServiceName As String Implements IGrandParent.ServiceName
        Get
            Return ""
        End Get
    End Property

    Public Sub LogMessage(msg As String) Implements IFormLogger.LogMessage
        Me.ListBox1.Items.Add(msg)
    End Sub
#End Region
    Public Sub Shutdown(wasfromBelow As Boolean) Implements IGrandParent.Shutdown
    End Sub

    Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements IGrandParent.AfterFileDataReceived

    End Sub

    Public Sub AfterFinalShutdown() Implements IGrandParent.AfterFinalShutdown

    End Sub
    Private Sub frmApplicationOnClientApp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AllowLog = True
        ' Upload settings are read before the app is constructed, and directory paths are read
        ' before Init, which receives this form as both logger and parent.
        ServerUploadSettings.Deserialise()
        _App = New ApplicationOnClientApp()

        DirectoryPathInfo.Deserialise(False, False)
        _App.Init(Me, Me, Nothing)
        ' The title-bar close button is not offered, so Exit is the toolbar route that stops the
        ' app before the form closes.
        ControlBox = False
    End Sub

    Private Sub barStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStart.ItemClick
        _App.ConnectandStart()

    End Sub

    Private Sub barStop_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStop.ItemClick
        _App.ShutDownExternal()

    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        ' Logging is switched off first, then the app is shut down, and only after that is the
        ' form closed.
        AllowLog = False
        _App.ShutDownExternal()
        Me.Close()
    End Sub

    Private Sub barTest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barTest.ItemClick
    End Sub

    Private Sub BarClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarClear.ItemClick
        Me.ListBox1.Items.Clear()
    End Sub
End Class
