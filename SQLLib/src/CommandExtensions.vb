' Extension methods that render a SqlCommand as readable SQL with its parameter values inlined,
' and print it to the console. The text is only built and written, never executed.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Module CommandExtensions
    <System.Runtime.CompilerServices.Extension>
    Public Sub Print(ByVal cmd As SqlCommand)
        Console.WriteLine(cmd.GetsqlRaw)
    End Sub
    <System.Runtime.CompilerServices.Extension>
    Public Function GetsqlRaw(ByVal cmd As SqlCommand) As String
        Dim sqlStr As String = cmd.CommandText, i As Integer
        If cmd.CommandType = CommandType.StoredProcedure Then
            sqlStr &= " ("
            For Each param As SqlParameter In cmd.Parameters
                ' i acts as a Boolean, so a comma precedes every value but the first.
                If i Then sqlStr &= ","

                sqlStr &= param.GetValuestring
                i += 1
            Next
            sqlStr &= " )"
        Else
            ' Longest names are replaced first so @Id cannot rewrite part of @Id2; with @Id=5 and
            ' @Id2=7, shorter-first would turn @Id2 into 52.
            For Each param As SqlParameter In cmd.Parameters.Cast(Of SqlParameter)().OrderByDescending(Function(p) p.ParameterName.Length)
                sqlStr = sqlStr.Replace(param.ParameterName, param.GetValuestring)
            Next
        End If
        Return sqlStr
    End Function

    <System.Runtime.CompilerServices.Extension>
    Private Function GetValuestring(ByVal param As SqlParameter) As String
        If param Is Nothing Then
            Return Nothing
        End If
        If param.Value Is Nothing Then
            If param.Direction = ParameterDirection.InputOutput Then
                Return param.ParameterName
            End If
            Return Nothing
        End If
        If Not GetType(DateTime) Is param.Value.GetType Then
            If Not GetType(String) Is param.Value.GetType Then
                If Not GetType(Boolean) Is param.Value.GetType Then
                    Return param.Value.ToString
                End If
                If CBool(param.Value) Then
                    Return 1
                End If
                Return 0
            End If
            Return "'" & param.Value & "'"
        End If
        Return "'" & SQLDate(param.Value) & "'"

    End Function
    Private Function SQLDate(ByVal sdate As DateTime) As String
        Return Format(sdate, "yyyy-MM-dd HH:mm:ss.fff")
    End Function

End Module
