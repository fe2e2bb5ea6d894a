' Stand-in for DevExpress.Data: the custom summary event that BRILETEC handles, written from
' its caller (GridUtilities/CustomSummaryDict.vb).

Namespace Data
    Public Enum CustomSummaryProcess
        Start
        Calculate
        Finalize
    End Enum

    Public Delegate Sub CustomSummaryEventHandler(sender As Object, e As CustomSummaryEventArgs)

    ''' <summary>One step of a custom summary: Start, then Calculate for each row, then Finalize.</summary>
    Public Class CustomSummaryEventArgs
        Inherits EventArgs

        Public Sub New(item As Object, process As CustomSummaryProcess, rowHandle As Integer, isTotal As Boolean, totalValue As Object)
            Me.Item = item
            SummaryProcess = process
            Me.RowHandle = rowHandle
            IsTotalSummary = isTotal
            Me.TotalValue = totalValue
        End Sub

        Public ReadOnly Property Item As Object
        Public ReadOnly Property SummaryProcess As CustomSummaryProcess
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property IsTotalSummary As Boolean
        Public ReadOnly Property IsGroupSummary As Boolean
            Get
                Return Not IsTotalSummary
            End Get
        End Property
        Public Property TotalValue As Object
    End Class
End Namespace
