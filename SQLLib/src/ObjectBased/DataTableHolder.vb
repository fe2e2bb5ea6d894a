' Process-wide cache of one empty DataTable per Bpobject type, with columns that mirror the type's
' BPHolder, so callers can get a correctly shaped DataRow from GetnewRow. Tables are built eagerly
' for a whole assembly by Initialise, or lazily on first request. A table is replaced by a fresh
' one once it holds 50 rows.
Imports System.ComponentModel
Imports System.Reflection
Imports CR
Imports CR.DBAccess

Namespace ObjectBased
Public Class DataTableHolder


    Private Shared _inst As New DataTableHolder
    ''' <summary>
    ''' Keyed by the concrete Type; each type has at most one table at a time.
    ''' </summary>
    Private _dict As Dictionary(Of Type, DataTable)

    Public Shared ReadOnly Property Inst As DataTableHolder
        Get
            If _inst Is Nothing Then
                _inst = New DataTableHolder
            End If
            Return _inst
        End Get
    End Property

    Private Sub New()
        _dict = New Dictionary(Of Type, DataTable)
    End Sub


    Public Sub Initialise(assemblyname As String)
        Dim ass = Assembly.Load(assemblyname)

        If ass IsNot Nothing Then


            For Each bpob As Type In ass.GetTypes
                ' Bpobject itself, interfaces, abstract and open generic types are skipped, and each
                ' remaining type is created with Activator.CreateInstance, so it needs a public
                ' parameterless constructor.
                If GetType(Bpobject).IsAssignableFrom(bpob) = True And bpob IsNot GetType(Bpobject) AndAlso bpob.IsInterface = False AndAlso Not bpob.IsAbstract AndAlso Not bpob.ContainsGenericParameters Then
                    Dim bp = CType(Activator.CreateInstance(bpob), Bpobject)
                    Dim dt = BuildTable(bpob, bp.PropHolder)


                    ' A type that is already cached keeps its existing table.
                    If _dict.ContainsKey(bpob) = False Then
                        _dict.Add(bpob, dt)
                    End If

                End If

            Next

        End If

    End Sub

    Public Function GetnewRow(stype As Type, bph As Bpobject.BPHolder) As DataRow
        If _dict.ContainsKey(stype) = False Then
            Dim dt = BuildTable(stype, bph)
            _dict.Add(stype, dt)
            Return dt.NewRow
        Else
            Dim dt = _dict(stype)
            ' DataTable.NewRow does not add the row, so Rows.Count grows only when callers add the
            ' returned rows. At 50 rows the old table is disposed and rebuilt from bph.
            If dt.Rows.Count < 50 Then
                Return dt.NewRow
            Else

                _dict(stype).Dispose()
                _dict.Remove(stype)
                _dict.Add(stype, BuildTable(stype, bph))
                Return _dict(stype).NewRow
            End If
        End If

    End Function

    Private Function BuildTable(stype As Type, bph As Bpobject.BPHolder) As DataTable
        Dim dt = New DataTable
        Dim props = TypeDescriptor.GetProperties(stype)


        If props IsNot Nothing Then
            For Each sbq In bph.Getdict.Values
                ' Primary-key columns are always Int64 and named by DrColumnName. Other columns
                ' are named by the prop's ToString and typed from the matching property; a prop
                ' with no matching property gets no column.
                If sbq.IsPkColumn = True Then
                    dt.Columns.Add(sbq.DrColumnName, GetType(Int64))
                Else
                    If props(sbq.ToString) IsNot Nothing Then
                        Dim ty = props(sbq.ToString).PropertyType
                        ' DataColumn does not accept Nullable(Of T), so a property typed Integer?
                        ' becomes an Integer column.
                        If ty.IsGenericType AndAlso
                                ty.GetGenericTypeDefinition() Is GetType(Nullable(Of )) Then
                            ty = Nullable.GetUnderlyingType(ty)

                        End If

                        dt.Columns.Add(sbq.ToString, ty)

                    End If
                End If
            Next

        End If
        Return dt
    End Function

End Class
End Namespace
