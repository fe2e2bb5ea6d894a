' Stand-in for DevExpress.XtraBars.Ribbon, written from the calls in BRILETEC and Upgrader.
' The ribbon is a control docked at the top: a row of page headers and, below it, the items of the
' selected page's groups as large clickable ToolStrip buttons.

Namespace XtraBars.Ribbon
    Public Enum RibbonMdiMergeStyle
        Always
    End Enum

    Public Enum RibbonQuickAccessToolbarLocation
        Hidden
    End Enum

    Public Enum ShowPageHeadersMode
        Show
        Hide
    End Enum

    Public Class RibbonQuickAccessToolbar
        Public Property ShowCustomizeItem As Boolean = True
    End Class

    Public Class RibbonOptionsPageCategories
        Public Property ShowCaptions As Boolean = True
    End Class

    Public Class RibbonExpandCollapseItem
        Inherits BarItem
    End Class

    Public Class RibbonBarItems
        Inherits System.Collections.ObjectModel.Collection(Of BarItem)

        Public Sub AddRange(items As BarItem())
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class

    Public Class RibbonPageGroupItemLinkCollection
        Inherits BarItemLinkCollection

        Friend Sub New(changed As Action)
            MyBase.New(changed)
        End Sub
    End Class

    Public Class RibbonPageGroup
        Inherits Component

        Public Sub New()
            ItemLinks = New RibbonPageGroupItemLinkCollection(Sub() If Page IsNot Nothing Then Page.OnChanged())
        End Sub

        Public ReadOnly Property ItemLinks As RibbonPageGroupItemLinkCollection
        Public Property Name As String
        Public Property Text As String
        Friend Property Page As RibbonPage
    End Class

    Public Class RibbonPageGroupCollection
        Inherits System.Collections.ObjectModel.Collection(Of RibbonPageGroup)

        Private ReadOnly _page As RibbonPage

        Friend Sub New(page As RibbonPage)
            _page = page
        End Sub

        Public Sub AddRange(groups As RibbonPageGroup())
            For Each g In groups
                g.Page = _page
                Add(g)
            Next
            _page.OnChanged()
        End Sub
    End Class

    Public Class RibbonPage
        Inherits Component

        Private _visible As Boolean = True
        Private _text As String

        Public Sub New()
            Groups = New RibbonPageGroupCollection(Me)
        End Sub

        Public ReadOnly Property Groups As RibbonPageGroupCollection
        Public Property Name As String

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                OnChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                OnChanged()
            End Set
        End Property

        Friend Property Ribbon As RibbonControl

        Friend Sub OnChanged()
            If Ribbon IsNot Nothing Then Ribbon.Rebuild()
        End Sub
    End Class

    Public Class RibbonPageCollection
        Inherits System.Collections.ObjectModel.Collection(Of RibbonPage)

        Private ReadOnly _ribbon As RibbonControl

        Friend Sub New(ribbon As RibbonControl)
            _ribbon = ribbon
        End Sub

        Public Sub AddRange(pages As RibbonPage())
            For Each p In pages
                p.Ribbon = _ribbon
                Add(p)
            Next
            _ribbon.Rebuild()
        End Sub
    End Class

    Public Class RibbonControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _headers As New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Top}
        Private ReadOnly _body As New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Top, .ImageScalingSize = New Size(32, 32)}
        Private _selected As RibbonPage
        Private _initializing As Boolean
        Private _headersMode As ShowPageHeadersMode = ShowPageHeadersMode.Show

        Public Sub New()
            Pages = New RibbonPageCollection(Me)
            Dock = DockStyle.Top
            Controls.Add(_body)
            Controls.Add(_headers)
        End Sub

        Public ReadOnly Property Items As New RibbonBarItems
        Public ReadOnly Property ExpandCollapseItem As New RibbonExpandCollapseItem
        Public ReadOnly Property Pages As RibbonPageCollection
        Public ReadOnly Property Toolbar As New RibbonQuickAccessToolbar
        Public ReadOnly Property OptionsPageCategories As New RibbonOptionsPageCategories
        ''' <summary>
        ''' These options are only stored and change nothing shown, unlike DevExpress, where each
        ''' one alters the ribbon's look or behaviour, such as key tips, minimizing, the
        ''' quick-access toolbar or MDI merging.
        ''' </summary>
        Public Property MaxItemId As Integer
        Public Property MdiMergeStyle As RibbonMdiMergeStyle
        Public Property ToolbarLocation As RibbonQuickAccessToolbarLocation
        Public Property AllowKeyTips As Boolean = True
        Public Property AllowMdiChildButtons As Boolean = True
        Public Property AllowMinimizeRibbon As Boolean = True
        Public Property AllowTrimPageText As Boolean = True
        Public Property ShowApplicationButton As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property ShowCategoryInCaption As Boolean = True
        Public Property ShowDisplayOptionsMenuButton As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property ShowExpandCollapseButton As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property ShowToolbarCustomizeItem As Boolean = True

        Public Property ShowPageHeadersMode As ShowPageHeadersMode
            Get
                Return _headersMode
            End Get
            Set(value As ShowPageHeadersMode)
                _headersMode = value
                Rebuild()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Rebuild()
        End Sub

        Private Shared Sub Clear(ts As ToolStrip)
            For Each it As ToolStripItem In ts.Items
                Dim owner = BarItem.OwnerOf(it)
                If owner IsNot Nothing Then owner.ForgetView(it)
            Next
            ts.Items.Clear()
        End Sub

        ''' <summary>Shows the visible pages' headers and the selected page's items.</summary>
        Friend Sub Rebuild()
            If _initializing Then Return
            Clear(_headers)
            Clear(_body)
            Dim visiblePages = Pages.Where(Function(p) p.Visible).ToList()
            If _selected Is Nothing OrElse Not visiblePages.Contains(_selected) Then _selected = visiblePages.FirstOrDefault()
            For Each p In visiblePages
                Dim pg = p
                Dim h As New ToolStripButton(p.Text) With {.Checked = p Is _selected}
                AddHandler h.Click, Sub()
                                        _selected = pg
                                        Rebuild()
                                    End Sub
                _headers.Items.Add(h)
            Next
            _headers.Visible = _headersMode <> ShowPageHeadersMode.Hide
            If _selected IsNot Nothing Then
                ' Groups appear only as separators between their items; the group's Text, which
                ' DevExpress draws as a caption under the group, is never shown.
                For Each g In _selected.Groups
                    If _body.Items.Count > 0 Then _body.Items.Add(New ToolStripSeparator())
                    For Each l As BarItemLink In g.ItemLinks
                        _body.Items.Add(l.Item.CreateView(False, BarItemPaintStyle.CaptionGlyph, True))
                    Next
                Next
            End If
            Height = If(_headers.Visible, _headers.PreferredSize.Height, 0) + _body.PreferredSize.Height
        End Sub
    End Class
End Namespace
