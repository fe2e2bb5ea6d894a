Imports BRILETEC
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns

' The grid and edit-form controllers over a service that the host hands in.
Public Class GridFormTests

    ' The Job grid: a name, a lookup of shifts and a checked combo of helpers.
    Private Shared Function JobGrid() As GridHost
        ' The Type calls in the tests address cells by these visible indexes: 0 is Name, 1 is
        ' Shift and 2 is Helpers.
        Return New GridHost(New GridColumn With {.FieldName = "Name", .Visible = True, .VisibleIndex = 0},
                            New GridColumn With {.FieldName = "Shift", .Visible = True, .VisibleIndex = 1, .ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit},
                            New GridColumn With {.FieldName = "Helpers", .Visible = True, .VisibleIndex = 2, .ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit})
    End Function

    ''' <summary>
    ''' FormGridH loads its own list from the service, so the test never sets the binding source.
    ''' </summary>
    <Fact>
    Public Sub FormGridH_LoadsAddsSavesValidEditsAndDeletes()
        ' JobService numbers its jobs in order, so "a" gets PrimaryKey 1 and "b" gets 2.
        Dim svc As New JobService("a", "b"), h = JobGrid()
        Using h.Frm
            Dim fg As New GridForm.FormGridH(Of Job)(h, svc)
            fg.Load()
            ' The controller must hold the very list that GetAll returns, so rows it adds or
            ' removes show up in svc.Items.
            Assert.Same(svc.Items, fg.ObjectList)
            ' The Add caption is built from Job.Caption, and the Delete caption from the focused
            ' row's name, which is "a" on row 0 after loading.
            Assert.Equal("Add New Job", h.Add.Caption)
            Assert.Equal("Delete a", h.Del.Caption)
            Assert.False(h.Frm.ControlBox)
            ' The lookup is filled from the Shift enum, and the test expects Late_Night to be
            ' shown as "Late Night".
            Assert.Equal({"Early", "Late Night"}, Shown(CType(h.Gv.Columns("Shift").ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit)))

            ' Add appends a blank Job to the service's list and focuses it, so the new row is
            ' index 2 of the three.
            h.Add.PerformClick()
            Assert.Equal(3, svc.Items.Count)
            Assert.Same(svc.Items(2), fg.GetfocusObject())
            ' The new row has no name yet, so an edit elsewhere is not saved; naming it saves it.
            h.Type(2, 1, Shift.Late_Night)
            Assert.Empty(svc.Saved)
            h.Type(2, 0, "c")
            Assert.Equal("c", svc.Items(2).Name)
            ' Only the naming edit reaches SaveObject, once, and it passes the same Job instance
            ' that is in the list.
            Assert.Same(svc.Items(2), svc.Saved.Single())
            ' The Delete caption follows the focused row's name as it changes.
            Assert.Equal("Delete c", h.Del.Caption)

            h.Gv.FocusedRowHandle = 0
            Dim a = svc.Items(0)
            ' With the service's default NMAllowDelete, the test expects the delete to go ahead
            ' and no dialog to appear.
            h.Del.PerformClick()
            Assert.Same(a, svc.Deleted.Single())
            Assert.Equal({"b", "c"}, svc.Items.Select(Function(j) j.Name))
        End Using
    End Sub

    <Fact>
    Public Sub FormGridH_Delete_RefusedKeepsTheRecord_ConfirmedDeletesIt()
        Dim svc As New JobService("a", "b"), h = JobGrid()
        ' answer.Captions counts the message boxes shown while the DialogAnswerer is alive.
        Using frm = h.Frm, answer As New DialogAnswerer
            Dim fg As New GridForm.FormGridH(Of Job)(h, svc)
            fg.Load()
            ' A refusal that carries only a message shows one dialog and leaves both the service
            ' and the list untouched.
            svc.Answer = New CR.NMAllowDelete("in use")
            h.Del.PerformClick()
            Assert.Single(answer.Captions)
            Assert.Empty(svc.Deleted)
            Assert.Equal(2, svc.Items.Count)

            ' With letuserchoose set, Serror becomes a question; the answerer accepts it, so a
            ' second dialog appears and the record is deleted.
            svc.Answer = New CR.NMAllowDelete With {.letuserchoose = True, .Serror = "Delete a?"}
            h.Del.PerformClick()
            Assert.Equal(2, answer.Captions.Count)
            Assert.Equal("a", svc.Deleted.Single().Name)
            Assert.Equal({"b"}, svc.Items.Select(Function(j) j.Name))
        End Using
    End Sub

    <Fact>
    Public Sub FormGridH_LookupChoice_SetsTheEnumAndSaves()
        Dim svc As New JobService("a"), h = JobGrid()
        Using h.Frm
            Dim fg As New GridForm.FormGridH(Of Job)(h, svc)
            fg.Load()
            ' As in GridHost.Type, the grid control's first child is a DataGridView, which lets
            ' the test open a real cell editor.
            Dim g = DirectCast(h.Gc.Controls(0), DataGridView)
            g.CurrentCell = g.Rows(0).Cells(1)
            g.BeginEdit(True)
            ' Index 1 is the second shift in enum order, Late_Night.
            DirectCast(g.EditingControl, ComboBox).SelectedIndex = 1
            g.EndEdit()
            Assert.Equal(Shift.Late_Night, svc.Items(0).Shift)
            Assert.Same(svc.Items(0), svc.Saved.Single())
            ' The cell stores the enum value but formats it as the lookup's display text.
            Assert.Equal("Late Night", g.Rows(0).Cells(1).FormattedValue)
        End Using
    End Sub

    <Fact>
    Public Sub LookupBuilder_SetToFirstValue_SelectsTheFirstRowByItsValue()
        Dim people As New List(Of Person) From {New Person With {.Name = "Ann", .PrimaryKey = 1}, New Person With {.Name = "Bob", .PrimaryKey = 2}}
        Using le As New DevExpress.XtraEditors.LookUpEdit
            ' The final True asks for the first row to be selected, and EditValue takes its
            ' ValueMember, the key 1, not the name "Ann".
            NewStuff.SWLookupBuilder.UpdateLookup(people, "Name", "PrimaryKey", le, True)
            Assert.Equal(1, le.EditValue)
        End Using
    End Sub

    <Fact>
    Public Sub FormGridH_DeleteWithAnOpenEditor_LeavesTheOtherRows()
        Dim svc As New JobService("a", "b"), h = JobGrid()
        Using h.Frm
            Dim fg As New GridForm.FormGridH(Of Job)(h, svc)
            fg.Load()
            Dim g = DirectCast(h.Gc.Controls(0), DataGridView)
            g.CurrentCell = g.Rows(0).Cells(0)
            ' An editor is left open on row 0 while that row is deleted, then closed afterwards.
            g.BeginEdit(True)
            h.Del.PerformClick()
            g.EndEdit()
            ' Closing the stale editor must not write into "b" or save it, and "b" must stay in
            ' the list.
            Assert.Equal({"b"}, svc.Items.Select(Function(j) j.Name))
            Assert.Empty(svc.Saved)
        End Using
    End Sub

    Private Shared Function Shown(edit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase) As String()
        ' Reads each row of the lookup's BindingSource through TypeDescriptor by DisplayMember, so
        ' the same helper works for enum rows, Person rows and any other row type.
        Return DirectCast(edit.DataSource, BindingSource).Cast(Of Object).Select(Function(r) CStr(ComponentModel.TypeDescriptor.GetProperties(r)(edit.DisplayMember).GetValue(r))).ToArray()
    End Function

    <Fact>
    Public Sub GridViewBuilder_FillsLookups_SavesValidEdits_Deletes()
        Dim svc As New JobService("a", "b"), h = JobGrid()
        Using h.Frm
            ' Unlike FormGridH, GridViewBuilder does not load the list itself, so the data source
            ' is bound before it is built.
            h.Bs.DataSource = svc.Items
            Dim gb As New Redesign.Grid.GridViewBuilder(Of Job)(h, h.Gv, svc)
            gb.BuildgridLookups()
            Assert.Equal("Add New Job", h.Add.Caption)
            Dim shifts = DirectCast(h.Gv.Columns("Shift").ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit)
            Assert.Equal({"Early", "Late Night"}, Shown(shifts))
            Dim helpers = DirectCast(h.Gv.Columns("Helpers").ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit)
            ' The Helpers combo lists the people the service returns for Person, chosen by the
            ' CheckComboProperty on Job.Helpers.
            Assert.Equal({"Ann", "Bob"}, Shown(helpers))
            Assert.Equal("PrimaryKey", helpers.ValueMember)

            h.Gv.FocusedRowHandle = 1
            Assert.Equal("Delete b", h.Del.Caption)
            h.Type(1, 0, "bb")
            Assert.Same(svc.Items(1), svc.Saved.Single())
            ' An empty name fails validation, so Saved still holds only the earlier save.
            h.Type(1, 0, "")
            Assert.Single(svc.Saved)

            h.Add.PerformClick()
            Assert.Equal(3, svc.Items.Count)
            ' After Add there are three rows, and row 0 is still "a".
            h.Gv.FocusedRowHandle = 0
            Dim a = svc.Items(0)
            h.Del.PerformClick()
            Assert.Same(a, svc.Deleted.Single())
            Assert.Equal(2, svc.Items.Count)
        End Using
    End Sub

    ' An add/edit dialog laid out as a designer would: bound editors in layout items.
    Public Class EditHost
        Implements Redesign.IEditForm
        ''' <summary>
        ''' These are the parts IEditForm exposes; EditFormBuilder finds its editors through Group
        ''' and Bs.
        ''' </summary>
        Public ReadOnly Form As New Form, Bs As New BindingSource, Group As New DevExpress.XtraLayout.LayoutControlGroup
        Public ReadOnly SaveB As New BarButtonItem, ExitB As New BarButtonItem
        Public ReadOnly NameEdit As New DevExpress.XtraEditors.TextEdit, ShiftEdit As New DevExpress.XtraEditors.LookUpEdit
        Public ReadOnly HelpersEdit As New DevExpress.XtraEditors.CheckedComboBoxEdit
        Public Sub New()
            ' Each editor binds EditValue to the Job property of the same name through Bs, with
            ' formatting on, then is placed in the layout group and on the form.
            For Each p In {New KeyValuePair(Of String, Control)("Name", NameEdit), New KeyValuePair(Of String, Control)("Shift", ShiftEdit), New KeyValuePair(Of String, Control)("Helpers", HelpersEdit)}
                p.Value.DataBindings.Add(New Binding("EditValue", Bs, p.Key, True))
                Group.Items.Add(New DevExpress.XtraLayout.LayoutControlItem With {.Control = p.Value})
                Form.Controls.Add(p.Value)
            Next
        End Sub
        Public ReadOnly Property Frm As Form Implements Redesign.IEditForm.Frm
            Get
                Return Form
            End Get
        End Property
        Public ReadOnly Property ExitBar As BarButtonItem Implements Redesign.IEditForm.ExitBar
            Get
                Return ExitB
            End Get
        End Property
        Public ReadOnly Property SaveBar As BarButtonItem Implements Redesign.IEditForm.SaveBar
            Get
                Return SaveB
            End Get
        End Property
        Public ReadOnly Property ControlGroup As DevExpress.XtraLayout.LayoutControlGroup Implements Redesign.IEditForm.ControlGroup
            Get
                Return Group
            End Get
        End Property
        Public ReadOnly Property BindingSource As BindingSource Implements Redesign.IEditForm.BindingSource
            Get
                Return Bs
            End Get
        End Property
    End Class

    <Fact>
    Public Sub EditFormBuilder_EditsACopy_RefusesInvalid_SavesBackIntoTheRecord()
        ' job is the service's own record; the builder is expected to edit a copy and write it
        ' back only on a valid save.
        Dim svc As New JobService("a"), h As New EditHost, job = svc.Items(0)
        Using frm = h.Form, answer As New DialogAnswerer
            Dim eb As New Redesign.EditForm.EditFormBuilder(Of Job)(svc, h, job)
            h.Form.Show()
            Assert.Equal("Edit a", h.Form.Text)
            Assert.NotSame(job, eb.EditObject)
            ' The copy starts with the record's values, so the bound editor shows "a".
            Assert.Equal("a", h.NameEdit.EditValue)
            Assert.Equal({"Early", "Late Night"}, Shown(h.ShiftEdit.Properties))
            Assert.Equal({"Ann", "Bob"}, Shown(h.HelpersEdit.Properties))

            h.NameEdit.EditValue = ""
            h.SaveB.PerformClick()
            ' The empty name is refused with one dialog, and the form stays open.
            Assert.Single(answer.Captions)
            Assert.True(h.Form.Visible)
            Assert.Empty(svc.Saved)

            h.NameEdit.EditValue = "a2"
            h.ShiftEdit.EditValue = Shift.Late_Night
            ' Helpers is a string of Person keys; "1, 2" picks Ann and Bob.
            h.HelpersEdit.EditValue = "1, 2"
            h.SaveB.PerformClick()
            Assert.Equal(DialogResult.OK, h.Form.DialogResult)
            ' The service saves the edited copy, and the copy's values are then written into the
            ' original record.
            Assert.Same(eb.EditObject, svc.Saved.Single())
            Assert.Equal({"a2", "1, 2"}, {job.Name, job.Helpers})
            Assert.Equal(Shift.Late_Night, job.Shift)
        End Using
    End Sub
End Class
