Namespace Global.CodeEx.Columns
''' <summary>
''' Describes one grid column: the property it shows, its width (as text), caption and display
''' format. ColumnBuilderBase.ColInfo is built from it.
''' </summary>
Public Class ColInfo
    Public Property PropName As String
    Public Property Width As String
    Public Property Caption As String
    Public Property FormatString As String
    Public Property FormatType As DevExpress.Utils.FormatType
End Class
End Namespace
