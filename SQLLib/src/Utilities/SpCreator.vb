' Calls a stored procedure, using an object's properties as its parameters. BuildandExecute finds
' each named property through the TDWrapper for the object's type and sends input values as @name
' parameters. It adds typed Output parameters for names listed only as outputs, runs the command
' through the ServiceBase, then copies each output value back into the object through
' SetPropValues. GetDBType picks the SQL type for the output-only parameters, and GetDefaultvalue
' supplies a value when the database returns null.
Imports System.ComponentModel
Imports System.Reflection
Imports CodeEx.STypes
Imports CR
Imports SQLLib.Serv

Namespace Utilities
Public Class SpCreator
    Protected _obj As Object
    Protected ProcedureName As String
    Protected sqlservice As ServiceBase
    Protected tw As TDWrapper
    ''' <summary>
    ''' GetDBType uses this only for a property named PrimaryKey that is declared as Object.
    ''' </summary>
    Public Property PrimayKeyType As SqlDbType = SqlDbType.BigInt
    Public Sub New(obj As Object, procedureName As String, sqlservice As ServiceBase)
        _obj = obj
        Me.ProcedureName = procedureName
        Me.sqlservice = sqlservice
        ' Takes the wrapper for obj's runtime type once; a null obj fails here.
        tw = Discover.GetWrapper(obj.GetType)
    End Sub
    ''' <summary>
    ''' Maps a property type to the SqlDbType of an Output parameter. The checks run in order and
    ''' anything unmatched throws. For example, an enum property gives SmallInt, which matches
    ''' BuildandExecute sending enums as Short.
    ''' </summary>
    Public Function GetDBType(stype As Type, sprop As String) As SqlDbType

        If stype Is GetType(Integer) Then Return SqlDbType.Int

        If stype Is GetType(Short) Then Return SqlDbType.SmallInt

        If stype Is GetType(Long) Then Return SqlDbType.BigInt

        If stype Is GetType(String) Then Return SqlDbType.VarChar

        If stype Is GetType(Byte()) Then Return SqlDbType.VarBinary

        If stype Is GetType(Date) Then Return SqlDbType.DateTime

        If stype.IsEnum Then Return SqlDbType.SmallInt

        ' An Object-typed property is accepted only when it is named PrimaryKey; any other Object
        ' property falls through to the throw.
        If stype Is GetType(Object) Then
            If sprop = "PrimaryKey" Then
                Return PrimayKeyType
            End If
        End If

        Throw New Exception("unknown Type")
    End Function
    ''' <summary>
    ''' Every name in either array must resolve through tw, or an exception is raised before the
    ''' command runs. A name in both arrays becomes a single InputOutput parameter.
    ''' </summary>
    Public Overridable Sub BuildandExecute(inputprops() As String, outputprops() As String)
        Dim cmd As New SqlClient.SqlCommand
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = ProcedureName
        Dim pd As PropertyDescriptor
        Dim param As SqlClient.SqlParameter
        Dim val As Object
        For Each prop In inputprops
            pd = tw.GetPD(prop)
            If pd IsNot Nothing Then
                ' Enums are sent as a Short, so the parameter is SmallInt; CShort overflows for an
                ' enum value outside the Short range.
                If pd.PropertyType.IsEnum Then
                    Dim i As Short = CShort(pd.GetValue(_obj))
                    param = New SqlClient.SqlParameter("@" & prop, CObj(i))
                Else
                    val = pd.GetValue(_obj)
                    ' A null value is sent as DBNull, which also stops val.GetType below from
                    ' failing on Nothing.
                    If val Is Nothing Then
                        val = DBNull.Value
                    End If
                    param = New SqlClient.SqlParameter("@" & prop, val)
                    If val.GetType Is GetType(String) Then
                        ' The size is the string length, with a minimum of 1: "abc" gets 3 and ""
                        ' gets 1. If the string is also an output, size -1 (max) lets the
                        ' procedure return a longer value.
                        param.Size = Math.Max(1, val.ToString.Length)
                        If outputprops.Contains(prop) Then param.Size = -1
                    End If
                    If TypeOf val Is Byte() AndAlso outputprops.Contains(prop) Then param.Size = -1
                End If
                ' A name that is also an output becomes InputOutput, so the returned value
                ' replaces the one that was sent.
                If outputprops.Contains(prop) Then
                    param.Direction = ParameterDirection.InputOutput
                Else
                    param.Direction = ParameterDirection.Input
                End If
                cmd.Parameters.Add(param)
            Else
                Throw New Exception("cannot find property " & prop)
            End If
        Next
        For Each prop In outputprops
            pd = tw.GetPD(prop)
            If pd IsNot Nothing Then
                ' Skips names already added as InputOutput by the first loop. The rest have no
                ' value to infer a type from, so GetDBType sets their type.
                If inputprops.Contains(prop) = False Then
                    param = New SqlClient.SqlParameter("@" & prop, GetDBType(pd.PropertyType, prop))
                    param.Direction = ParameterDirection.Output
                    ' Variable-length outputs get size -1 (max) so that returned values are not
                    ' cut short.
                    If param.SqlDbType = SqlDbType.VarChar OrElse param.SqlDbType = SqlDbType.VarBinary Then param.Size = -1
                    cmd.Parameters.Add(param)
                End If
            Else
                Throw New Exception("cannot find property " & prop)
            End If
        Next
        cmd.GetsqlRaw
        ' Output values can be read from cmd.Parameters only after this call returns.
        sqlservice.RuncmdNonquery(cmd)
        For Each prop In outputprops
            ' Each output is read back by its @name, including those that were also inputs.
            val = cmd.Parameters("@" & prop).Value
            pd = tw.GetPD(prop)
            If pd IsNot Nothing Then
                SetPropertyValue(pd, val)
            Else
                Throw New Exception("cannot find property " & prop)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Does nothing when _obj is Nothing. Otherwise any failure in SetPropValues is rethrown as a
    ''' new exception naming the property, its type and the value's type.
    ''' </summary>
    Private Sub SetPropertyValue(prop As PropertyDescriptor, val As Object)
        If _obj IsNot Nothing Then
            Try
                SetPropValues(prop, val)
            Catch ex As Exception
                Dim er As String = $"Fail Setting property {prop.Name} PropertyType {prop.PropertyType.Name}"
                If val IsNot Nothing Then
                    er &= $"value type {val.GetType.Name}"
                Else
                    er &= "Val was nothing"
                End If
                Throw New Exception(er)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Null and DBNull become the type's default from GetDefaultvalue, enums are rebuilt from their
    ''' number, and any other value must be directly assignable. No numeric widening is done, so an
    ''' Integer returned for a Long property throws.
    ''' </summary>
    Protected Overridable Sub SetPropValues(prop As PropertyDescriptor, val As Object)
        If val Is Nothing Then
            Dim defv = GetDefaultvalue(prop.PropertyType)

            prop.SetValue(_obj, defv)
        ElseIf val Is DBNull.Value Then
            Dim defv = GetDefaultvalue(prop.PropertyType)
            prop.SetValue(_obj, defv)
        Else
            If prop.PropertyType.IsEnum Then
                prop.SetValue(_obj, [Enum].ToObject(prop.PropertyType, val))
            ElseIf prop.PropertyType.IsAssignableFrom(val.GetType) Then
                prop.SetValue(_obj, val)
            Else
                Throw New Exception($"Unnasignable type {prop.Name} PropertyType {prop.PropertyType.Name} from {val.GetType.Name}  {val.ToString}")
            End If
        End If
    End Sub
    ''' <summary>
    ''' An empty string, DATENOTSET or an empty byte array is returned for those three types; every
    ''' other type gets a boxed Integer 0.
    ''' </summary>
    Protected Function GetDefaultvalue(stype As Type) As Object
        If stype Is GetType(String) Then

            GetDefaultvalue = ""
        ElseIf stype Is GetType(Date) Then
            GetDefaultvalue = DateFMT.DATENOTSET
        ElseIf stype Is GetType(Byte()) Then
            Dim by As Byte() = {}
            GetDefaultvalue = by
        Else
            GetDefaultvalue = 0
        End If
    End Function

End Class
End Namespace
