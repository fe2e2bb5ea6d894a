' Turns a list of column descriptions into DevExpress grid columns. A subclass supplies the
' descriptions through GetColinfos. GetColumns builds one GridColumn per entry, in list order, and
' calls OnSetColumn on each so a subclass can adjust it before the array is returned.
Imports CodeEx
Imports CodeEx.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Namespace GridUtilities
Public MustInherit Class ColumnBuilderBase
    Public MustOverride Function GetColinfos() As System.Collections.Generic.List(Of ColInfo)
    Public Overridable Function GetColumns() As GridColumn()
        Dim ci As Integer
        Dim lst = GetColinfos()
        ' The array is sized to the list, so an empty list gives an empty array with upper bound
        ' -1.
        Dim arr(lst.Count - 1) As GridColumn
        Dim i As Integer
        For Each c In lst
            ' ci is passed ByRef and GetColumn increments it, so the columns get visible indexes
            ' 0, 1, 2 and so on in list order.
            arr(i) = c.GetColumn(ci)
            OnSetColumn(arr(i), c)
            i += 1
        Next
        Return arr

    End Function
    Protected Overridable Sub OnSetColumn(col As GridColumn, ci As ColInfo)

    End Sub
    Private lst As New List(Of ColInfo)
    Public Class ColInfo
        Public Sub New(ci As CodeEx.Columns.ColInfo)
            With ci
                Name = .PropName
                Width = .Width
                _Caption = .Caption
                _FormatString = .FormatString
                _FormatType = .FormatType
            End With
        End Sub
        Public Sub New(width As String, name As String)

            Me.Width = width
            Me.Name = name
        End Sub
        Public Sub New(width As String, name As String, caption As String)
            Me.New(width, name)
            Me._Caption = caption
        End Sub
        Public Sub New(width As String, name As String, FormatType As FormatType, FormatString As String, Optional caption As String = "")
            Me.New(width, name, caption)
            Me._FormatType = FormatType
            Me._FormatString = FormatString

        End Sub
        Public Width As String
        Public Name As String
        Private _Caption As String = ""
        Private _FormatString As String = ""
        Private _FormatType As FormatType = FormatType.None
        Public Overridable Function GetColumn(ByRef visindex As Integer) As DevExpress.XtraGrid.Columns.GridColumn
            Dim gc As New DevExpress.XtraGrid.Columns.GridColumn
            gc.FieldName = Name
            gc.Name = "col" & Name
            gc.Visible = True
            gc.VisibleIndex = visindex
            ' An empty caption falls back to the field name: Name "Qty" with no caption shows
            ' "Qty", and the control is named "colQty".
            If _Caption <> "" Then
                gc.Caption = _Caption
            Else
                gc.Caption = Name
            End If
            ' Format type and format string only take effect when a type other than None was
            ' given.
            If _FormatType <> FormatType.None Then
                gc.DisplayFormat.FormatType = _FormatType
                gc.DisplayFormat.FormatString = _FormatString
            End If
            visindex += 1
            ' Width is stored as text and converted only here, so a non-numeric width throws when
            ' the column is built, not when the ColInfo is constructed.
            gc.Width = CInt(Width)
            Return gc
        End Function
    End Class
End Class
End Namespace
