' Backs the properties of derived row objects with one of two stores: a private dictionary while
' no DataRow is attached, or the attached row once SetData has run. Each getter and setter takes
' its key from the calling property's name through CallerMemberName, so a derived property only
' needs to call GetValue, GetdateValue or SetValue. Bound reads go through LocalList, except the
' PrimaryKey property, which is read through pki. Missing or null values fall back to a default
' chosen by the column's or the property's type.
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public MustInherit Class SqlDirectObject
    Inherits SqlObject
    ''' <summary>
    ''' Maps property names to row columns. Every bound read and write passes through it, so SetData
    ''' must set it before dr is used.
    ''' </summary>
    Friend Property LocalList As SqlObject.JoinInfo.ColinfoBuilderBase.LocalListHolder


    ''' <summary>
    ''' The bound row. While it is Nothing, all values live in _dictobj instead.
    ''' </summary>
    Public dr As DataRow

    ''' <summary>
    ''' Holds the values of an unbound object, keyed by property name. setdictionary creates it on
    ''' the first unbound access.
    ''' </summary>
    Private _dictobj As Dictionary(Of String, Object)


    ''' <summary>
    ''' Column info used only to read the PrimaryKey property from the bound row.
    ''' </summary>
    Protected pki As SqlObject.JoinInfo.ColInfo
    ''' <summary>
    ''' Binds the object to a row. After this, GetValue, GetdateValue and SetValue use the row and
    ''' no longer consult the dictionary, so values set earlier are not seen through them.
    ''' </summary>
    Friend Sub SetData(localList As JoinInfo.ColinfoBuilderBase.LocalListHolder, dr As DataRow, pki As JoinInfo.ColInfo)
        Me.LocalList = localList

        Me.pki = pki

        Me.dr = dr



    End Sub


    Private Shared _obj As Object


    ''' <summary>
    ''' Date counterpart of GetValue. Unbound, a stored Nothing or a missing key both give
    ''' defaultval, and any other stored value is converted with CDate. Bound, LocalList does both
    ''' the lookup and the defaulting.
    ''' </summary>
    Protected Function GetdateValue(Optional defaultval As Date = CR.DateFMT.EMPTYDATE, <CallerMemberName()> Optional sprop As String = "") As Date
        If dr Is Nothing Then
            setdictionary(sprop, Me)
            If _dictobj.ContainsKey(sprop) Then
                If _dictobj(sprop) Is Nothing Then
                    Return defaultval
                Else
                    Return CDate(_dictobj(sprop))
                End If

            Else
                Return defaultval
            End If

        Else
            Return LocalList.GetActualColDateVal(Me.dr, sprop, defaultval)

        End If

    End Function
    ''' <summary>
    ''' Tries LocalList first, then a raw column with the same name. A DBNull column gives its type
    ''' default rather than defaultval, and a name found in neither place gives Nothing.
    ''' </summary>
    Protected Overridable Function GetNonPKValuefromDataRow(Optional defaultval As Object = Nothing, <CallerMemberName()> Optional sprop As String = "") As Object

        If LocalList.Containskey(sprop) Then

            Return Me.LocalList.GetActualColVal(Me.dr, sprop, defaultval)
        ElseIf dr.Table.Columns.Contains(sprop) Then
            If dr.Item(sprop) Is DBNull.Value Then
                Return GetDefaultvalue(dr, sprop)
            Else
                Return dr.Item(sprop)

            End If


        Else
            Return Nothing


        End If

    End Function
    ''' <summary>
    ''' Unbound, an explicit defaultval wins over the property-type default, both for a missing key
    ''' and for a stored Nothing. Bound, the name PrimaryKey in any letter case is read through pki,
    ''' and every other name goes through GetNonPKValuefromDataRow.
    ''' </summary>
    Protected Overridable Function GetValue(Optional defaultval As Object = Nothing, <CallerMemberName()> Optional sprop As String = "") As Object
        If dr Is Nothing Then
            setdictionary(sprop, Me)
            If _dictobj.ContainsKey(sprop) Then
                If _dictobj(sprop) Is Nothing Then
                    If defaultval IsNot Nothing Then Return defaultval
                    Return GetDefaultvalue(sprop)
                Else
                    Return _dictobj(sprop)
                End If

            Else
                If defaultval IsNot Nothing Then Return defaultval
                Return GetDefaultvalue(sprop)
            End If

        Else

            If sprop.ToUpper = "PrimaryKey".ToUpper Then
                Return pki.GetActualColVal(Me.dr, defaultval)

            Else
                Return GetNonPKValuefromDataRow(defaultval, sprop)

            End If


        End If

    End Function

    ''' <summary>
    ''' Chooses a default from the column's data type: an empty string, DATENOTSET, an empty byte
    ''' array, or 0 for every other type. A name not found in the table falls back to the
    ''' property-based overload, which uses EMPTYDATE for dates instead.
    ''' </summary>
    Protected Function GetDefaultvalue(dr As DataRow, colname As String) As Object

        Dim cl As DataColumn = dr.Table.Columns.Item(colname)
        If Not cl Is Nothing Then


            If cl.DataType Is GetType(String) Then
                Return ""
            ElseIf cl.DataType Is GetType(Date) Then
                Return CR.DateFMT.DATENOTSET

            ElseIf cl.DataType Is GetType(Byte()) Then
                Dim aobj As Byte() = New Byte() {}

                Return aobj

            Else

                Return 0

            End If
        Else

            Return GetDefaultvalue(colname)
        End If

    End Function
    ''' <summary>
    ''' Looks up a public property of the runtime type by name and returns its type default. If
    ''' there is no such property, or the lookup throws, the result is Nothing.
    ''' </summary>
    Private Function GetDefaultvalue(sprop As String) As Object
        Try
            Dim prop = Me.GetType.GetProperty(sprop)
            If Not prop Is Nothing Then


                If prop.PropertyType Is GetType(String) Then
                    Return ""
                ElseIf prop.PropertyType Is GetType(Date) Then
                    Return CR.DateFMT.EMPTYDATE

                ElseIf prop.PropertyType Is GetType(Byte()) Then
                    Dim aobj As Byte() = New Byte() {}

                    Return aobj

                Else

                    Return 0

                End If

            End If
        Catch ex As Exception

        End Try

        Return Nothing


    End Function

    ''' <summary>
    ''' Unbound, stores the value under the property name or overwrites the existing entry. Bound,
    ''' hands the value to LocalList to write into the row.
    ''' </summary>
    Public Sub SetValue(value As Object, <CallerMemberName()> Optional sprop As String = Nothing)
        If dr Is Nothing Then
            setdictionary(sprop, Me)
            If _dictobj.ContainsKey(sprop) Then
                _dictobj(sprop) = value
            Else
                _dictobj.Add(sprop, value)
            End If
        Else
            Me.LocalList.SetRowValue(dr, sprop, value)

        End If
    End Sub
    Private Sub setdictionary(sprop As String, obj As SqlDirectObject)
        With Me.GetType
        End With
        _obj = obj
        If _dictobj Is Nothing Then
            _dictobj = New Dictionary(Of String, Object)
        End If


    End Sub

    ''' <summary>
    ''' While unbound, the value is stored under the key PrimaryKey. Once bound, it is read through
    ''' pki but written through LocalList like any other column.
    ''' </summary>
    Public Overrides Property PrimaryKey() As Object
        Get

            Return GetValue(, "PrimaryKey")
        End Get
        Set(ByVal value As Object)

            Me.SetValue(value, "PrimaryKey")

        End Set
    End Property

    ''' <summary>
    ''' Nothing until a row is bound.
    ''' </summary>
    Public ReadOnly Property Datatable As DataTable
        Get
            If dr IsNot Nothing Then
                Return dr.Table
            End If
            Return Nothing
        End Get
    End Property





End Class
