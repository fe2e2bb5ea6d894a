' Stand-in for DevExpress.Utils, DevExpress.Utils.Drawing and DevExpress.Utils.Menu: only the
' members that BRILETEC and Upgrader call, written from those callers.

Namespace Utils
    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    ''' <summary>Format string and kind used when a value is shown as text.</summary>
    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType = FormatType.None

        ''' <summary>Formats a value with FormatString, which may be "{N0}" or a plain "d".</summary>
        Friend Function Format(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If FormatString = "" Then Return value.ToString()
            Dim fs = FormatString
            If Not fs.Contains("{") Then fs = "{0:" & fs & "}" Else fs = fs.Replace("{", "{0:")
            Try
                Return String.Format(fs, value)
            Catch ex As FormatException
                Return value.ToString()
            End Try
        End Function
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    Public Class AppearanceOptions
        Public Property UseTextOptions As Boolean
    End Class

    Public Class AppearanceObject
        ''' <summary>
        ''' Starts as the system control-text colour, where a DevExpress appearance starts with an
        ''' empty colour that leaves the choice to the skin.
        ''' </summary>
        Public Property ForeColor As Color = SystemColors.ControlText
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions
    End Class
End Namespace

Namespace Utils.Drawing
    Public Class GraphicsInfoArgs
        Inherits EventArgs
        Public Property Graphics As Graphics
    End Class
End Namespace

Namespace Utils.Menu
    ''' <summary>A context-menu entry; shown as a ToolStripMenuItem whose click raises Click.</summary>
    Public Class DXMenuItem
        Public Event Click As EventHandler
        Public Property Caption As String
        Public Property Image As Image

        Public Sub New()
        End Sub

        Public Sub New(caption As String)
            Me.Caption = caption
        End Sub

        Friend Sub RaiseClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Friend Overridable Function CreateToolStripItem() As ToolStripItem
            Dim mi As New ToolStripMenuItem(Caption, Image)
            AddHandler mi.Click, Sub() RaiseClick()
            Return mi
        End Function
    End Class

    Public Class DXMenuItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of DXMenuItem)
    End Class

    Public Class DXSubMenuItem
        Inherits DXMenuItem
        Public ReadOnly Property Items As New DXMenuItemCollection

        Friend Overrides Function CreateToolStripItem() As ToolStripItem
            Dim mi = DirectCast(MyBase.CreateToolStripItem(), ToolStripMenuItem)
            For Each it In Items
                mi.DropDownItems.Add(it.CreateToolStripItem())
            Next
            Return mi
        End Function
    End Class

    Public Class DXPopupMenu
        Inherits DXSubMenuItem

        ''' <summary>Builds a WinForms context menu from the items, for showing at a point.</summary>
        Friend Function CreateContextMenu() As ContextMenuStrip
            Dim cms As New ContextMenuStrip
            For Each it In Items
                cms.Items.Add(it.CreateToolStripItem())
            Next
            Return cms
        End Function
    End Class
End Namespace
