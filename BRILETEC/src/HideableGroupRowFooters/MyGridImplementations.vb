' Adds a grid view whose group footers can be hidden by nesting level, plus a plain customer
' record and a Delete-key handler. The registrator makes the grid build MyGridView and
' MyGridViewInfo. During layout, the view info passes each footer level to the view's
' ShowGroupFooter delegate. GetRowFooterCount reports the footer count minus the hidden levels.
' CalcRowFooterInfo then places only the visible footers, so the handler must give the same answer
' for a level in both calls.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Registrator
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.ComponentModel
#Region "Hide specified group's foother"

Namespace HideableGroupRowFooters
    ''' <summary>
    ''' Plugs the custom view and view info into the grid; the grid calls these factory overrides
    ''' instead of the stock ones.
    ''' </summary>
    Public Class MyGridInfoRegistrator
        Inherits GridInfoRegistrator

        Public Overrides Function CreateView(ByVal grid As GridControl) As BaseView
            Return New MyGridView(grid)
        End Function
        Public Overrides Function CreateViewInfo(ByVal view As BaseView) As BaseViewInfo
            ' Expects a MyGridView; CType throws InvalidCastException for any other view type.
            Return New MyGridViewInfo(CType(view, MyGridView))
        End Function
        Public Overrides ReadOnly Property ViewName() As String
            Get
                ' Must match MyGridView.ViewName so the registrator and the view use the same
                ' name.
                Return "MyGridView"
            End Get
        End Property
    End Class

    Public Class MyGridView
        Inherits GridView

        ''' <summary>
        ''' A public delegate field rather than an event, so assigning it replaces any earlier
        ''' handler, and while it is Nothing every footer stays visible. The handler only receives a
        ''' level, so hiding applies to every group at that level.
        ''' </summary>
        Public ShowGroupFooter As ShowGroupFooterEventHandler

        Public Sub New()
            Me.New(Nothing)
        End Sub
        Public Sub New(ByVal grid As GridControl)
            MyBase.New(grid)
        End Sub
        Protected Overrides ReadOnly Property ViewName() As String
            Get
                Return "MyGridView"
            End Get
        End Property

        Friend Sub RaiseViewInfoShowGroupFooter(ByVal sender As Object, ByVal e As ShowGroupFooterEventArgs)
            If ShowGroupFooter IsNot Nothing Then
                ShowGroupFooter(sender, e)
            End If
        End Sub
    End Class

    Public Class ShowGroupFooterEventArgs
        Inherits EventArgs

        Private _footerLevel As Integer
        ''' <summary>
        ''' Defaults to True, so a handler that leaves Visible alone keeps the footer shown.
        ''' </summary>
        Private footerVisible As Boolean = True


        Public Sub New(ByVal aFooterLevel As Integer)
            Me._footerLevel = aFooterLevel
        End Sub
        Public ReadOnly Property FooterLevel() As Integer
            Get
                Return _footerLevel
            End Get
        End Property
        Public Property Visible() As Boolean
            Get
                Return footerVisible
            End Get
            Set
                footerVisible = value
            End Set
        End Property
    End Class

    Public Class MyGridViewInfo
        Inherits GridViewInfo

        Public Sub New(ByVal gridView As MyGridView)
            MyBase.New(gridView)
        End Sub


        ''' <summary>
        ''' Lays out the footers of one row, innermost first, from top to bottom. Each level is
        ''' offered to the ShowGroupFooter handler, and hidden levels are skipped. Example: three
        ''' footer levels with the middle one hidden. GetRowFooterCount gave 2, so the loop places
        ''' the innermost footer, skips the middle level while raising the count to 3, then places
        ''' the outermost footer directly below the first.
        ''' </summary>
        Protected Overrides Sub CalcRowFooterInfo(ByVal ri As GridRowInfo, ByVal row As GridRow, ByVal nextRow As GridRow)
            Dim footerHeight As Integer = ri.RowFooters.RowFootersHeight

            ' No footer space on this row, so there is nothing to lay out.
            If footerHeight = 0 Then
                Return
            End If

            Dim showCurrentRowFooter As Boolean = IsShowCurrentRowFooter(ri)
            Dim currentRowFooterLevel As Integer = ri.Level
            Dim currentRowFooterRowHandle As Integer = ri.RowHandle
            ' A data row, or a group row whose own footer is not shown, starts from its parent
            ' group's footer. When the current footer is skipped, the level and the left edge also
            ' move out one step.
            If Not ri.IsGroupRow OrElse Not showCurrentRowFooter Then
                currentRowFooterRowHandle = View.GetParentRowHandle(currentRowFooterRowHandle)
            End If

            If Not showCurrentRowFooter Then
                currentRowFooterLevel -= 1
            End If
            ' The footer area sits at the bottom of the row, above the row separator, and footers
            ' stack downward from its top.
            Dim top As Integer = ri.TotalBounds.Bottom - footerHeight - ri.RowSeparatorBounds.Height
            Dim left As Integer = ri.IndentRect.Right - (If(Not showCurrentRowFooter, LevelIndent, 0))

            ' In right-to-left layout every footer starts at the row's left edge.
            If IsRightToLeft Then
                left = ri.TotalBounds.Left
            End If

            ri.RowFooters.Bounds = New Rectangle(left, top, ri.DataBounds.Right - left, footerHeight)
            Dim count As Integer = 0
            Do While count < ri.RowFooters.RowFooterCount
                Dim e As New ShowGroupFooterEventArgs(currentRowFooterLevel)
                RaiseShowGroupFooter(e)
                If Not e.Visible Then
                    currentRowFooterLevel -= 1
                    left -= LevelIndent
                    ' RowFooterCount already excludes hidden levels, so each skipped level extends
                    ' the loop by one pass. Top is not advanced, so the remaining footers close up
                    ' without a gap.
                    ri.RowFooters.RowFooterCount += 1
                    currentRowFooterRowHandle = View.GetParentRowHandle(currentRowFooterRowHandle)
                    count += 1
                    Continue Do
                End If

                Dim rowFooterInfo As New GridRowFooterInfo()
                ri.RowFooters.Add(rowFooterInfo)
                rowFooterInfo.RowHandle = currentRowFooterRowHandle
                rowFooterInfo.Bounds = ri.Bounds
                rowFooterInfo.Level = currentRowFooterLevel
                rowFooterInfo.Bounds.Y = top
                rowFooterInfo.Bounds.X = left
                rowFooterInfo.Bounds.Width = ri.DataBounds.Right - rowFooterInfo.Bounds.Left

                rowFooterInfo.Bounds.Height = GroupFooterHeight
                top += rowFooterInfo.Bounds.Height

                If Not ri.IndicatorRect.IsEmpty Then
                    rowFooterInfo.IndicatorRect = ri.IndicatorRect
                    rowFooterInfo.IndicatorRect.Y = rowFooterInfo.Bounds.Y
                    rowFooterInfo.IndicatorRect.Height = rowFooterInfo.Bounds.Height
                End If
                ' Both Default and True draw the line. The footer then loses one pixel of height
                ' so its cells end above the line.
                If View.OptionsView.ShowHorizontalLines <> DefaultBoolean.False Then
                    ri.AddRowLineInfo(rowFooterInfo.Bounds.Left, rowFooterInfo.Bounds.Bottom - 1, rowFooterInfo.Bounds.Width, 1,
                                PaintAppearance.HorzLine)
                    rowFooterInfo.Bounds.Height -= 1
                End If
                CalcRowCellsFooterInfo(rowFooterInfo, ri)
                ' Step out to the next enclosing group for the following footer.
                currentRowFooterRowHandle = View.GetParentRowHandle(currentRowFooterRowHandle)
                currentRowFooterLevel -= 1
                left -= LevelIndent
                count += 1
            Loop
        End Sub

        ''' <summary>
        ''' Walks from the innermost group outward and subtracts each level the handler hides from
        ''' the base count. Example: a base count of 3 with one hidden level returns 2.
        ''' </summary>
        Public Overrides Function GetRowFooterCount(ByVal rowHandle As Integer, ByVal rowVisibleIndex As Integer, ByVal isExpanded As Boolean) As Integer
            Dim count As Integer = MyBase.GetRowFooterCount(rowHandle, rowVisibleIndex, isExpanded)
            Dim result As Integer = count
            Dim currentRowFooterRowHandle As Integer = rowHandle
            ' A data row has no footer of its own, so its first footer belongs to the parent group.
            If Not View.IsGroupRow(rowHandle) Then
                currentRowFooterRowHandle = View.GetParentRowHandle(rowHandle)
            End If
            For i As Integer = 0 To count - 1
                Dim e As New ShowGroupFooterEventArgs(View.GetRowLevel(currentRowFooterRowHandle))
                RaiseShowGroupFooter(e)
                If Not e.Visible Then
                    result -= 1
                End If
                currentRowFooterRowHandle = View.GetParentRowHandle(currentRowFooterRowHandle)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Only a MyGridView can answer; under any other view the arguments keep Visible set to
        ''' True.
        ''' </summary>
        Private Sub RaiseShowGroupFooter(ByVal args As ShowGroupFooterEventArgs)
            Dim view As MyGridView = TryCast(Me.View, MyGridView)
            If view IsNot Nothing Then
                view.RaiseViewInfoShowGroupFooter(view, args)
            End If
        End Sub

    End Class
End Namespace
#End Region

#Region "Switching between two CurrencyManagers does not send the RowVisibleChanged event"
Namespace MyXtraGrid
    ''' <summary>
    ''' Plain data record with four settable properties, filled in by Form1.
    ''' </summary>
    Public Class Customer
        Public Sub New()
        End Sub

        Private _name As String
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set
                _name = value
            End Set
        End Property
        Private _age As Integer
        Public Property Age() As Integer
            Get
                Return _age
            End Get
            Set
                _age = value
            End Set
        End Property
        Private _weight As Integer
        Public Property Weight() As Integer
            Get
                Return _weight
            End Get
            Set
                _weight = value
            End Set
        End Property
        Private _height As Integer
        Public Property Height() As Integer
            Get
                Return _height
            End Get
            Set
                _height = value
            End Set
        End Property
    End Class

    Public Class MyGridHandler
        Inherits DevExpress.XtraGrid.Views.Grid.Handler.GridHandler

        Public Sub New(ByVal gridView As GridView)
            MyBase.New(gridView)
        End Sub
        ''' <summary>
        ''' Base handling runs first. The row is deleted only in the Normal state, so Delete inside
        ''' an open cell editor does not remove the row.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyData = Keys.Delete AndAlso View.State = GridState.Normal Then
                View.DeleteRow(View.FocusedRowHandle)
            End If
        End Sub
    End Class

End Namespace
#End Region
