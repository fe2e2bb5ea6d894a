' Form that shows file transfer progress and, optionally, log lines while a ProgressbarApp runs.
' The constructor sizes the layout, and Load then creates the ProgressbarApp, hands it this form
' and starts it. AfterFileDataReceived turns byte counts into a fraction and passes it through
' _del to Runsub(obj, obj2), which updates the bar and labels. AfterFinalShutdown closes the form
' through _delClose.
Imports SULogic.ParentApps

Public Class frmProgress
    Implements SULogic.FileClient.IGrandParent, CodeEx.DelFuncs.FormTwoObjDelegate.IFormdel, CR.Logging.IFormLogger, CodeEx.DelFuncs.FormOneObjDelegate.IFormdel
    Dim _PbApp As SULogic.ParentApps.ProgressbarApp
    Dim _del As New CodeEx.DelFuncs.FormTwoObjDelegate(Me)
    Dim _args As SULogic.ProcessStarter.StartupArguments
    Dim _showListbox As Boolean
    Sub New(sargs As SULogic.ProcessStarter.StartupArguments, Optional ByVal Showlistbox As Boolean = False)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _args = sargs
        ' The flag is kept for Load. The client height is cut to end at the list box bottom or
        ' top, so with Top 120 and Height 150 it becomes 270 when shown and 120 when hidden.
        _showListbox = Showlistbox
        ListBox1.Visible = Showlistbox
        If Showlistbox Then
            Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, ListBox1.Height + ListBox1.Top)

        Else

            Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, ListBox1.Top)
        End If
    End Sub
    Public ReadOnly Property IsUpgraderApp As Boolean Implements SULogic.FileClient.IGrandParent.IsUpgraderApp
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ApplicationName As String Implements SULogic.FileClient.IGrandParent.ApplicationName
        Get
            Return _args.ApplicationName

        End Get
    End Property

    Public ReadOnly Property frm As Form Implements CR.Logging.IFormLogger.Form
        Get
            Return Me
        End Get
    End Property

    Public Property AllowLog As Boolean Implements CR.Logging.IFormLogger.AllowLog

    Public ReadOnly Property ServiceName As String Implements SULogic.FileClient.IGrandParent.ServiceName
        Get
            Return ""
        End Get
    End Property

    Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements SULogic.FileClient.IGrandParent.AfterFileDataReceived
        Try
            ' A zero total would give no usable fraction, so no update is sent.
            If totalsize <> 0 Then


                Dim pc As Single
                ' For example, 512 of 2048 bytes gives 0.25.
                pc = currenttotal / totalsize
                _del.Runsub(filename, pc)
            End If
        Catch ex As Exception
            If totalsize <> 0 Then

                Dim pc As Single
                pc = currenttotal / totalsize
                _del.Runsub(filename, pc)
            End If
        End Try
    End Sub

    Public Sub Runsub(obj As Object, obj2 As Object) Implements CodeEx.DelFuncs.FormTwoObjDelegate.IFormdel.Runsub
        Dim pc As Single = obj2
        Dim filename As String = obj
        ' Only fractions from 0 to 1 are applied, which keeps ProgressBar1.Value within its range.
        If (pc >= 0) And (pc <= 1) Then


            ' With Maximum 100 and pc 0.25, the bar is set to 25, and P2 shows the label as about
            ' 25.00 %.
            ProgressBar1.Value = ProgressBar1.Maximum * pc
            lbPercent.Text = "Uploaded " & Format(pc, "P2")
            lbfileName.Text = "Uploading " & filename
        End If
    End Sub

    Public Sub LogMessage(msg As String) Implements CR.Logging.IFormLogger.LogMessage
        ' Lines are only appended.
        ListBox1.Items.Add(msg)
    End Sub

    Private Sub frmProgress_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.AllowLog = True
        _PbApp = New ProgressbarApp
        If _showListbox Then


            ' The form is passed a second time only when the list box is visible.
            _PbApp.Init(Me, Me, Nothing)
        Else
            _PbApp.Init(Me, Nothing, Nothing)
        End If
        _PbApp.ConnectandStart()
        ' The title bar controls are removed once the transfer starts.
        Me.ControlBox = False

    End Sub

    ''' <summary>
    ''' Nothing happens here; closing is left to AfterFinalShutdown.
    ''' </summary>
    Public Sub Shutdown(bwasfrombelow As Boolean) Implements SULogic.FileClient.IGrandParent.Shutdown
    End Sub


    Dim _delClose As New CodeEx.DelFuncs.FormOneObjDelegate(Me)
    Public Sub Runsub(obj As Object) Implements CodeEx.DelFuncs.FormOneObjDelegate.IFormdel.Runsub
        Me.Close()
    End Sub

    Public Sub AfterFinalShutdown() Implements SULogic.FileClient.IGrandParent.AfterFinalShutdown
        ' Closing goes through the FormOneObjDelegate wrapper, which ends in Runsub(obj) above.
        _delClose.Runsub(Nothing)
    End Sub
End Class
