Imports System.Drawing.Drawing2D

Namespace Global.NMControlSet
''' <summary>
''' A form that, with IsPainted, paints its background as a gradient from its BackColor down to
''' white.
''' </summary>
Public Class DrawingForm
    Inherits Form

    Private _IsPainted As Boolean

    Public Property IsPainted As Boolean
        Get
            Return _IsPainted
        End Get
        Set(value As Boolean)
            _IsPainted = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        If _IsPainted AndAlso ClientRectangle.Width > 0 AndAlso ClientRectangle.Height > 0 Then
            Using br As New LinearGradientBrush(ClientRectangle, BackColor, Color.White, 90.0F)
                e.Graphics.FillRectangle(br, ClientRectangle)
            End Using
        Else
            MyBase.OnPaintBackground(e)
        End If
    End Sub
End Class
End Namespace
