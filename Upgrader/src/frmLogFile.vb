' Shows a log file's lines in a list and lets the user delete that file or close the form. The
' form caption doubles as the file path: each constructor sets it, either to a given path or to
' the logger's file name for the current time. The load and delete handlers then read the path
' back from Text.
Imports CR.Logging

Public Class frmLogFile
    Private _logger As ALogBase

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        _logger = SULogic.Logging.UpgradeLogger.Inst
        Me.Text = _logger.GetChangingFileName(Now, "")

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub new(ByVal path As String, Optional ByVal logger As CR.Logging.ALogBase = Nothing)
        ' This call is required by the designer.
        InitializeComponent()
        If logger Is Nothing Then
            _logger = SULogic.Logging.UpgradeLogger.Inst()
        Else
            _logger = logger
        End If
        If path = "" Then
            Text = _logger.GetChangingFileName(Now, "")
        Else
            Text = path
        End If

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub frmLogFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ALogBase.LoadFile(Text, listBox1)
        ControlBox = False
    End Sub

    Private Sub barDelete_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barDelete.ItemClick
        If MsgBox("Are sure you wish to delete this file ?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' If the file is already gone, nothing happens and the form stays open; a failed
            ' delete shows the error message and also leaves the form open.
            If IO.File.Exists(Text) = True Then
                Try
                    IO.File.Delete(Text)
                    Me.Close()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End If
    End Sub

    Private Sub barExit_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barExit.ItemClick
        Me.Close()
    End Sub
End Class
