' Hosts a FileServer in a window that also serves as its logger, appending each logged message to
' ListBox1. Load reads the upload settings and directory info, creates the server and initialises
' it with this form, so a server exists before any menu item or shutdown call uses it. Start and
' Stop menu items drive the server, and every shutdown path clears AllowLog before stopping it.
Imports CR.Logging
Imports SULogic

Public Class frmServerTest
    Implements IFormLogger
    ''' <summary>
    ''' Set by Load and read by the shared shutdown, so that call does nothing before a form has
    ''' loaded.
    ''' </summary>
    Shared _inst As frmServerTest
    Private _server As FileServer


    Public ReadOnly Property Form As Form Implements IFormLogger.Form
        Get
            Return Me
        End Get
    End Property

    Public Property AllowLog As Boolean Implements IFormLogger.AllowLog

    Public Sub LogMessage(msg As String) Implements IFormLogger.LogMessage
        ListBox1.Items.Add(msg)
    End Sub


    Private Sub frmServerTest_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AllowLog = True
        _inst = Me
        ServerUploadSettings.Deserialise()
        _server = New FileServer

        Dim dinfo As DirectoryPathInfo = DirectoryPathInfo.Deserialise(False, False)
        _server.Init(dinfo, Nothing, Me, Nothing)

        ' Hides the title-bar buttons, leaving the exit item as the window's own way to close.
        Me.ControlBox = False

    End Sub

    Private Sub barStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStart.ItemClick
        _server.ConnectandStart()
    End Sub

    Private Sub barStop_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStop.ItemClick
        _server.CloseandShutdown()
    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        AllowLog = False
        _server.CloseandShutdown()
        ' Close raises FormClosing, so CloseandShutdown runs a second time on this path.
        Me.Close()
    End Sub

    Private Sub barTest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barTest.ItemClick

    End Sub

    Private Sub BarClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarClear.ItemClick
        ListBox1.Items.Clear()
    End Sub

    Private Sub frmServerTest_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        AllowLog = False

        _server.CloseandShutdown()

    End Sub

    ''' <summary>
    ''' Lets code without a form reference stop the server of the most recently loaded form.
    ''' </summary>
    Public Shared Sub shutdown()
        If _inst IsNot Nothing Then
            _inst.AllowLog = False
            _inst._server.CloseandShutdown()

        End If
    End Sub

End Class
