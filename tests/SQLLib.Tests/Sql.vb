Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' Command text with runs of white space made one space, and "name=value" for each parameter.
''' </summary>
Module Sql
    Public Function Text(cmd As SqlCommand) As String
        Return Regex.Replace(cmd.CommandText, "\s+", " ").Trim()
    End Function
    Public Function Params(cmd As SqlCommand) As String
        Return String.Join(";", cmd.Parameters.Cast(Of SqlParameter).Select(Function(p) p.ParameterName & "=" & Convert.ToString(p.Value)))
    End Function
End Module
