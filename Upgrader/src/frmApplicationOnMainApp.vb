' Windows form that hosts an ApplicationOnMainApp and serves as both its logger and its
' file-client parent. On load it deserialises the upload settings and directory paths, creates the
' app object, then calls Init with this form in both parameters. Toolbar items start, stop and
' exit the app, and clear the log list.
Imports CR.Logging
Imports SULogic


Public Class frmApplicationOnMainApp
    Implements CR.Logging.IFormLogger, FileClient.IGrandParent
    Private _App As SULogic.ParentApps.Application.ApplicationOnMainApp
    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormLogger.Form
        Get
            Return Me
        End Get

    End Property

    Public Property AllowLog As Boolean Implements IFormLogger.AllowLog

    Public ReadOnly Property IsUpgraderApp As Boolean Implements IParent.IsUpgraderApp

        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property ApplicationName As String Implements IParent.ApplicationName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ServiceName As String Implements IParent.ServiceName
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Each call appends one item, so the list keeps growing until BarClear empties it.
    ''' </summary>
    Public Sub LogMessage(msg As String) Implements IFormLogger.LogMessage
        Me.ListBox1.Items.Add(msg)

    End Sub

    Public Sub Shutdown(wasfromBelow As Boolean) Implements FileClient.IGrandParent.Shutdown
    End Sub
    Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements FileClient.IGrandParent.AfterFileDataReceived

    End Sub

    Public Sub AfterFinalShutdown() Implements FileClient.IGrandParent.AfterFinalShutdown

    End Sub
    Private Sub frmApplicationOnMainApp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AllowLog = True
        ServerUploadSettings.Deserialise()
        ' _App is only created here, so every toolbar handler depends on Load having run first.
        _App = New SULogic.ParentApps.Application.ApplicationOnMainApp

        DirectoryPathInfo.Deserialise(False, False)


        _App.Init(Me, Me, Nothing)
        ' Hiding the control box removes the title-bar close button, so barexit becomes the way
        ' out, and it shuts the app down before closing.
        Me.ControlBox = False
    End Sub

    Private Sub barStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStart.ItemClick
        _App.ConnectandStart()
    End Sub

    Private Sub barStop_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStop.ItemClick
        _App.ShutDownExternal()

    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        ' AllowLog is turned off before the shutdown call, so anything that checks it during
        ' shutdown sees False.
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
