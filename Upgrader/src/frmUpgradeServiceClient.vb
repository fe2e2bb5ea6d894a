' A Windows form that hosts an upgrader service client and serves as its parent and log sink
' through the IGrandParent and IFormLogger interfaces. On load it registers itself with the
' upgrade logger, then creates the client and initializes it. Toolbar clicks are passed on to the
' client to connect, stop or exit. The client field is assigned only in the Load handler, so each
' toolbar handler depends on Load having run first.
Imports CR.Logging
Imports SULogic
Imports SULogic.FileClient
Imports SULogic.ParentApps
Imports SULogic.ParentApps.UpgraderService
Imports SULogic.ServerUploadSettings

Public Class frmUpgradeServiceClient
        Implements IGrandParent, IFormLogger

#Region "Variables"

    ''' <summary>
    ''' Stays Nothing until the Load handler assigns it, and is then used by every toolbar handler.
    ''' </summary>
    Private _UpgraderServiceClient As PrirobexHomeupgraderSeviceClient

#End Region

        Public ReadOnly Property Form As Form Implements IFormLogger.Form
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Set True on load and False on exit; its effect depends on the logger that reads it.
        ''' </summary>
        Public Property AllowLog As Boolean Implements IFormLogger.AllowLog

#Region "Protocol Overrides"

        ''' <summary>
        ''' Tells the service client that this host is the upgrader application.
        ''' </summary>
        Public ReadOnly Property IsUpgraderApp As Boolean Implements IGrandParent.IsUpgraderApp
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ApplicationName As String Implements IGrandParent.ApplicationName
            Get
                Return "CashTrax"
            End Get
        End Property

        Public ReadOnly Property ServiceName As String Implements IGrandParent.ServiceName
            Get
                Return "CashTrax Service"
            End Get
        End Property

        ''' <summary>
        ''' Each message becomes a new list box row, and rows build up until the Clear button
        ''' empties them.
        ''' </summary>
        Public Sub LogMessage(msg As String) Implements IFormLogger.LogMessage
            ListBox1.Items.Add(msg)
        End Sub

        Public Sub Shutdown(wasfromBelow As Boolean) Implements IGrandParent.Shutdown
        End Sub

        Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements ClientParent.IParent.AfterFileDataReceived

        End Sub
        Public Sub AfterFinalShutdown() Implements IGrandParent.AfterFinalShutdown
        End Sub


#End Region


    ''' <summary>
    ''' The form registers as the log sink before the client exists, then passes itself to Init as
    ''' both parent and logger.
    ''' </summary>
    Private Sub frmUpgradeServiceClient_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AllowLog = True
        Deserialise()
        SULogic.Logging.UpgradeLogger.Inst.InitFormLogger(Me)
        _UpgraderServiceClient = New PrirobexHomeupgraderSeviceClient

        ' Directory path info is loaded with both flags False and handed to the client's Init.
        Dim pinfo = DirectoryPathInfo.Deserialise(False, False)
            _UpgraderServiceClient.Init(Me, Me, pinfo)

        ' The test directory is overridden after Init and shown in the caption, so the caption
        ' matches the path the file client uses.
        _UpgraderServiceClient.FileClient.TestDirectoryPath = "D:\Projects\EGM\NMPollmeServ\NMPollme\bin\x86\Release\uploadTestClient"
        BarAppDirectory.Caption = _UpgraderServiceClient.FileClient.TestDirectoryPath
        Me.ControlBox = False
    End Sub

    Private Sub barStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStart.ItemClick
        _UpgraderServiceClient.ConnectandStart()
    End Sub

    Private Sub barStop_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStop.ItemClick
        _UpgraderServiceClient.ShutDownExternal()
    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        ' Logging is turned off before the external shutdown and before the form closes.
        AllowLog = False

        _UpgraderServiceClient.ShutDownExternal()
        Me.Close()
    End Sub

    Private Sub barTest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barTest.ItemClick

    End Sub


    Private Sub BarClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarClear.ItemClick
        ListBox1.Items.Clear()
    End Sub

    ''' <summary>
    ''' The picker opens at the directory the file client reports for this host's ApplicationName.
    ''' On OK both the caption and the test path are updated, and on cancel nothing changes.
    ''' </summary>
    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Using openFile As New System.Windows.Forms.FolderBrowserDialog
        openFile.SelectedPath = _UpgraderServiceClient.FileClient.GetApplicationDirectory(Me.ApplicationName)
        If (openFile.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            BarAppDirectory.Caption = openFile.SelectedPath
            _UpgraderServiceClient.FileClient.TestDirectoryPath = openFile.SelectedPath
        End If
        End Using
    End Sub
End Class
