Imports BRILETEC.GridUtilities
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

' GridViewcontext: toolbar buttons that follow a grid's focused row, and the right-click menu.
Public Class GridContextTests

    Public Class Row
        Implements CR.INameObject, IContextEnableObject
        Public Property Name As String Implements CR.INameObject.Name
        Public NoDelete As Boolean
        Public ReadOnly Property NameProperty As String Implements CR.INameObject.NameProperty
            Get
                Return "Name"
            End Get
        End Property
        Public ReadOnly Property Caption As String Implements CR.INameObject.Caption
            Get
                Return "Row"
            End Get
        End Property
        Public Function ShouldEnableButton(button As BarButtonItem) As Object Implements IContextEnableObject.ShouldEnableButton
            Return Not (NoDelete AndAlso button.Caption.StartsWith("Delete"))
        End Function
    End Class

    ' A form holding a grid whose view shows the rows through a BindingSource.
    Friend Shared Function GridForm(rows As IList, ByRef gv As GridView) As Form
        Dim f As New Form, gc As New GridControl With {.Dock = DockStyle.Fill}
        gv = New GridView(gc)
        gc.DataSource = New BindingSource With {.DataSource = rows}
        f.Controls.Add(gc)
        f.Show()
        Return f
    End Function

    <Fact>
    Public Sub GridViewcontext_ButtonsFollowFocus_MenuMirrorsThem_GetobjectGivesClickedRow()
        Dim rows As New List(Of Row) From {New Row With {.Name = "a"}, New Row With {.Name = "b"}, New Row With {.Name = "c", .NoDelete = True}}
        Dim gv As GridView = Nothing
        Dim add As New BarButtonItem With {.Caption = "Add"}, edit As New BarButtonItem With {.Caption = "Edit"}, del As New BarButtonItem With {.Caption = "Delete"}
        Dim clicked As Row = Nothing
        Using f = GridForm(rows, gv)
            Dim ctx As New GridViewcontext(Of Row)(gv)
            ctx.AddButtons(False, add)
            ctx.AddButtons(True, edit)
            ctx.AddButtons(True, del, True)
            AddHandler edit.ItemClick, Sub(s, e) clicked = ctx.Getobject(e)

            gv.FocusedRowHandle = 1
            Assert.Equal("Edit b", edit.Caption)
            Assert.Equal("Delete  b", del.Caption)
            Assert.Equal("Add", add.Caption)
            Assert.True(del.Enabled)
            edit.PerformClick()
            Assert.Same(rows(1), clicked)

            ' The menu over row 0 names row 0, and its Edit entry acts on that row, not the focused one.
            Dim menu = gv.RaisePopupMenuShowing(0, True)
            Assert.Equal({"Add", "Edit a", "Delete  a"}, menu.Items.Select(Function(m) m.Caption).ToArray())
            menu.Items(1).RaiseClick()
            Assert.Same(rows(0), clicked)

            ' Row c refuses the delete button: the menu leaves it out, and focusing c disables it.
            Assert.Equal({"Add", "Edit c"}, gv.RaisePopupMenuShowing(2, True).Items.Select(Function(m) m.Caption).ToArray())
            gv.FocusedRowHandle = 2
            Assert.False(del.Enabled)
            Assert.True(edit.Enabled)
            ' Back on row a the button and its menu entry return.
            gv.FocusedRowHandle = 0
            Assert.True(del.Enabled)
            Assert.Equal({"Add", "Edit a", "Delete  a"}, gv.RaisePopupMenuShowing(0, True).Items.Select(Function(m) m.Caption).ToArray())
        End Using
    End Sub
End Class
