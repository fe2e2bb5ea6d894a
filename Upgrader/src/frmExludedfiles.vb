' Lets the user edit a DirectoryFiles object's exclude-file list in a grid: the constructor loads
' AllExcludeFilesList as StringWrapper rows, delete rebuilds the rows without the selected values,
' and save writes every row's value back and closes. The form works on its own copy of the
' strings, so the stored list changes only on save and exit discards edits.
Imports CR
Imports SULogic
Imports SULogic.DirectoryPathInfo
Public Class frmExludedfiles
    Dim _df As DirectoryFiles
    Sub New(ByVal df As DirectoryFiles)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _df = df
        SetDatasource()
    End Sub

    Private Sub SetDatasource(Optional lststr As List(Of String) = Nothing)
        ' With no list given, the stored exclusions are shown, as in the constructor.
        If IsNothing(lststr) Then lststr = _df.AllExcludeFilesList
        Dim slist As New List(Of StringWrapper)
        For Each str As String In lststr
            slist.Add(New StringWrapper(str))
        Next
        Me.StringWrapperBindingSource.DataSource = slist
    End Sub

    Private Sub BarDeleteSelected_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarDeleteSelected.ItemClick
        Dim lst As New List(Of String)
        Dim sw As StringWrapper

        Dim selection = MyGridView1.GetSelectedRows
        For Each row In selection
            sw = MyGridView1.GetRow(row)
            lst.Add(sw.StrValue)
        Next

        ' Reads the rows currently bound, including edits not yet saved.
        Dim remaining = CType(StringWrapperBindingSource.DataSource, List(Of StringWrapper)).ConvertAll(Of String)(Function(w) w.StrValue)



        For Each str As String In lst
            If remaining.Contains(str) Then
                ' Remove drops only the first match, so with two "a.tmp" rows and one selected,
                ' one stays.
                remaining.Remove(str)
            End If
        Next

        SetDatasource(remaining)


        MyGridView1.RefreshData()
    End Sub


    Private Sub barSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick
        ' Commits a cell still being edited so its typed value reaches the wrapper before it is
        ' read.
        MyGridView1.CloseEditor()
        MyGridView1.UpdateCurrentRow()
        Dim newList As New List(Of String)
        Dim stvalue = CType(StringWrapperBindingSource.DataSource, List(Of StringWrapper))
        For Each st In stvalue
            newList.Add(st.StrValue)
        Next

        _df.AllExcludeFilesList = newList
        Me.Close()
    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        Me.Close()
    End Sub
End Class
