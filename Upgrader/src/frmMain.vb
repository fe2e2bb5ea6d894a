' Main MDI window of the upgrader tool, where each ribbon item opens one child form through
' MDIForm.Openchild with this form as parent. On load it hides the debug page, shows the assembly
' version and runs a check on encrypted byte buffers. It also starts an eventcreator, whose
' background task waits on a named event and then calls a delegate built on this form. Through
' IFormWithNoParamaterDelegate the form exposes AllowDelegate and Paramsub, and Paramsub closes
' the window. Ctrl+S reveals the debug page, and every close calls frmServerTest.shutdown.
Imports CR.Threading
Imports CodeEx.Layout
Imports DevExpress.XtraBars
Imports CR.Bytes
Imports SULogic
Imports CR.Logging
Imports SULogic.FileClient
Imports CR.Delegates
Imports SULogic.ProcessStarter
Imports SULogic.Logging

Public Class frmMain
    Implements IFormWithNoParamaterDelegate


    ''' <summary>
    ''' The constructor stores the parent and delegate, then starts createevent on a new Task, so
    ''' the wait happens off the UI thread and form loading does not block on it.
    ''' </summary>
    Private Class eventcreator
        Inherits LoggingClass
        Private _parent As frmMain
        Private _eventCreated As Boolean
        Private _del As NoParameterDelegate

        Public Sub New(parent As frmMain)
            _parent = parent
            _del = New NoParameterDelegate(parent)
            _logger = UpgradeLogger.Inst

            Dim t = New Task(Sub()
                                 Createevent()
                             End Sub)
            t.Start()


        End Sub
        Private Sub createevent()
            ' The event name is taken from the deserialised Upgrader.ApplicationName when
            ' DirectoryPathInfo.Deserialise returns an object, and falls back to the assembly name
            ' when it returns Nothing.
            Dim dpi As DirectoryPathInfo = DirectoryPathInfo.Deserialise
            Dim evname As String
            If Not dpi Is Nothing Then
                evname = dpi.Upgrader.ApplicationName
            Else
                evname = My.Application.Info.AssemblyName

            End If

            ' The delegate below is only called if _eventCreated is True once CreateEventandWait
            ' returns; otherwise the task ends without touching the form.
            CreateEventandWait(evname, _eventCreated, Me)


            If _eventCreated Then
                _del.DelegateFunc()

            End If
        End Sub

    End Class

    ''' <summary>
    ''' Holds the eventcreator for the life of the form; it is created once, in the Load handler.
    ''' </summary>
    Private _ec As eventcreator
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


    End Sub
    Private Sub BarApplicatonDirectories_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarApplicatonDirectories.ItemClick
        MDIForm.Openchild(Of frmApplicationDirectories)(Me)
    End Sub

    Private Sub barUpgraderSettings_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barUpgraderSettings.ItemClick
        MDIForm.Openchild(Of frmUpgraderDirectories)(Me)
    End Sub

    Private Sub barclientSettings_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barclientSettings.ItemClick

        MDIForm.Openchild(Of frmClientSettings)(Me)

    End Sub

    Private Sub barServersettings_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barServersettings.ItemClick
        MDIForm.Openchild(Of frmServerSettings)(Me)

    End Sub

    Private Sub barsettingsPath_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barsettingsPath.ItemClick
        MDIForm.Openchild(Of frmSettingsFilepath)(Me)
    End Sub

    Private Sub barTestProgress_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barTestProgress.ItemClick

        ' Fixed arguments are parsed with the shared logger and passed to a ProgressShower
        ' directly, so this item opens no MDI child.
        Dim sargs = StartupArguments.GetArguments({"AnalyseMe", "True", ""}, UpgradeLogger.Inst)
        Dim prog As New ProgressShower
        prog.ShowProgress(sargs, True)


    End Sub

    Private Sub barServertest_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barServertest.ItemClick
        MDIForm.Openchild(Of frmServerTest)(Me)

    End Sub

    Private Sub Barlogfile_ItemClick(sender As Object, e As ItemClickEventArgs) Handles Barlogfile.ItemClick

        MDIForm.Openchild(Of frmLogFile)(Me)
    End Sub

    Private Sub BarClientServiceTest_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarClientServiceTest.ItemClick
        MDIForm.Openchild(Of frmClientServiceTest)(Me)

    End Sub

    ''' <summary>
    ''' The flag starts True, and nothing in this form changes it.
    ''' </summary>
    Public Property AllowDelegate As Boolean = True Implements IFormWithNoParamaterDelegate.AllowDelegate

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        rpdebug.Visible = False
        ' Creating the eventcreator starts its background wait immediately, after the debug page
        ' has already been hidden.
        _ec = New eventcreator(Me)

        barVersion.Caption = "Version " & My.Application.Info.Version.ToString
        TestfileBytes()
    End Sub
    ''' <summary>
    ''' Fills the buffer with the 256 values 0 to 255 in order (i Mod 256 is just i here, since i
    ''' stays below 256), then encrypts it, so every buffer built here starts from the same content.
    ''' </summary>
    Private Sub getbytes(ba1 As SULogic.Bytes.EncryptedBa)
        Dim i = 0
        Dim b As Byte
        While i < 256
            b = i Mod 256
            ba1.Append(b)
            i += 1
        End While
        ba1.Encrypt()

    End Sub
    Private Sub TestfileBytes()
        Dim ba1 As New SULogic.Bytes.EncryptedBa
        Dim ba2 As New SULogic.Bytes.EncryptedBa

        Dim ba3 As New SULogic.Bytes.EncryptedBa
        Dim ba4 As New SULogic.Bytes.EncryptedBa
        Dim ba5 As New SULogic.Bytes.EncryptedBa

        Dim ba6 As New SULogic.Bytes.EncryptedBa
        Dim ba7 As New SULogic.Bytes.EncryptedBa
        getbytes(ba1)
        getbytes(ba2)
        getbytes(ba3)
        getbytes(ba4)
        getbytes(ba5)

        ' The buffer returned by GetBuffendAt(200) on ba1 is prepended to ba2 before ba1 is cut at
        ' 200, so the data is read out before the cut removes it.
        Dim buff = ba1.GetBuffendAt(200)
        ba2.Prepend(New CR.Bytes.ByteAppender(buff))
        ba1.Cut(200)
        ' The expected length is the sum of the three buffers' lengths minus 2. The three buffers
        ' are then passed to FileBytes in order, each with its full current length.
        Dim filelength = ba1.Length + ba2.Length + ba3.Length - 2


        Dim fb As New FileClient.FileReceiver.FileBytes(filelength)
        fb.HandleBa(ba1, ba1.Length)
        fb.HandleBa(ba2, ba2.Length)
        fb.HandleBa(ba3, ba3.Length)

    End Sub
    ''' <summary>
    ''' Closing here raises FormClosing, so frmServerTest.shutdown runs on this path too.
    ''' </summary>
    Public Sub Paramsub() Implements IFormWithNoParamaterDelegate.Paramsub
        Me.Close()
    End Sub


    Private Sub barService_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barService.ItemClick
        MDIForm.Openchild(Of frmService)(Me)
    End Sub

    Private Sub BarButtonItem3_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem3.ItemClick
        MDIForm.Openchild(Of frmApplicationOnClientApp)(Me)
    End Sub

    Private Sub BarApplicationOnMainApp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarApplicationOnMainApp.ItemClick
        MDIForm.Openchild(Of frmApplicationOnMainApp)(Me)

    End Sub

    Private Sub BarClient_In_AppicationService_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarClient_In_AppicationService.ItemClick
        MDIForm.Openchild(Of frmClient_in_ApplicationService)(Me)

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close, whether from the user or from Paramsub.
        frmServerTest.shutdown()

    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


        ' Nothing sets it back, so the Debug page stays visible until the window is reopened. The
        ' page headers, hidden at start, are shown with it so the page can be chosen.
        If e.Control AndAlso e.KeyCode = Keys.S Then
            rpdebug.Visible = True
            RibbonControl1.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.Show
        End If

    End Sub

    Private Sub barRegclient_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barRegclient.ItemClick
        MDIForm.Openchild(Of frmRegservClient)(Me)

    End Sub
End Class
