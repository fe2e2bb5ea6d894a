Imports System.Collections.Generic
Imports CR.General

Public Class KV
    Public Class KeyValueStrings

        ''' <summary>
        ''' Each field holds the text of one of the two property names of KeyValueStrings, "Key" or
        ''' "Value", through the outer constants. The field name picks which one.
        ''' </summary>
        Public Class gprop
            Public Name As String = DisplayValue
            Public IntValue As String = KV.Key
            Public StrValue As String = KV.Key
            Public Value As String = KV.Key
            Public Int16Value As String = KV.Key
            Public TostrValue As String = DisplayValue
            Public EnumString As String = DisplayValue
            Public ValueString As String = DisplayValue

        End Class
        Private Shared _sprop As gprop

        Private _kvp As KeyValuePair(Of String, String)
        ''' <summary>
        ''' Uses the same string as both key and display value.
        ''' </summary>
        Public Sub New(ByVal keyandValue As String)

            Me._kvp = New KeyValuePair(Of String, String)(keyandValue, keyandValue)

        End Sub

        Public Sub New(ByVal key As String, ByVal value As String)

            Me._kvp = New KeyValuePair(Of String, String)(key, value)

        End Sub

        Public ReadOnly Property Key() As String
            Get

                Return Me._kvp.Key

            End Get

        End Property

        Public ReadOnly Property Value() As String
            Get

                Return Me._kvp.Value

            End Get

        End Property


        ''' <summary>
        ''' Creates one shared gprop on first access and returns it on every later call.
        ''' </summary>
        Public Shared ReadOnly Property prop As gprop
            Get
                If _sprop Is Nothing Then
                    _sprop = New gprop
                End If
                Return _sprop

            End Get
        End Property

    End Class
    Public Const Key As String = "Key"
    Public Const DisplayValue As String = "Value"

    ''' <summary>
    ''' The key is the enum value, and the display text is its name with underscores turned into
    ''' spaces, so Not_Started shows as "Not Started". The parameterless constructor leaves both
    ''' empty until SetKV is called.
    ''' </summary>
    Public Class KeyValueEnum(Of t)
        Implements KV.IKeyvalue
        Private _kvp As KeyValuePair(Of t, String)
        Public Sub New()
        End Sub
        Public Sub New(ByVal keyandValue As t)
            Me._kvp = New KeyValuePair(Of t, String)(keyandValue, keyandValue.ToString.Replace("_", " "))
        End Sub

        Public ReadOnly Property Key() As t
            Get
                Return Me._kvp.Key
            End Get
        End Property

        Public ReadOnly Property Value() As String Implements KV.IKeyvalue.Value
            Get
                Return Me._kvp.Value
            End Get
        End Property

        ''' <summary>
        ''' Exposes the key as Object, so code working only through IKeyvalue can read it without
        ''' knowing t.
        ''' </summary>
        Public ReadOnly Property KeyObj As Object Implements IKeyvalue.KeyObj
            Get
                Return Me._kvp.Key
            End Get
        End Property

        Public Sub SetKV(keyandValue As t)
            Me._kvp = New KeyValuePair(Of t, String)(keyandValue, keyandValue.ToString.Replace("_", " "))
        End Sub
    End Class

    Public Interface IKeyvalue
        ReadOnly Property Value As String
        ReadOnly Property KeyObj As Object
    End Interface

    ''' <summary>
    ''' The New constraint allows only a parameterless constructor. Each item is therefore created
    ''' empty and then filled by SetKV, which lets derived classes of KeyValueEnum be listed.
    ''' </summary>
    Public Shared Function GetEnumListofKVPTC(Of t, C As {New, KeyValueEnum(Of t)})() As List(Of C)
        Dim rList As New List(Of C)
        Dim dd As C
        For Each kvp In [Enum].GetValues(GetType(t))
            dd = New C
            dd.SetKV(kvp)
            rList.Add(dd)
        Next

        Return rList
    End Function


    ''' <summary>
    ''' Enum.GetValues returns values sorted by their underlying value, and aliased names sharing a
    ''' value each produce an entry.
    ''' </summary>
    Public Shared Function GetEnumListofKVP(Of t)() As List(Of KV.KeyValueEnum(Of t))
        Dim rList As New List(Of KV.KeyValueEnum(Of t))
        Dim dd As KV.KeyValueEnum(Of t)
        For Each kvp In [Enum].GetValues(GetType(t))
            dd = New KV.KeyValueEnum(Of t)(kvp)
            rList.Add(dd)
        Next

        Return rList
    End Function

    ''' <summary>
    ''' Each element of lst must convert to t, otherwise the For Each throws InvalidCastException.
    ''' The list is typed but returned as a plain IList.
    ''' </summary>
    Public Shared Function GetEnumListofKVPFromList(Of t)(lst As IList) As IList
        Dim rList As New List(Of KV.KeyValueEnum(Of t))
        Dim dd As KV.KeyValueEnum(Of t)
        For Each kvp As t In lst
            dd = New KV.KeyValueEnum(Of t)(kvp)
            rList.Add(dd)
        Next

        Return rList
    End Function
    ''' <summary>
    ''' Calls the generic methods above with a Type known only at run time, finding them by name, so
    ''' renaming either method breaks this only at run time. A non-enum stype makes Enum.GetValues
    ''' throw, which Invoke surfaces as TargetInvocationException.
    ''' </summary>
    Public Shared Function GetaEnumListofKVPFromType(stype As Type,
                                                     Optional lst As IList = Nothing) As IList
        Dim ret As IList
        If lst Is Nothing Then
            ret = CType(GetType(KV).GetMethod("GetEnumListofKVP").MakeGenericMethod(stype).Invoke(Nothing, Nothing), IList)
        Else
            ret = CType(GetType(KV).GetMethod("GetEnumListofKVPFromList").MakeGenericMethod(stype).Invoke(Nothing, {lst}), IList)
        End If


        Return ret
    End Function


    ''' <summary>
    ''' Stores a boxed enum value without generics. Key converts it to Integer, and Value shows its
    ''' name with underscores as spaces.
    ''' </summary>
    Public Class EKeyValue

        Private _eval As Object
        Public Sub New()

        End Sub

        Public Sub New(ByVal eval As Object)
            Me._eval = eval
        End Sub

        Public ReadOnly Property Key() As Integer
            Get
                ' With no value set, this conversion of Nothing yields 0, while Value would throw
                ' NullReferenceException.
                Return CType(Me._eval, Integer)
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return Me._eval.ToString.Replace("_", " ")
            End Get
        End Property
        Public Sub SetEval(eval As Object)
            Me._eval = eval
        End Sub

        ''' <summary>
        ''' Produces one entry per enum value, in the same order as Enum.GetValues.
        ''' </summary>
        Public Shared Function GetEnumList(Of T)() As List(Of EKeyValue)
            Dim kl As New List(Of EKeyValue)
            Dim ekv As EKeyValue
            For Each kvp In [Enum].GetValues(GetType(T))

                ekv = New EKeyValue(kvp)
                kl.Add(ekv)
            Next

            Return kl
        End Function
    End Class


End Class
