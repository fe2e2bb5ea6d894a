' Adds a custom DevExpress bar button that draws like a standard button, and outside menus also
' paints a small filled triangle in the bottom-right corner of its bounds in the owner's
' foreground color. The shared constructor runs before the type is first used and registers the
' item with the default controller's paint styles. Each style that already has a BarButtonItem
' entry gains an entry linking the item, link, view-info and painter types. The link and view-info
' subclasses only forward their constructors, and the link's LVI property casts its view info to
' the custom view-info type.
Imports System
Imports DevExpress.XtraBars.Internal
Imports DevExpress.XtraBars.ViewInfo
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraBars.Styles
Imports DevExpress.XtraBars
Imports System.Drawing
Imports DevExpress.XtraBars.Painters
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.Utils

Public Class MyBarButtonItem
    Inherits BarButtonItem
        ''' <summary>
        ''' Used to find which paint styles already support standard buttons; only those styles
        ''' receive the custom entry.
        ''' </summary>
        Private Const BaseBarItemName As String = "BarButtonItem"
        Private Const BarItemName As String = "MyBarButtonItem"
        Private Const BarItemCaption As String = "My Button"
        ''' <summary>
        ''' Runs once per application domain, before the first instance or shared member is used, so
        ''' registration with the default controller happens without any call from the caller.
        ''' </summary>
        Shared Sub New()
            Register()
        End Sub
        Public Sub New()
        End Sub
        Public Sub New(ByVal manager As BarManager, ByVal caption As String)
            MyBase.New(manager, caption)
        End Sub
        Public Sub New(ByVal manager As BarManager, ByVal caption As String, ByVal imageIndex As Integer)
            MyBase.New(manager, caption, imageIndex)
        End Sub
        Public Sub New(ByVal manager As BarManager, ByVal caption As String, ByVal imageIndex As Integer, ByVal shortcut As BarShortcut)
            MyBase.New(manager, caption, imageIndex, shortcut)
        End Sub
        ' Registration
        Public Overloads Shared Sub Register()
            Register(BarAndDockingController.Default)
        End Sub

        Public Overloads Shared Sub Register(ByVal controller As BarAndDockingController)
            Register(controller.PaintStyles)
        End Sub
        ''' <summary>
        ''' A style is skipped if it has no BarButtonItem entry or already has a MyBarButtonItem
        ''' entry, so calling this again for the same collection adds nothing; an empty collection
        ''' does nothing.
        ''' </summary>
        Public Overloads Shared Sub Register(ByVal styles As BarManagerPaintStyleCollection)
            Dim i As Integer = 0
            While i < styles.Count
                Dim info As BarManagerPaintStyle = styles(i)
                If info.ItemInfoCollection(BaseBarItemName) IsNot Nothing AndAlso info.ItemInfoCollection(BarItemName) Is Nothing Then
                    ' Each style gets its own painter built from that style, so drawing follows
                    ' the style the entry belongs to.
                    info.ItemInfoCollection.Add(New BarItemInfo(BarItemName, BarItemCaption, 0, GetType(MyBarButtonItem), GetType(MyBarButtonItemLink), GetType(MyBarButtonLinkViewInfo), New MyBarButtonLinkPainter(info), True, True))
                End If
                i += 1
            End While
        End Sub

        ' BarItemLink class
        Public Class MyBarButtonItemLink
            Inherits BarButtonItemLink
            Public Sub New(ByVal col As BarItemLinkReadOnlyCollection, ByVal barItem As BarItem, ByVal obj As Object)
                MyBase.New(col, barItem, obj)
            End Sub
            Public ReadOnly Property LVI() As MyBarButtonLinkViewInfo
                Get
                    ' CType throws InvalidCastException if the view info is of another type, and
                    ' returns Nothing if there is none.
                    Return CType(Me.LinkViewInfo, MyBarButtonLinkViewInfo)
                End Get
            End Property
        End Class

        ' BarItemLinkPainter class
        Public Class MyBarButtonLinkPainter
            Inherits BarBaseButtonLinkPainter
            Public Sub New(ByVal paintStyle As BarManagerPaintStyle)
                MyBase.New(paintStyle)
            End Sub
            ' Draws the highlighted glyph
            Public Overrides Sub DrawLinkHighlightedGlyph(ByVal e As BarLinkPaintArgs)
                MyBase.DrawLinkHighlightedGlyph(e)
            End Sub

            Public Overrides Sub Draw(ByVal e As GraphicsInfoArgs, ByVal info As CustomViewInfo, ByVal sourceInfo As Object)
                MyBase.Draw(e, info, sourceInfo)
            End Sub

            Public Overrides Sub DrawLink(ByVal e As BarLinkPaintArgs)
                MyBase.DrawLink(e)
                ' The base link is drawn first, so the triangle lands on top of it. With bounds
                ' Right=100 and Bottom=30 the points are (94,28), (98,28) and (98,24): a right
                ' triangle with 4-pixel legs, inset 2 pixels from the bottom-right corner.
                If e.LinkInfo.IsLinkInMenu = False Then
                    Dim solidBrush As SolidBrush = New SolidBrush(e.LinkInfo.OwnerAppearance.ForeColor)
                    Dim cloverPoints As Point() = New Point() {New Point(e.LinkInfo.Bounds.Right - 6, e.LinkInfo.Bounds.Bottom - 2), New Point(e.LinkInfo.Bounds.Right - 2, e.LinkInfo.Bounds.Bottom - 2), New Point(e.LinkInfo.Bounds.Right - 2, e.LinkInfo.Bounds.Bottom - 6)}
                    e.Graphics.FillPolygon(solidBrush, cloverPoints)
                    solidBrush.Dispose()

                End If
            End Sub
        End Class

        ' ViewInfo class
        Public Class MyBarButtonLinkViewInfo
            Inherits BarButtonLinkViewInfo
            Public Sub New(ByVal parameters As BarDrawParameters, ByVal link As BarItemLink)
                MyBase.New(parameters, link)
            End Sub
        End Class

End Class
