' A Windows test form that hosts a CombinedUpgraderServerClient and passes itself in as that
' client's logger and parent, showing each logged message as a row in a list box. On load it reads
' the saved upload settings and directory paths, builds the client and initialises it. Toolbar
' buttons start, stop or exit the client, or clear the log.
Imports CodeEx.Logging
Imports CR.Logging
Imports SULogic
Imports SULogic.FileClient
Imports SULogic.ParentApps.UpgraderService

Public Class frmClientServiceTest
    Implements IFormLogger, IGrandParent

    ''' <summary>
    ''' Set only in the Load handler, so the toolbar handlers rely on Load having run first.
    ''' </summary>
    Private _CombinedUpgraderServerClient As CombinedUpgraderServerClient

    Public ReadOnly Property Form As Form Implements IFormLogger.Form
        Get
            Return Me
        End Get
    End Property

    Public Property AllowLog As Boolean Implements IFormLogger.AllowLog

    Public ReadOnly Property IsUpgraderApp As Boolean Implements ICRLogger.IsUpgraderApp
        Get
            Return True

        End Get
    End Property

    Public ReadOnly Property ApplicationName As String Implements ICRLogger.ApplicationName
        Get
            Return ""


        End Get
    End Property

    Public ReadOnly Property ServiceName As String Implements ICRLogger.ServiceName
        Get
            Return ""

        End Get
    End Property

    Public Sub LogMessage(msg As String) Implements IFormLogger.LogMessage
        ' Each message becomes a new row; BarClear empties the list.
        ListBox1.Items.Add(msg)
    End Sub
    Public Sub Shutdown(wasfromBelow As Boolean) Implements IGrandParent.Shutdown


    End Sub
    Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements IGrandParent.AfterFileDataReceived

    End Sub

    Public Sub AfterFinalShutdown() Implements IGrandParent.AfterFinalShutdown

    End Sub

    Private Sub frmClientServiceTest_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Logging is switched on before the client is built and initialised.
        AllowLog = True
        ' Upload settings are read before the client is constructed, and directory paths before
        ' Init is called.
        ServerUploadSettings.Deserialise()
        _CombinedUpgraderServerClient = New CombinedUpgraderServerClient(Me)
        DirectoryPathInfo.Deserialise(False, False)
        ' Init receives Nothing as its first argument and this form as its second.
        _CombinedUpgraderServerClient.Init(Nothing, Me)
        ' Hiding the title-bar buttons leaves barexit as the way to close the form from the window
        ' itself, and it stops the client first.
        ControlBox = False
    End Sub

    Private Sub barStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStart.ItemClick
        _CombinedUpgraderServerClient.ConnectandStart()
    End Sub

    Private Sub barStop_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStop.ItemClick
        _CombinedUpgraderServerClient.Stopme()
    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        ' Logging is turned off before the client is stopped, then the form closes.
        AllowLog = False
        _CombinedUpgraderServerClient.Stopme()
        Me.Close()
    End Sub

    Private Sub barTest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barTest.ItemClick

    End Sub

    Private Sub BarClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarClear.ItemClick
        ListBox1.Items.Clear()
    End Sub



    Private Sub BarChangeTarget_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarChangeTarget.ItemClick

    End Sub
End Class
