' A test form that runs a client registration worker thread, lists its log messages in a list box
' and shows the registration status and license text in bar items. The constructor builds the
' nested TestService, which wires the shared registration logger and registration functions to
' this form. Load calls Init and starts the timers, and the Start and Stop buttons drive the
' thread. Status updates come back through SetRegistrationStatus into the Twopdel helper, whose
' Paramsub writes the bar captions. The bar date acts as an adjustable clock that a timer keeps
' moving forward, and getdate hands it out.
Imports CR
Imports CR.Logging
Imports DevExpress.XtraBars
Imports UpgraderApp
Imports UpgraderApp.Registration

Public Class frmRegservClient
    Implements CR.Logging.IFormLogger, CR.IDateGetter
    Private _TestService As TestService

    Private Class Twopdel
        Inherits CR.Delegates.TwoPDelegate(Of frmRegservClient, UpgraderApp.Registration.RegStatus, CR.Bytes.ByteAppender)
        Public Sub New(parent As frmRegservClient)
            MyBase.New(parent)
        End Sub

        'Deal with registration
        Protected Overrides Sub Paramsub(obj As UpgraderApp.Registration.RegStatus, obj2 As CR.Bytes.ByteAppender)
            Frm.BarRegStat.Caption = obj.ToString
            Dim sitename = Frm._TestService.GetSiteName

            ' The appended bytes are decrypted using the fixed site name; when nothing comes back,
            ' the registration string caption keeps its previous text.
            Dim lic = SULogic.RegService.ServerReply.Encryptedbase.DecryptapplicationBa(obj2.Buff, sitename)
            If lic IsNot Nothing Then
                Frm.barRegstring.Caption = lic.ToString
            End If
        End Sub
    End Class

    Private _del As Twopdel

    Public Sub New()
        InitializeComponent()
        Bardate.EditValue = Now


        ' SetRegistrationStatus calls through _parent._del, so _del is assigned before the
        ' TestService that can call it is created.
        _del = New Twopdel(Me)
        _lastDateSet = Now
        _TestService = New TestService(Me)
    End Sub

    Public Function getdate() As Date Implements CR.IDateGetter.getdate
        Return Bardate.EditValue
    End Function

    Private Sub barStart_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barStart.ItemClick
        _TestService.Start()

    End Sub

    Private Sub barStop_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barStop.ItemClick
        _TestService.close()


    End Sub

    Public Sub LogMessage(msg As String) Implements IFormLogger.LogMessage
        ListBox1.Items.Add(msg)

    End Sub


    Private Sub frmRegServiceClient_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AllowLog = True

        _TestService.Init()
        ' Every 30 seconds Timer1 moves the bar date forward, and every second TimEnable refreshes
        ' the Start and Stop buttons.
        Timer1.Interval = 30000
        Timer1.Enabled = True
        TimEnable.Interval = 1000
        TimEnable.Enabled = True

        ' With no control box, the window is closed through barexit, which closes the service
        ' before the form.
        ControlBox = False

    End Sub


    Private Sub barexit_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barexit.ItemClick
        _TestService.close()
        Close()
    End Sub

    Public Property AllowLog As Boolean Implements CR.Logging.IFormLogger.AllowLog
    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormLogger.Form
        Get
            Return Me
        End Get
    End Property


    Private Class TestService
        Inherits ThreadClasses.Safe2022Thread
        Implements IRegGrandparent

        Public Sub New(parent As frmRegservClient)
            _parent = parent
            Logger = SULogic.Logging.RegClientLogger.Inst

            Logger.InitFormLogger(parent)
            ' The testing flag is shared, so it is set before the registration functions are
            ' constructed.
            SULogic.RegService.ClientRegistrationServiceFuncs.ISTESTING = True
            reg = New SULogic.RegService.ClientRegistrationServiceFuncs(Me, parent)
            reg.Logger = Logger
        End Sub
        Public Sub SetRegistrationStatus(regstatus As RegStatus, bas As Bytes.ByteAppender) Implements IRegGrandparent.SetRegistrationStatus
            _parent._del.Delegatefunc(regstatus, bas)
        End Sub

        Public ReadOnly Property ApplicationGroup As ApplicationGroups Implements IRegGrandparent.ApplicationGroup
            Get
                Return ApplicationGroups.RegistrationServiceClient

            End Get
        End Property


        Private reg As SULogic.RegService.ClientRegistrationServiceFuncs

        Private _parent As frmRegservClient
        Public Overrides Property Logger As Logging.ALogBase
            Get
                Return MyBase.Logger
            End Get
            Set(value As Logging.ALogBase)
                MyBase.Logger = value
            End Set
        End Property

        Public Sub Init()
            reg.Init()

        End Sub

        Protected Overrides ReadOnly Property Name As String
            Get
                Return "TestService"
            End Get
        End Property

        ''' <summary>
        ''' Each pass of the worker thread hands its work to the registration functions.
        ''' </summary>
        Protected Overrides Sub ThreadFunctions()
            reg.ThreadFunctions()

        End Sub

        Protected Overrides Sub Wait()
            MyBase.Wait()
        End Sub

        Public Function GetSiteName() As String
            Return "Test Site"
        End Function

    End Class

    Private Sub Bardate_EditValueChanged(sender As Object, e As EventArgs) Handles Bardate.EditValueChanged
        _lastDateSet = Now
    End Sub
    Private _lastDateSet As Date = Now

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim newDate As Date = Bardate.EditValue
        Dim diff As TimeSpan = Now - _lastDateSet
        ' Writing EditValue raises EditValueChanged, which resets _lastDateSet, so each tick adds
        ' only the time since the last change. For example, if date D is set at wall time T, the
        ' tick at T+30s shows D+30s.
        Bardate.EditValue = newDate + diff

    End Sub

    Private Sub TimEnable_Tick(sender As Object, e As EventArgs) Handles TimEnable.Tick
        ' The buttons are the inverse of each other, so only one of Start or Stop is usable at a
        ' time.
        Dim running As Boolean = _TestService.IsRunning
        barStart.Enabled = Not running
        barStop.Enabled = running

    End Sub
End Class
