' Keeps registered toolbar buttons in step with the grid row of type t that is focused or
' right-clicked. Each BarButtonItem is wrapped in a ButIsedit, which sets the button's enabled
' state, caption and Tag from the row and mirrors the button as a DXMenuItem. Right-clicking a
' data row shows a menu of the mirrors that pass the enable check, and clicking a mirror performs
' the button's click.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Namespace GridUtilities
Public Class GridViewcontext(Of t As Class)
    Sub AddButtons(isedit As Boolean, button As BarButtonItem, Optional isdelete As Boolean = False)
        _lstbt.Add(New ButIsedit(isedit, button, isdelete, Me))

    End Sub
    Protected WithEvents _gv As GridView
    Sub New(gv As GridView)
        _gv = gv
    End Sub

    Protected Overridable Sub _gv_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles _gv.FocusedRowChanged
        Dim obj As t = TryCast(_gv.GetRow(_gv.FocusedRowHandle), t)
        ' A focused row that is missing or not a t leaves the buttons in their previous state.
        If obj Is Nothing Then Return
        For Each b In _lstbt
            b.SetObject(obj)
        Next

    End Sub

    Private Sub _gv_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles _gv.PopupMenuShowing
        Dim shouldAdd As Boolean
        If e.HitInfo.InDataRow Then
            Dim obj As t = _gv.GetRow(e.HitInfo.RowHandle)
            ' The grid's default menu is replaced, so only the mirrored button items appear for
            ' data rows.
            e.Menu = New GridViewMenu(_gv)
            For Each b In _lstbt
                b.SetmuObject(obj, shouldAdd)
                If shouldAdd Then
                    b.Addtomenu(e)
                End If
            Next
        End If


    End Sub
    Protected _lstbt As New List(Of ButIsedit)
    Public Function Getobject(e As DevExpress.XtraBars.ItemClickEventArgs) As t
        ' The Tag holds the row last set by focus or by the popup menu, so a menu click acts on
        ' the right-clicked row even when another row is focused. When there is no Tag, the
        ' focused row is used.
        Dim obj As t = e.Item.Tag
        If obj Is Nothing Then

            obj = _gv.GetRow(_gv.FocusedRowHandle)
        End If
        Return obj
    End Function
    Public Sub Refresh()
        Dim obj As t = _gv.GetRow(_gv.FocusedRowHandle)
        For Each e In _lstbt
            e.SetObject(obj)
        Next
    End Sub
    Class ButIsedit
        Public Sub New(isedit As Boolean, button As BarButtonItem, isdelete As Boolean, parent As GridViewcontext(Of t))
            Me.isedit = isedit
            Me.button = button
            ' The original caption and enabled state are kept so that each row rebuilds captions
            ' from the base text and starts the enable check from the designed state.
            _ogtext = button.Caption
            _ogenabled = button.Enabled
            _mu = New DXMenuItem(button.Caption)
            _mu.Image = Me.button.Glyph
            Me.isdelete = isdelete
            _parent = parent
        End Sub
        Public isedit As Boolean
        Private WithEvents button As BarButtonItem
        Private _ogtext As String
        Private _ogenabled As Boolean
        Private WithEvents _mu As DXMenuItem
        Private isdelete As Boolean
        Private _parent As GridViewcontext(Of t)

        Sub SetObject(obj As t)
            button.Enabled = ShouldEnableorAdd(obj)
            button.Caption = GetCaption(obj)
            _mu.Caption = button.Caption
            button.Tag = obj
        End Sub
        Private Function GetCaption(obj As t) As String
            If Not isedit Then
                Return _ogtext
            Else
                Dim o = TryCast(obj, CR.INameObject)
                If o Is Nothing Then
                    Return _ogtext
                Else

                    ' Example: base text "Edit" and name "Pump" give "Edit Pump", while a delete
                    ' button gives "Delete  Pump" regardless of its base text.
                    If isdelete Then
                        Return "Delete  " & o.Name
                    Else
                        Return _ogtext & " " & o.Name
                    End If
                End If
            End If
        End Function
        Private Function ShouldEnableorAdd(obj As t) As Boolean
            Dim badded As Boolean
            ' The button is briefly set to its original enabled state for the parent's check, so a
            ' button disabled by an earlier row can be enabled again. Its current state is then
            ' restored, so the check itself changes nothing.
            Dim bcur = button.Enabled
            button.Enabled = _ogenabled
            Dim bdef = _parent.ShouldEnableorAdd(button, obj, badded)
            button.Enabled = bcur
            ' An override from the parent decides the result. Otherwise the row decides, and a row
            ' that does not implement IContextEnableObject enables the button.
            If badded Then Return bdef
            If obj IsNot Nothing Then
                Dim i = TryCast(obj, IContextEnableObject)
                If i Is Nothing Then Return True
                Return i.ShouldEnableButton(button)
            Else
                If isedit Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Friend Sub SetmuObject(obj As t, ByRef shouldadd As Boolean)
            shouldadd = ShouldEnableorAdd(obj)
            If shouldadd Then
                _mu.Caption = GetCaption(obj)
            End If
            button.Tag = obj

        End Sub

        Private Sub _mu_Click(sender As Object, e As EventArgs) Handles _mu.Click
            button.PerformClick()
        End Sub

        Friend Sub Addtomenu(e As PopupMenuShowingEventArgs)
            e.Menu.Items.Add(_mu)
        End Sub
    End Class
    ''' <summary>
    ''' A button that is always visible and enabled in its original state defers to the row: this
    ''' returns True with no override. Any other button is forced off with the override flag set.
    ''' </summary>
    Public Overridable Function ShouldEnableorAdd(bt As BarButtonItem, obj As t, ByRef bhasoverriden As Boolean) As Boolean
        Dim bret As Boolean = False
        If bt.Visibility = BarItemVisibility.Always AndAlso bt.Enabled Then
            bret = True
            bhasoverriden = False
            Return bret
        Else
            bhasoverriden = True
            Return bret
        End If
    End Function
End Class
End Namespace
