Imports BRILETEC.GridUtilities
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid

' ColumnBuilderBase builds grid columns from ColInfo; CustomSummaryDict gives ratio summaries.
Public Class SummaryTests

    Public Class Sale
        Public Property Amount As Double
        Public Property Units As Double
        Public Property PerUnit As Double
    End Class

    ''' <summary>
    ''' Covers the three ColInfo constructors: wrapping a CodeEx ColInfo, width and property only,
    ''' and width, property, format and caption.
    ''' </summary>
    Private Class SaleColumns
        Inherits ColumnBuilderBase
        Public Overrides Function GetColinfos() As List(Of ColInfo)
            Return New List(Of ColInfo) From {
                New ColInfo(New CodeEx.Columns.ColInfo With {.PropName = "Amount", .Width = "80", .Caption = "Total", .FormatType = FormatType.Numeric, .FormatString = "n2"}),
                New ColInfo("60", "Units"),
                New ColInfo("70", "PerUnit", FormatType.Numeric, "n3", "Per unit")}
        End Function
    End Class

    ''' <summary>
    ''' A ratio total: the PerUnit footer shows the sum of Amount divided by the sum of Units.
    ''' </summary>
    Private Class Ratios
        Inherits CustomSummaryDict
        Public Sub New(gv As GridView)
            MyBase.New(gv)
        End Sub
        Protected Overrides Function Getdicts() As SummaryDicts
            Dim d As New SummaryDicts
            d.AddTotalSummary("PerUnit", "Amount", "Units")
            Return d
        End Function
    End Class

    <Fact>
    Public Sub ColumnsFromColInfo_AndRatioTotalSummary()
        Dim cols = New SaleColumns().GetColumns()
        Assert.Equal({"Amount", "Units", "PerUnit"}, cols.Select(Function(c) c.FieldName))
        ' Column names are "col" plus the property name; with no caption given, Units uses its
        ' property name.
        Assert.Equal({"colAmount", "colUnits", "colPerUnit"}, cols.Select(Function(c) c.Name))
        Assert.Equal({"Total", "Units", "Per unit"}, cols.Select(Function(c) c.Caption))
        ' Widths are given as strings and come out as integers; visible indexes follow list order.
        Assert.Equal({80, 60, 70}, cols.Select(Function(c) c.Width))
        Assert.Equal({0, 1, 2}, cols.Select(Function(c) c.VisibleIndex))
        Assert.Equal({"n2", "", "n3"}, cols.Select(Function(c) If(c.DisplayFormat.FormatString, "")))

        Dim rows As New List(Of Sale) From {New Sale With {.Amount = 10, .Units = 4}, New Sale With {.Amount = 20, .Units = 6}}
        Dim gv As GridView = Nothing
        Using f = GridContextTests.GridForm(Nothing, gv)
            gv.Columns.AddRange(cols)
            Dim r As New Ratios(gv), total As Object = Nothing
            ' Captures the PerUnit total at the Finalize step, which is when the ratio's final
            ' value is set.
            AddHandler gv.CustomSummaryCalculate, Sub(s, e)
                                                      If e.SummaryProcess = CustomSummaryProcess.Finalize AndAlso CType(e.Item, DevExpress.XtraGrid.GridSummaryItem).FieldName = "PerUnit" Then total = e.TotalValue
                                                  End Sub
            Dim bs = DirectCast(gv.GridControl.DataSource, BindingSource)
            bs.DataSource = rows
            gv.RefreshData()
            Assert.Equal(3, gv.Columns.Count)
            ' (10 + 20) / (4 + 6) = 30 / 10 = 3.0.
            Assert.Equal(3.0, total)
            ' A zero divisor sum gives 0.
            rows.ForEach(Sub(x) x.Units = 0)
            gv.RefreshData()
            ' With both Units set to 0 the divisor sum is 0, and the total is expected to be 0
            ' rather than an error or infinity.
            Assert.Equal(0, total)
        End Using
    End Sub
End Class
