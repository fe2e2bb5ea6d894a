' Stand-in for DevExpress.XtraBars (bar manager, bars, bar items and their links), written from the
' calls in BRILETEC and Upgrader. Bars are shown as WinForms ToolStrips inside the bar dock
' controls; every bar item is a clickable ToolStrip item that raises ItemClick.

Namespace XtraBars
    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    ''' <summary>
    ''' Here the click arguments carry only the item; DevExpress also gives the clicked Link, which
    ''' this stub has no member for.
    ''' </summary>
    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    ''' <summary>
    ''' This stub has only two values; DevExpress BarItemVisibility also has OnlyInCustomizing and
    ''' OnlyInRuntime.
    ''' </summary>
    Public Enum BarItemVisibility
        Always
        Never
    End Enum

    ''' <summary>
    ''' DevExpress also has a Caption paint style, which this stub lacks.
    ''' </summary>
    Public Enum BarItemPaintStyle
        Standard
        CaptionInMenu
        CaptionGlyph
    End Enum

    <Flags>
    Public Enum BarLinkUserDefines
        None = 0
        PaintStyle = 1
        Width = 2
    End Enum

    ''' <summary>
    ''' Only Top and Bottom exist here; DevExpress BarDockStyle also has None, Left, Right and
    ''' Standalone, so in this stub a bar can neither float nor dock at a side.
    ''' </summary>
    Public Enum BarDockStyle
        Top
        Bottom
    End Enum

    Public Class BarShortcut
    End Class

    ''' <summary>The small and large pictures of a bar item; Glyph is the same value as Image.</summary>
    Public Class BarItemImageOptions
        Private ReadOnly _owner As BarItem
        Private _image As Image
        Private _largeImage As Image

        Friend Sub New(owner As BarItem)
            _owner = owner
        End Sub

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                _owner.UpdateViews()
            End Set
        End Property

        Public Property LargeImage As Image
            Get
                Return _largeImage
            End Get
            Set(value As Image)
                _largeImage = value
                _owner.UpdateViews()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A command shown on bars, menus and ribbon groups. Each place it is shown gets its own
    ''' ToolStrip item (a view); Caption, Enabled, Visibility and the images are copied to every view.
    ''' </summary>
    Public Class BarItem
        Inherits Component

        Public Event ItemClick As ItemClickEventHandler

        Private _caption As String = ""
        Private _enabled As Boolean = True
        Private _visibility As BarItemVisibility = BarItemVisibility.Always
        Friend ReadOnly Views As New List(Of ToolStripItem)

        Public Sub New()
            ImageOptions = New BarItemImageOptions(Me)
        End Sub

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                UpdateViews()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                UpdateViews()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return _visibility
            End Get
            Set(value As BarItemVisibility)
                _visibility = value
                UpdateViews()
            End Set
        End Property

        Public ReadOnly Property ImageOptions As BarItemImageOptions

        Public Property Glyph As Image
            Get
                Return ImageOptions.Image
            End Get
            Set(value As Image)
                ImageOptions.Image = value
            End Set
        End Property

        Public Property Tag As Object
        Public Property Id As Integer
        Public Property Name As String
        Public Property CausesValidation As Boolean
        Public Property LargeWidth As Integer

        ''' <summary>Raises ItemClick as a click on one of the item's views would.</summary>
        Public Sub PerformClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        Friend Overridable Function CreateLink(col As BarItemLinkReadOnlyCollection) As BarItemLink
            Return New BarItemLink(col, Me, Nothing)
        End Function

        ''' <summary>Makes a new view of the item, for a toolbar, a menu or a large ribbon button.</summary>
        Friend Function CreateView(inMenu As Boolean, style As BarItemPaintStyle, large As Boolean) As ToolStripItem
            Dim v = CreateViewCore(inMenu)
            ' Only a toolbar link in a style other than CaptionGlyph hides its caption behind a picture.
            v.Tag = New ViewTag With {.Owner = Me, .Large = large,
                .PictureOnly = Not inMenu AndAlso Not large AndAlso style <> BarItemPaintStyle.CaptionGlyph}
            If large Then
                v.TextImageRelation = TextImageRelation.ImageAboveText
                v.ImageScaling = ToolStripItemImageScaling.None
            End If
            Views.Add(v)
            UpdateView(v)
            Return v
        End Function

        Friend Overridable Function CreateViewCore(inMenu As Boolean) As ToolStripItem
            Dim v As ToolStripItem
            If inMenu Then v = New ToolStripMenuItem() Else v = New ToolStripButton()
            AddHandler v.Click, Sub() PerformClick()
            Return v
        End Function

        Friend Sub UpdateViews()
            For Each v In Views.ToArray()
                UpdateView(v)
            Next
        End Sub

        Friend Overridable Sub UpdateView(v As ToolStripItem)
            Dim vt = DirectCast(v.Tag, ViewTag)
            v.Text = _caption
            v.Enabled = _enabled
            v.Available = _visibility <> BarItemVisibility.Never
            Dim img = ImageOptions.Image
            If vt.Large AndAlso ImageOptions.LargeImage IsNot Nothing Then img = ImageOptions.LargeImage
            v.Image = img
            If vt.PictureOnly Then
                v.DisplayStyle = If(img Is Nothing, ToolStripItemDisplayStyle.Text, ToolStripItemDisplayStyle.Image)
                v.ToolTipText = _caption
            End If
        End Sub

        Friend Shared Function OwnerOf(v As ToolStripItem) As BarItem
            Dim vt = TryCast(v.Tag, ViewTag)
            Return If(vt Is Nothing, Nothing, vt.Owner)
        End Function

        Friend Sub ForgetView(v As ToolStripItem)
            Views.Remove(v)
            Dim dd = TryCast(v, ToolStripDropDownItem)
            If dd IsNot Nothing Then
                For Each c As ToolStripItem In dd.DropDownItems
                    Dim owner = OwnerOf(c)
                    If owner IsNot Nothing Then owner.ForgetView(c)
                Next
            End If
        End Sub
    End Class

    Friend Class ViewTag
        Friend Owner As BarItem
        Friend Large As Boolean
        Friend PictureOnly As Boolean
    End Class

    Public Class BarButtonItem
        Inherits BarItem

        Public Sub New()
        End Sub

        Public Sub New(manager As BarManager, caption As String)
            Me.Caption = caption
            If manager IsNot Nothing Then manager.Items.Add(Me)
        End Sub

        ''' <summary>
        ''' This stub ignores imageIndex, while DevExpress sets the item's ImageIndex from it.
        ''' </summary>
        Public Sub New(manager As BarManager, caption As String, imageIndex As Integer)
            Me.New(manager, caption)
        End Sub

        ''' <summary>
        ''' This stub ignores both imageIndex and shortcut, so no keyboard shortcut raises ItemClick
        ''' here; DevExpress assigns them to ImageIndex and ItemShortcut.
        ''' </summary>
        Public Sub New(manager As BarManager, caption As String, imageIndex As Integer, shortcut As BarShortcut)
            Me.New(manager, caption)
        End Sub

        Friend Overrides Function CreateLink(col As BarItemLinkReadOnlyCollection) As BarItemLink
            Return New BarButtonItemLink(col, Me, Nothing)
        End Function
    End Class

    ''' <summary>An item holding a sub-menu of links; shown as a drop-down button.</summary>
    Public Class BarCustomContainerItem
        Inherits BarItem

        Public Sub New()
            ItemLinks = New BarItemLinkCollection(Me)
            LinksPersistInfo = New LinksInfo(Me)
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public ReadOnly Property LinksPersistInfo As LinksInfo

        Public Function AddItem(item As BarItem) As BarItemLink
            Return ItemLinks.Add(item)
        End Function

        Friend Overrides Function CreateViewCore(inMenu As Boolean) As ToolStripItem
            Dim v As ToolStripDropDownItem
            If inMenu Then v = New ToolStripMenuItem() Else v = New ToolStripDropDownButton()
            FillDropDown(v)
            Return v
        End Function

        Private Sub FillDropDown(v As ToolStripDropDownItem)
            For Each old As ToolStripItem In v.DropDownItems
                Dim owner = OwnerOf(old)
                If owner IsNot Nothing Then owner.ForgetView(old)
            Next
            v.DropDownItems.Clear()
            For Each l As BarItemLink In ItemLinks
                v.DropDownItems.Add(l.Item.CreateView(True, BarItemPaintStyle.CaptionGlyph, False))
            Next
        End Sub

        ''' <summary>Rebuilds the drop-down of every view after a link was added.</summary>
        Friend Sub OnLinksChanged()
            For Each v In Views.ToArray()
                FillDropDown(DirectCast(v, ToolStripDropDownItem))
            Next
        End Sub
    End Class

    Public Class BarSubItem
        Inherits BarCustomContainerItem
    End Class

    Public Class BarStaticItem
        Inherits BarItem

        ''' <summary>Kept as set; the label sizes itself to its caption.</summary>
        Public Property Width As Integer

        Friend Overrides Function CreateViewCore(inMenu As Boolean) As ToolStripItem
            Return New ToolStripLabel()
        End Function
    End Class

    Public Class BarHeaderItem
        Inherits BarItem

        Friend Overrides Function CreateViewCore(inMenu As Boolean) As ToolStripItem
            Dim l As New ToolStripLabel()
            l.Font = New Font(l.Font, FontStyle.Bold)
            Return l
        End Function
    End Class

    ''' <summary>An editor on a bar: the repository item in Edit gives the editor shown.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Public Event EditValueChanged As EventHandler
        Private _value As Object

        Public Property Edit As XtraEditors.Repository.RepositoryItem

        Public Property EditValue As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                If Object.Equals(_value, value) Then Return
                _value = value
                For Each v In Views
                    Dim h = TryCast(v, ToolStripControlHost)
                    If h IsNot Nothing Then DirectCast(h.Control, XtraEditors.BaseEdit).EditValue = value
                Next
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Function CreateViewCore(inMenu As Boolean) As ToolStripItem
            Dim ed As XtraEditors.BaseEdit
            If Edit IsNot Nothing Then ed = Edit.CreateEditor() Else ed = New XtraEditors.TextEdit()
            ed.Width = 120
            ed.EditValue = _value
            AddHandler ed.EditValueChanged, Sub() EditValue = ed.EditValue
            Return New ToolStripControlHost(ed)
        End Function

        Friend Overrides Sub UpdateView(v As ToolStripItem)
            v.Enabled = Enabled
            v.Available = Visibility <> BarItemVisibility.Never
            v.ToolTipText = Caption
        End Sub
    End Class

    Public Class BarItemLink
        Public Sub New(col As BarItemLinkReadOnlyCollection, item As BarItem, obj As Object)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem

        ''' <summary>The stand-in draws links with ToolStrip renderers, so no view info is made.</summary>
        Public ReadOnly Property LinkViewInfo As ViewInfo.BarLinkViewInfo
    End Class

    Public Class BarButtonItemLink
        Inherits BarItemLink

        Public Sub New(col As BarItemLinkReadOnlyCollection, item As BarItem, obj As Object)
            MyBase.New(col, item, obj)
        End Sub
    End Class

    Public Class BarItemLinkReadOnlyCollection
        Implements IEnumerable

        Protected ReadOnly Links As New List(Of BarItemLink)

        Public ReadOnly Property Count As Integer
            Get
                Return Links.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As BarItemLink
            Get
                Return Links(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Links.GetEnumerator()
        End Function
    End Class

    ''' <summary>The links of a sub-menu or ribbon group; Add makes the link the item's kind needs.</summary>
    Public Class BarItemLinkCollection
        Inherits BarItemLinkReadOnlyCollection

        Private ReadOnly _changed As Action

        Friend Sub New(owner As BarCustomContainerItem)
            If owner IsNot Nothing Then _changed = AddressOf owner.OnLinksChanged
        End Sub

        Friend Sub New(changed As Action)
            _changed = changed
        End Sub

        Public Function Add(item As BarItem) As BarItemLink
            Dim l = item.CreateLink(Me)
            Links.Add(l)
            If _changed IsNot Nothing Then _changed()
            Return l
        End Function
    End Class

    Public Class LinkPersistInfo
        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        ''' <summary>
        ''' This stub ignores userDefines and keeps only the item and the paint style.
        ''' </summary>
        Public Sub New(userDefines As BarLinkUserDefines, item As BarItem, paintStyle As BarItemPaintStyle)
            Me.Item = item
            Me.PaintStyle = paintStyle
        End Sub

        ''' <summary>
        ''' This stub drops the width and the other extra arguments, while DevExpress stores the
        ''' link's width in the persist info.
        ''' </summary>
        Public Sub New(userDefines As BarLinkUserDefines, item As BarItem, arg3 As String, arg4 As Boolean, arg5 As Boolean, arg6 As Boolean, width As Integer, arg8 As Object, paintStyle As BarItemPaintStyle)
            Me.New(userDefines, item, paintStyle)
        End Sub

        Friend ReadOnly Property Item As BarItem
        Friend ReadOnly Property PaintStyle As BarItemPaintStyle = BarItemPaintStyle.Standard
    End Class

    Public Class LinksInfo
        Inherits System.Collections.ObjectModel.Collection(Of LinkPersistInfo)

        Private ReadOnly _owner As BarCustomContainerItem

        Friend Sub New(owner As BarCustomContainerItem)
            _owner = owner
        End Sub

        Public Sub AddRange(items As LinkPersistInfo())
            For Each i In items
                Add(i)
                If _owner IsNot Nothing Then _owner.ItemLinks.Add(i.Item)
            Next
        End Sub
    End Class

    ''' <summary>One toolbar; the manager shows it as a ToolStrip in the dock control of its side.</summary>
    Public Class Bar
        Inherits Component

        Public Property BarName As String
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle
        Public Property Text As String
        Public ReadOnly Property LinksPersistInfo As New LinksInfo(Nothing)

        Friend Function CreateToolStrip() As ToolStrip
            Dim ts As New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = System.Windows.Forms.DockStyle.Top, .Text = Text}
            For Each lp In LinksPersistInfo
                ts.Items.Add(lp.Item.CreateView(False, lp.PaintStyle, False))
            Next
            Return ts
        End Function
    End Class

    Public Class Bars
        Inherits System.Collections.ObjectModel.Collection(Of Bar)

        Public Sub AddRange(items As Bar())
            For Each b In items
                Add(b)
            Next
        End Sub
    End Class

    Public Class BarItems
        Inherits System.Collections.ObjectModel.Collection(Of BarItem)

        Public Sub AddRange(items As BarItem())
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class

    Public Class BarDockControls
        Inherits System.Collections.ObjectModel.Collection(Of BarDockControl)
    End Class

    ''' <summary>The strip along one side of the form that holds the bars docked there.</summary>
    Public Class BarDockControl
        Inherits Control

        Public Property Manager As BarManager

        Friend Sub ShowBars(strips As IList(Of ToolStrip))
            For Each c In Controls.OfType(Of ToolStrip)().ToArray()
                For Each it As ToolStripItem In c.Items
                    Dim owner = BarItem.OwnerOf(it)
                    If owner IsNot Nothing Then owner.ForgetView(it)
                Next
                Controls.Remove(c)
            Next
            Dim h = 0
            For i = strips.Count - 1 To 0 Step -1
                Controls.Add(strips(i))
                h += strips(i).PreferredSize.Height
            Next
            If Dock = System.Windows.Forms.DockStyle.Top OrElse Dock = System.Windows.Forms.DockStyle.Bottom Then Height = h
        End Sub
    End Class

    ''' <summary>Holds the bars and items of one form; EndInit puts the bars into the dock controls.</summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public ReadOnly Property Bars As New Bars
        Public ReadOnly Property Items As New BarItems
        Public ReadOnly Property DockControls As New BarDockControls
        Public ReadOnly Property RepositoryItems As New XtraEditors.Repository.RepositoryItemCollection
        Public Property Form As Control
        Public Property MaxItemId As Integer
        ''' <summary>
        ''' The four Allow flags are only stored; this stub has no customization, bar moving or
        ''' toolbar popup for them to switch, as DevExpress does.
        ''' </summary>
        Public Property AllowCustomization As Boolean = True
        Public Property AllowMoveBarOnToolbar As Boolean = True
        Public Property AllowQuickCustomization As Boolean = True
        Public Property AllowShowToolbarsPopup As Boolean = True

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>
        ''' Bars become ToolStrips only here. Bars or links added to a Bar afterwards stay unseen
        ''' until EndInit runs again, whereas DevExpress shows bars added at run time.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each dc In DockControls
                Dim side = If(dc.Dock = System.Windows.Forms.DockStyle.Bottom, BarDockStyle.Bottom, BarDockStyle.Top)
                ' A dock control docked Left, Right, Fill or not at all gets no bars in this stub.
                If dc.Dock <> System.Windows.Forms.DockStyle.Top AndAlso dc.Dock <> System.Windows.Forms.DockStyle.Bottom Then Continue For
                Dim strips = (From b In Bars Where b.DockStyle = side Order By b.DockRow, b.DockCol Select b.CreateToolStrip()).ToList()
                dc.ShowBars(strips)
            Next
        End Sub
    End Class

    ''' <summary>Holds the paint styles that item kinds are registered with.</summary>
    Public Class BarAndDockingController
        Public Shared ReadOnly Property [Default] As New BarAndDockingController
        Public ReadOnly Property PaintStyles As New Styles.BarManagerPaintStyleCollection
    End Class
End Namespace

Namespace XtraBars.Styles
    Public Class BarItemInfo
        ''' <summary>
        ''' This stub keeps only the name; the types, the painter and the flags are dropped.
        ''' </summary>
        Public Sub New(name As String, caption As String, imageIndex As Integer, itemType As Type, linkType As Type, viewInfoType As Type, painter As Painters.BarLinkPainter, arg8 As Boolean, arg9 As Boolean)
            Me.Name = name
        End Sub

        Friend ReadOnly Property Name As String
    End Class

    Public Class BarItemInfoCollection
        Private ReadOnly _items As New List(Of BarItemInfo)

        Default Public ReadOnly Property Item(name As String) As BarItemInfo
            Get
                Return _items.FirstOrDefault(Function(i) i.Name = name)
            End Get
        End Property

        Public Sub Add(info As BarItemInfo)
            _items.Add(info)
        End Sub
    End Class

    Public Class BarManagerPaintStyle
        Public ReadOnly Property ItemInfoCollection As New BarItemInfoCollection
    End Class

    ''' <summary>One default style, which knows the plain bar button.</summary>
    Public Class BarManagerPaintStyleCollection
        Private ReadOnly _styles As New List(Of BarManagerPaintStyle)

        ''' <summary>
        ''' This stub registers a single paint style that knows only BarButtonItem, so looking up
        ''' any other item name gives Nothing. DevExpress registers several paint styles and its
        ''' other item kinds as well.
        ''' </summary>
        Friend Sub New()
            Dim s As New BarManagerPaintStyle
            s.ItemInfoCollection.Add(New BarItemInfo("BarButtonItem", "Button", 0, GetType(BarButtonItem), GetType(BarButtonItemLink), GetType(ViewInfo.BarButtonLinkViewInfo), New Painters.BarBaseButtonLinkPainter(s), True, True))
            _styles.Add(s)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _styles.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As BarManagerPaintStyle
            Get
                Return _styles(index)
            End Get
        End Property
    End Class
End Namespace

Namespace XtraBars.Painters
    ''' <summary>Painter hooks that project subclasses override; the stand-in's ToolStrips draw themselves.</summary>
    Public Class BarLinkPainter
        Public Sub New(paintStyle As Styles.BarManagerPaintStyle)
        End Sub

        Public Overridable Sub Draw(e As Utils.Drawing.GraphicsInfoArgs, info As ViewInfo.CustomViewInfo, sourceInfo As Object)
        End Sub
    End Class

    Public Class BarBaseButtonLinkPainter
        Inherits BarLinkPainter

        Public Sub New(paintStyle As Styles.BarManagerPaintStyle)
            MyBase.New(paintStyle)
        End Sub

        Public Overridable Sub DrawLinkHighlightedGlyph(e As ViewInfo.BarLinkPaintArgs)
        End Sub

        Public Overridable Sub DrawLink(e As ViewInfo.BarLinkPaintArgs)
        End Sub
    End Class
End Namespace

Namespace XtraBars.ViewInfo
    Public Class CustomViewInfo
    End Class

    Public Class BarDrawParameters
    End Class

    Public Class BarLinkViewInfo
        Inherits CustomViewInfo

        Public Property Bounds As Rectangle
        Public Property IsLinkInMenu As Boolean
        Public ReadOnly Property OwnerAppearance As New Utils.AppearanceObject
    End Class

    Public Class BarButtonLinkViewInfo
        Inherits BarLinkViewInfo

        Public Sub New(parameters As BarDrawParameters, link As BarItemLink)
        End Sub
    End Class

    Public Class BarLinkPaintArgs
        Inherits Utils.Drawing.GraphicsInfoArgs

        Public Property LinkInfo As BarLinkViewInfo
    End Class
End Namespace
