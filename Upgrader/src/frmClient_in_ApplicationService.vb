' A Windows form that hosts an application-service client, showing its log messages in a list box
' and driving it from toolbar buttons. On load it reads the upload and directory settings,
' registers itself as the form logger, builds the client with itself as parent, and initialises
' it. Each button handler calls into that client, so Load must run first. Start and Test both call
' ConnectandStart, and Test first sets the global IS_TEST flag. Exit turns off form logging, stops
' the client and closes the form.
Imports SULogic.FileClient
Imports SULogic
Imports CR.Logging

Public Class frmClient_in_ApplicationService
    Implements IFormLogger
    Implements IGrandParent

    ''' <summary>
    ''' Stays Nothing until Load runs; every toolbar handler dereferences it.
    ''' </summary>
    Private _App As SULogic.ParentApps.ApplicationService.Client_in_ApplicationService
    Public Property AllowLog As Boolean Implements IFormLogger.AllowLog
    Public ReadOnly Property Form As Form Implements IFormLogger.Form
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property IsUpgraderApp As Boolean Implements Logic.IUpgraderAppCore.IsUpgraderApp
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ApplicationName As String Implements Logic.IUpgraderAppCore.ApplicationName
        Get
            Return "CashTrax"
        End Get
    End Property
    Public ReadOnly Property ServiceName As String Implements Logic.IUpgraderAppCore.ServiceName
        Get
            Return "CashTrax Service"
        End Get
    End Property

    Public Sub LogMessage(msg As String) Implements FileClient.IGrandParent.LogMessage
        ' Each message becomes a new list item, and items build up until Clear is clicked.
        ListBox1.Items.Add(msg)
    End Sub

    ''' <summary>
    ''' Shutdown and the file-transfer callbacks below take no action in this form.
    ''' </summary>
    Public Sub Shutdown(ByVal wasfromBelow As Boolean) Implements FileClient.IGrandParent.Shutdown
    End Sub

    Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements FileClient.IGrandParent.AfterFileDataReceived

    End Sub

    Public Sub AfterFinalShutdown() Implements FileClient.IGrandParent.AfterFinalShutdown

    End Sub

    Private Sub frmClient_in_ApplicationService_Load(sender As Object, e As EventArgs) Handles Me.Load
        AllowLog = True
        ServerUploadSettings.Deserialise()
        ' The form logger is attached before the client is built and initialised, so messages
        ' logged during setup can reach the list.
        Logging.UpgradeLogger.Inst.InitFormLogger(Me)
        _App = New ParentApps.ApplicationService.Client_in_ApplicationService(Me)
        DirectoryPathInfo.Deserialise(False, False)
        _App.Init(Logging.UpgradeLogger.Inst, Me)

        ' Without the title-bar close button, Exit is the menu route that also stops the client
        ' before closing.
        Me.ControlBox = False

    End Sub
    Private Sub barStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStart.ItemClick
        _App.ConnectandStart()
    End Sub
    Private Sub barStop_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStop.ItemClick
        _App.Stopme()
    End Sub
    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        ' AllowLog is cleared first, before the client stops and the form closes.
        AllowLog = False
        _App.Stopme()
        Me.Close()
    End Sub
    Private Sub barTest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barTest.ItemClick
        ' Nothing in this form resets IS_TEST, so a later Start click also runs with it set.
        IS_TEST = True
        _App.ConnectandStart()
    End Sub
    Private Sub BarClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarClear.ItemClick
        ListBox1.Items.Clear()
    End Sub
End Class
