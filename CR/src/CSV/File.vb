' Writes a CSV file, creating its folder first: the columns line, a blank line, then each item's
' CSV on its own line; an existing file is overwritten.
Imports System.IO

Namespace CSV
Public Class File
    Public Shared Sub CreateFile(Of t As ICSVObject)(ByVal lst As List(Of t), ByVal fileName As String, ByVal columns As String)
        Dim fi As New FileInfo(fileName)
        Directory.CreateDirectory(fi.Directory.FullName)
        Using sw As New StreamWriter(fileName)
            sw.WriteLine(columns)
            sw.WriteLine("")
            For Each it As t In lst
                sw.WriteLine(it.CSV)
            Next
        End Using
    End Sub
End Class
End Namespace
