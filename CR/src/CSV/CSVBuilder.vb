' Turns lists of ICSVObjectCols items into CSV text: a header line from the first item's Columns,
' then one line per item from its CSV, each ending in CR LF. The untyped builder skips items that
' don't implement the interface; the generic builder can still make a header from a fresh instance
' when the list is empty.
Namespace CSV
Public Class CSVBuilder
    Public Shared Function GetColumns(ByVal lst As IList) As String
        If lst.Count = 0 Then
            Return ""
        End If
        Dim ss As String = ""
        Dim csvobj As ICSVObjectCols = TryCast(lst.Item(0), ICSVObjectCols)
        ' If the first item doesn't implement the interface, no header is written, though later
        ' items still become rows.
        If csvobj IsNot Nothing Then
            ss = csvobj.Columns & vbCrLf
        End If
        Return ss
    End Function

    Public Shared Function GetDatastring(ByVal lst As IList) As String
        Dim ss As String = ""
        For Each ch As Object In lst
            Dim csvobj As ICSVObjectCols = TryCast(ch, ICSVObjectCols)
            If csvobj IsNot Nothing Then
                ss &= csvobj.CSV & vbCrLf
            End If
        Next
        Return ss
    End Function

    Public Shared Function GetCsvstring(ByVal lst As IList) As String
        If lst.Count = 0 Then
            Return ""
        End If
        Dim ss As String = ""
        Dim csvobj As ICSVObjectCols = TryCast(lst.Item(0), ICSVObjectCols)
        If csvobj IsNot Nothing Then
            ss = csvobj.Columns & vbCrLf
        End If
        For Each ch As Object In lst
            csvobj = TryCast(ch, ICSVObjectCols)
            If csvobj IsNot Nothing Then
                ss &= csvobj.CSV & vbCrLf
            End If
        Next
        Return ss
    End Function
End Class

Public Class CSVBuilder(Of t As {ICSVObjectCols, New})
    Private _lst As List(Of t)
    Public Sub New(ByVal lst As List(Of t))
        _lst = lst
    End Sub

    Public Overridable Function GetCsvstring() As String
        ' An empty list still yields the header, taken from a default-constructed t, which is why
        ' t needs New.
        If _lst.Count = 0 Then
            Dim it As New t
            Return it.Columns & vbCrLf
        End If
        Dim csvobj As t = _lst.Item(0)
        Dim ss As String = csvobj.Columns & vbCrLf

        For Each ch As t In _lst
            ss &= ch.CSV & vbCrLf
        Next
        Return ss
    End Function
End Class
End Namespace
