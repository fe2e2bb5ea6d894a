' Stand-in for DevExpress.XtraLayout, DevExpress.XtraLayout.Utils and DevExpress.XtraDataLayout,
' written from the calls in BRILETEC and Upgrader. The layout control is a container whose
' controls the designers place themselves; its items hold those controls and their captions, which
' the control draws to the left of each item's control.

Namespace XtraLayout.Utils
    Public Enum LayoutVisibility
        Always
        Never
    End Enum

    Public Class Padding
        Public Sub New(left As Integer, right As Integer, top As Integer, bottom As Integer)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub

        Friend ReadOnly Property Left As Integer
        Friend ReadOnly Property Right As Integer
        Friend ReadOnly Property Top As Integer
        Friend ReadOnly Property Bottom As Integer
    End Class
End Namespace

Namespace XtraLayout
    Public Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Private _visibility As Utils.LayoutVisibility = Utils.LayoutVisibility.Always

        Public Property Name As String
        Public Property Text As String = ""
        Public Property TextSize As Size
        Public Property TextVisible As Boolean = True
        ''' <summary>
        ''' Location, Size and Padding are only stored: unlike DevExpress, where the layout control
        ''' sizes and places each item's control from them, the controls stay where the designer
        ''' code puts them.
        ''' </summary>
        Public Property Location As Point
        Public Property Size As Size
        Public Property Padding As Utils.Padding
        Public Property CustomizationFormText As String
        Public Property AllowHotTrack As Boolean = True

        ''' <summary>Never hides the item's control; Always shows it again.</summary>
        Public Property Visibility As Utils.LayoutVisibility
            Get
                Return _visibility
            End Get
            Set(value As Utils.LayoutVisibility)
                _visibility = value
                OnVisibilityChanged()
            End Set
        End Property

        Friend Overridable Sub OnVisibilityChanged()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Public Property Control As Control

        Friend Overrides Sub OnVisibilityChanged()
            If Control IsNot Nothing Then Control.Visible = Visibility <> Utils.LayoutVisibility.Never
            If Control IsNot Nothing AndAlso Control.Parent IsNot Nothing Then Control.Parent.Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' Draws nothing here, where DevExpress draws a separator line.
    ''' </summary>
    Public Class SimpleSeparator
        Inherits BaseLayoutItem
    End Class

    Public Class LayoutGroupItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseLayoutItem)

        Public Sub AddRange(items As BaseLayoutItem())
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class

    Public Class LayoutGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New LayoutGroupItemCollection
        Public Property AllowDrawBackground As Boolean = True
        Public Property EnableIndentsWithoutBorders As DevExpress.Utils.DefaultBoolean = DevExpress.Utils.DefaultBoolean.Default
        Public Property GroupBordersVisible As Boolean = True
    End Class

    Public Class LayoutControlGroup
        Inherits LayoutGroup
    End Class

    Public Class OptionsView
        Public Property UseDefaultDragAndDropRendering As Boolean = True
    End Class

    Public Class OptionsCustomizationForm
        Public Property DesignTimeCustomizationFormPositionAndSize As Rectangle
    End Class

    Public Class LayoutControl
        Inherits Control
        Implements ISupportInitialize

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property Root As LayoutControlGroup
        Public ReadOnly Property OptionsView As New OptionsView
        Public ReadOnly Property OptionsCustomizationForm As New OptionsCustomizationForm

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

        Private Shared Iterator Function AllItems(g As LayoutGroup) As IEnumerable(Of LayoutControlItem)
            For Each i In g.Items
                If TypeOf i Is LayoutControlItem Then Yield DirectCast(i, LayoutControlItem)
                If TypeOf i Is LayoutGroup Then
                    For Each c In AllItems(DirectCast(i, LayoutGroup))
                        Yield c
                    Next
                End If
            Next
        End Function

        ''' <summary>Draws each visible item's caption, right-aligned before its control.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Root Is Nothing Then Return
            Using b As New SolidBrush(ForeColor)
                For Each it In AllItems(Root)
                    Dim c = it.Control
                    If c Is Nothing OrElse Not it.TextVisible OrElse it.Text = "" OrElse Not c.Visible OrElse c.Parent IsNot Me Then Continue For
                    Dim w = Math.Max(it.TextSize.Width, e.Graphics.MeasureString(it.Text, Font).Width)
                    Dim r As New RectangleF(c.Left - w - 5, c.Top, w + 2, c.Height)
                    e.Graphics.DrawString(it.Text, Font, b, r, New StringFormat(StringFormatFlags.NoWrap) With {.LineAlignment = StringAlignment.Center})
                Next
            End Using
        End Sub
    End Class
End Namespace

Namespace XtraDataLayout
    Public Class DataLayoutControl
        Inherits XtraLayout.LayoutControl

        ''' <summary>
        ''' Only stored: unlike DevExpress, nothing is bound to the data source and no editors are
        ''' generated from it.
        ''' </summary>
        Public Property DataSource As Object
    End Class
End Namespace
