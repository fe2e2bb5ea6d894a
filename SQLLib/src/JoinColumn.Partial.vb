''' <summary>
''' Attribute naming the source and target columns of a join between two tables.
''' </summary>
Public Class JoinColumn
    Inherits System.Attribute
    Public SourceCol As String
    Public TargetCol As String
    ''' <summary>
    ''' attribute for join between 2 table fields
    ''' </summary>
    ''' <param name="SourceCol"></param>
    ''' <param name="TargetCol"></param>
    Public Sub New(SourceCol As String, TargetCol As String)
        Me.SourceCol = SourceCol
        Me.TargetCol = TargetCol
    End Sub
    ''' <summary>
    ''' Returns a separate instance, so changing the copy leaves this attribute's values as they
    ''' are.
    ''' </summary>
    Public Function CloneMe() As JoinColumn
        Return New JoinColumn(Me.SourceCol, Me.TargetCol)

    End Function
End Class
