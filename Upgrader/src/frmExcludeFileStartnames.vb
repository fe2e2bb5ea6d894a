' Edits a directory's exclusion list of file-name starts in a grid. On load the strings are
' wrapped as StringWrapper rows bound to the grid; add, delete and delete-all change that bound
' list in place, and only Save copies it back to the directory object with an OK result, while
' exit closes with Cancel.
Imports CR
Imports BRILETEC
Imports BRILETEC.MyXtraGrid

Public Class frmExcludeFileStartnames
    ''' <summary>
    ''' Read on load and given a new ExclusionList only on save.
    ''' </summary>
    Private _db As SULogic.DirectoryPathInfo.DirectoryBase
    Private _csw As GridUtilities.GridViewcontext(Of StringWrapper)

    Public Sub New(ByVal db As SULogic.DirectoryPathInfo.DirectoryFiles)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _db = db

    End Sub

    Private Sub frmExcludeFileStartnames_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _csw = New GridUtilities.GridViewcontext(Of StringWrapper)(MyGridView1)
        _csw.AddButtons(False, Me.barAddfile, False)
        _csw.AddButtons(True, Me.bardelete, True)
        _csw.AddButtons(False, BarDeleteAll, False)
        StringWrapperBindingSource.DataSource = StringWrapper.CreateList(_db.ExclusionList)
    End Sub

    ''' <summary>
    ''' Valid only after Load has set the data source; since handlers edit this list directly, each
    ''' one calls RefreshData to redraw the grid.
    ''' </summary>
    Private Property swlist As List(Of StringWrapper)
        Get
            Return StringWrapperBindingSource.DataSource
        End Get
        Set(value As List(Of StringWrapper))
            StringWrapperBindingSource.DataSource=value
        End Set
    End Property

    Private Sub barAddfile_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barAddfile.ItemClick
        swlist.Add(New StringWrapper(""))
        MyGridView1.RefreshData()
    End Sub

    Private Sub bardelete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bardelete.ItemClick
        Dim sw as StringWrapper = _csw.Getobject(e)
        Me.swlist.Remove(sw)
        MyGridView1.RefreshData()
    End Sub


    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub barSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick
        ' Commits a cell still being edited, so the last typed value is in the list before
        ' conversion.
        MyGridView1.CloseEditor()
        MyGridView1.UpdateCurrentRow()
        _db.ExclusionList = CR.StringWrapper.Getstringlist(swlist)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BarDeleteAll_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarDeleteAll.ItemClick
        swlist.Clear
        MyGridView1.RefreshData()
    End Sub
End Class
