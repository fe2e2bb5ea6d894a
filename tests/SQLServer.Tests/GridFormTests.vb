Imports System.ComponentModel.DataAnnotations
Imports BRILETEC
Imports CR.Connections
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports SQLLib.Serv

''' <summary>
''' Record type for the Clerks table, keyed by ClerkID. Name carries the Required data annotation
''' and is the property named through CR.INameObject.
''' </summary>
Public Class Clerk
    Inherits SQLLib.SqlObject
    Implements CR.INameObject
    Public Class lProp
        Inherits SQLLib.PropListBase
        Public Name As String = "Name"
    End Class
    <Required> Public Property Name As String Implements CR.INameObject.Name
    Public ReadOnly Property NameProperty As String = "Name" Implements CR.INameObject.NameProperty
    Public ReadOnly Property Caption As String = "Clerk" Implements CR.INameObject.Caption
    Public Overrides ReadOnly Property GetTableName As String = "Clerks"
    Public Overrides ReadOnly Property PrimaryKeyName As String = "ClerkID"
End Class

Public Class ClerkService
    Inherits SQLService(Of Clerk)
    ''' <summary>
    ''' Resolved through Db.Con at call time, so the service uses whichever database the test set
    ''' last.
    ''' </summary>
    Public Overrides Function GetCondata() As IConnectionData
        Return Db.Con
    End Function
End Class

<Collection("StandIn")>
Public Class GridFormTests
    Private ReadOnly _standIn As StandIn

    Public Sub New(standIn As StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>A grid form (the name column) and an edit dialog as a designer lays them out.</summary>
    Private Class Host
        Inherits GridHost
        Implements Redesign.IEditForm
        ''' <summary>
        ''' The dialog, its binding source and the save and exit buttons are the parts the edit-form
        ''' interface hands out through the private properties below.
        ''' </summary>
        Public ReadOnly Dialog As New Form, DialogBs As New BindingSource, SaveB As New BarButtonItem, ExitB As New BarButtonItem
        Public ReadOnly NameEdit As New DevExpress.XtraEditors.TextEdit, Group As New DevExpress.XtraLayout.LayoutControlGroup
        Public Sub New()
            ' The grid has one visible column, bound to Name at index 0, which is the column index
            ' passed to every Type call in the test.
            MyBase.New(New GridColumn With {.FieldName = "Name", .Visible = True, .VisibleIndex = 0})
            ' With formatting enabled, this binding ties the editor's EditValue to the Name of the
            ' record the dialog's binding source holds, so setting EditValue changes that record.
            NameEdit.DataBindings.Add(New Binding("EditValue", DialogBs, "Name", True))
            Group.Items.Add(New DevExpress.XtraLayout.LayoutControlItem With {.Control = NameEdit})
            Dialog.Controls.Add(NameEdit)
        End Sub
        ''' <summary>
        ''' These interface members are private, so other code reaches the dialog parts only through
        ''' Redesign.IEditForm.
        ''' </summary>
        Private ReadOnly Property EditFrm As Form Implements Redesign.IEditForm.Frm
            Get
                Return Dialog
            End Get
        End Property
        Private ReadOnly Property ExitBar As BarButtonItem Implements Redesign.IEditForm.ExitBar
            Get
                Return ExitB
            End Get
        End Property
        Private ReadOnly Property SaveBar As BarButtonItem Implements Redesign.IEditForm.SaveBar
            Get
                Return SaveB
            End Get
        End Property
        Private ReadOnly Property ControlGroup As DevExpress.XtraLayout.LayoutControlGroup Implements Redesign.IEditForm.ControlGroup
            Get
                Return Group
            End Get
        End Property
        Private ReadOnly Property EditBindingSource As BindingSource Implements Redesign.IEditForm.BindingSource
            Get
                Return DialogBs
            End Get
        End Property
    End Class

    <Fact>
    Public Sub GridAndEditFormControllers_LoadAddEditSaveDeleteReachTheDatabase()
        Db.Con = _standIn.Con("Clerks")
        Dim svc As New ClerkService
        Ok(svc.PerformsqlNonquery("CREATE TABLE Clerks (ClerkID int IDENTITY(1,1) NOT NULL, Name varchar(50) NULL)"))
        Ok(svc.SaveObject(New Clerk With {.Name = "Ann"}))
        ' Re-reads the table on every call, so each check below sees what reached the database
        ' rather than the grid's own list.
        Dim names = Function() svc.GetAll().Select(Function(c) c.Name)
        Dim h As New Host
        ' The host's form and the dialog are disposed when the block ends, even if an assertion
        ' fails.
        Using frm = h.Frm, dialog = h.Dialog
            Dim fg As New GridForm.FormGridH(Of Clerk)(h, svc)
            fg.Load()
            Assert.Equal({"Ann"}, fg.ObjectList.Select(Function(c) c.Name))
            ' Add makes a new row that the first Type call fills. The second renames the existing
            ' record, and both changes are expected in the table.
            h.Add.PerformClick()
            h.Type(1, 0, "Bob")
            h.Type(0, 0, "Anna")
            Assert.Equal({"Anna", "Bob"}, names())
            ' Focuses the second row so Del removes the record added above, leaving one row.
            h.Gv.FocusedRowHandle = 1
            h.Del.PerformClick()
            Assert.Equal({"Anna"}, names())

            Dim h2 As New Host
            Using frm2 = h2.Frm, dialog2 = h2.Dialog
                ' The second host gets its rows directly from the service, and an edit made
                ' through its grid builder is expected to reach the table.
                h2.Bs.DataSource = svc.GetAll()
                Dim gb As New Redesign.Grid.GridViewBuilder(Of Clerk)(h2, h2.Gv, svc)
                h2.Type(0, 0, "Anne")
                Assert.Equal({"Anne"}, names())
            End Using

            ' Edits the record in row 0 through the dialog. The value set on the bound editor is
            ' expected in the table once Save is clicked.
            Dim eb As New Redesign.EditForm.EditFormBuilder(Of Clerk)(svc, h, fg.ObjectList(0))
            h.Dialog.Show()
            h.NameEdit.EditValue = "Annie"
            h.SaveB.PerformClick()
            Assert.Equal({"Annie"}, names())
        End Using
    End Sub
End Class
