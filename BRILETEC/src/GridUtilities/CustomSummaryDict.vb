' Computes grid summaries as the ratio of two column sums, handling a GridView's
' CustomSummaryCalculate event. A subclass's Getdicts maps summary field names to calculators,
' with separate maps for group and total summaries, and the constructor keeps both maps. For each
' summary item whose field is mapped, the handler resets the calculator on Start, adds the current
' row's two cell values on Calculate, and stores the quotient on Finalize.
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Namespace GridUtilities
Public MustInherit Class CustomSummaryDict
    Public Interface ISummaryCalcer
        Sub Start()
        Sub Incvalues(view As GridView, e As CustomSummaryEventArgs)
        Function getvalue() As Object
    End Interface
    ''' <summary>
    ''' Accumulates the col1 and col2 cell values over the rows of one summary pass and returns
    ''' their quotient. For rows (10, 4) and (20, 6) it returns 30 / 10 = 3.
    ''' </summary>
    Public Class SummaryCalcer
        Implements ISummaryCalcer
        Sub New(col1 As String, col2 As String)
            Me.col1 = col1
            Me.col2 = col2
        End Sub
        Dim Sum1 As Double = 0
        Dim Sum2 As Double = 0

        Dim col1 As String
        Dim col2 As String

        Friend Sub Start() Implements ISummaryCalcer.Start
            Sum1 = 0
            Sum2 = 0
        End Sub

        Friend Sub Incvalues(view As GridView, e As CustomSummaryEventArgs) Implements ISummaryCalcer.Incvalues
            ' The cell values are added to Doubles through late-bound conversion, so both columns
            ' must hold numeric values.
            Sum1 += view.GetRowCellValue(e.RowHandle, view.Columns(col1))
            Sum2 += view.GetRowCellValue(e.RowHandle, view.Columns(col2))
        End Sub

        Public Overridable Function getvalue() As Object Implements ISummaryCalcer.getvalue
            ' A zero divisor sum yields 0 instead of dividing.
            If Sum2 <> 0 Then
                Return Sum1 / Sum2
            Else
                Return 0
            End If
        End Function
    End Class
    Protected Class SummaryDicts
        Public Sub New()

        End Sub
        Public _dictgroup As New Dictionary(Of String, ISummaryCalcer)
        Public _dicttotal As New Dictionary(Of String, ISummaryCalcer)
        ''' <summary>
        ''' Dictionary.Add throws if the same column is registered twice in one map. A column may
        ''' still appear in both the group map and the total map.
        ''' </summary>
        Public Sub AddGroupSummary(column As String, numerator As String, divisor As String)
            _dictgroup.Add(column, GetNewSumCalcer(column, numerator, divisor))
        End Sub
        Public Sub AddTotalSummary(column As String, numerator As String, divisor As String)
            _dicttotal.Add(column, GetNewSumCalcer(column, numerator, divisor))
        End Sub

        ''' <summary>
        ''' The base version ignores the column argument. An override can use it to return a
        ''' different SummaryCalcer subclass per column.
        ''' </summary>
        Protected Overridable Function GetNewSumCalcer(column As String, numerator As String, divisor As String) As SummaryCalcer
            Return New SummaryCalcer(numerator, divisor)
        End Function
    End Class


    Private _dictgroup As Dictionary(Of String, ISummaryCalcer)
    Private _dicttotal As Dictionary(Of String, ISummaryCalcer)
    Protected MustOverride Function Getdicts() As SummaryDicts
    Public Sub New(gv As DevExpress.XtraGrid.Views.Grid.GridView)
        GridView1 = gv
        Dim s = Getdicts()
        ' The maps are taken from the SummaryDicts object itself, so later additions made through
        ' that object are seen by the handler.
        _dictgroup = s._dictgroup
        _dicttotal = s._dicttotal
    End Sub

    Private WithEvents GridView1 As GridView
    Private Sub GridView1_CustomSummaryCalculate(sender As Object, e As CustomSummaryEventArgs) Handles GridView1.CustomSummaryCalculate
        Dim view As GridView = TryCast(sender, GridView)
        Dim calcer As ISummaryCalcer = Nothing
        If e.IsGroupSummary Then
            Dim gsi As GridGroupSummaryItem = TryCast(e.Item, GridGroupSummaryItem)
            ' One calculator instance serves every group of that field. Start resets its sums
            ' before each group so that groups do not mix.
            If _dictgroup.ContainsKey(gsi.FieldName) Then
                calcer = _dictgroup(gsi.FieldName)

                Select Case e.SummaryProcess
                    Case CustomSummaryProcess.Start
                        calcer.Start()
                    Case CustomSummaryProcess.Calculate
                        calcer.Incvalues(view, e)
                    Case CustomSummaryProcess.Finalize
                        e.TotalValue = calcer.getvalue
                End Select
            End If
        ElseIf e.IsTotalSummary Then
            Dim tsi As GridColumnSummaryItem = TryCast(e.Item, GridColumnSummaryItem)
            If _dicttotal.ContainsKey(tsi.FieldName) Then
                calcer = _dicttotal(tsi.FieldName)
                Select Case e.SummaryProcess

                    Case CustomSummaryProcess.Start
                        calcer.Start()
                    Case CustomSummaryProcess.Calculate
                        calcer.Incvalues(view, e)
                    Case CustomSummaryProcess.Finalize
                        e.TotalValue = calcer.getvalue
                End Select

            End If
        End If


    End Sub
End Class
End Namespace
