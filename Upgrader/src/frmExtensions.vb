''' <summary>
''' Dialog for editing a directory entry's list of extension strings. Load wraps each string in a
''' StringWrapper bound to the grid, the add, delete and delete-all buttons change that wrapped
''' list, and save writes the strings back to _db and closes with OK. Exit closes with Cancel and
''' leaves _db.Extensions untouched.
''' </summary>
Public Class frmExtensions

    Private _db As SULogic.DirectoryPathInfo.DirectoryBase
    Private _csw As BRILETEC.GridUtilities.GridViewcontext(Of CR.StringWrapper)

    Public Sub New(db As SULogic.DirectoryPathInfo.DirectoryFiles)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _db = db

    End Sub

    Private Sub frmExtensions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _csw = New BRILETEC.GridUtilities.GridViewcontext(Of CR.StringWrapper)(MyGridView1)
        _csw.AddButtons(False, Me.barAddfile, False)
        _csw.AddButtons(True, Me.bardelete, True)
        _csw.AddButtons(False, Me.BarDeleteAll, False)

        ' The grid edits a new wrapper list, so _db only changes when save runs.
        Me.StringWrapperBindingSource.DataSource = CR.StringWrapper.CreateList(_db.Extensions)
    End Sub


    Private Property swlist As List(Of CR.StringWrapper)
        Get
            ' Relies on the list assigned in Load being the DataSource.
            Return Me.StringWrapperBindingSource.DataSource
        End Get
        Set(ByVal value As List(Of CR.StringWrapper))
            Me.StringWrapperBindingSource.DataSource = value
        End Set
    End Property

    Private Sub barAddfile_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barAddfile.ItemClick
        ' The list raises no change events, so the grid must be refreshed by hand to show the new
        ' blank row.
        swlist.Add(New CR.StringWrapper(""))
        MyGridView1.RefreshData()
    End Sub

    Private Sub bardelete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bardelete.ItemClick
        Dim sw As CR.StringWrapper
        sw = _csw.Getobject(e)
        swlist.Remove(sw)
        Me.MyGridView1.RefreshData()
    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub barSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick
        ' Commits a cell still being edited to its bound item; without this the last typed value
        ' would be missing from the saved list.
        MyGridView1.CloseEditor()
        MyGridView1.UpdateCurrentRow()
        _db.Extensions = CR.StringWrapper.Getstringlist(Me.swlist)
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub BarDeleteAll_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarDeleteAll.ItemClick
        swlist.Clear()
        MyGridView1.RefreshData()
    End Sub
End Class
