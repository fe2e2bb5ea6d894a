' Typed data access over DBFuncs for one Bpobject type t. Most queries are built from the BPHolder
' of a freshly created t, run against the inherited srv service, and turned into t (or a subtype
' c) by the query's GetListFromQuery or GetDictFromQuery. The save methods only gather their
' BuilderProp arguments into a list and pass them to the base SaveObject. Deletes build a
' DeleteQuery and pass its command to srv.ExecuteCommand. Because t needs a public parameterless
' constructor, a blank instance can always be made to supply table metadata.
Imports CR
Namespace ObjectBased
Public Class DBFGen(Of t As {Bpobject, New})
    Inherits DBFuncs


    ''' <summary>
    ''' Returns the first value of the dictionary built from the caller's query, so which row comes
    ''' back depends on the dictionary's enumeration order, not on a key.
    ''' </summary>
    Public Function GetOne(qu As Bpobject.SelectQuery) As t
        Dim dict = qu.GetDictFromQuery(Of t)(srv)
        Return dict.Values(0)

    End Function

    Overridable Function GetAlldict() As Dictionary(Of Object, t)
        Return GetDictAll(Of t)()
    End Function

    Sub New(srv As IBPSQLService)
        MyBase.New(srv)
    End Sub

    Public Sub New()

    End Sub

    Overridable Function SaveObject(obj As t,
                                    Optional sprops As IEnumerable(Of Bpobject.BuilderProp) = Nothing) As Boolean


        Return MyBase.SaveObject(obj, sprops)
    End Function


    Public Function GetListFromQuery(qu As Bpobject.SelectQuery) As List(Of t)
        Return qu.GetListFromQuery(Of t)(srv)
    End Function

    ''' <summary>
    ''' Selects every row of t, handing the query to AddToGetAll before it runs.
    ''' </summary>
    Overridable Function Getall() As List(Of t)
        Dim qu = GetNewSelectquery()

        AddToGetAll(qu.GetMe)

        Return qu.GetListFromQuery(Of t)(srv)

    End Function

    ''' <summary>
    ''' Deletes the row whose primary-key column equals obj.PrimaryKey, and returns True whenever
    ''' ExecuteCommand returns without throwing.
    ''' </summary>
    Public Overridable Function Delete(obj As t)
        Dim bph = obj.GetNewBPholder
        Dim qu = New Bpobject.DeleteQuery(obj.GetNewBPholder)
        qu.Where(bph.PrimaryKey, obj.PrimaryKey)
        srv.ExecuteCommand(qu.GetComand)
        Return True

    End Function

    Public Function GetNewDeletequery() As Bpobject.DeleteQuery
        Dim n = Activator.CreateInstance(Of t)
        Return New Bpobject.DeleteQuery(n.GetNewBPholder)
    End Function

    Public Function GetNewSelectquery() As Bpobject.SelectQuery
        Dim n = Activator.CreateInstance(Of t)
        Return New Bpobject.SelectQuery(n.GetNewBPholder)
    End Function

    ''' <summary>
    ''' Unlike the other two factories, this one is Shared and can be called without an instance;
    ''' like them, it creates a blank t only to get its BPHolder.
    ''' </summary>
    Public Shared Function GetNewUpdatequery() As Bpobject.Updatequery
        Dim n = Activator.CreateInstance(Of t)
        Return New Bpobject.Updatequery(n.GetNewBPholder)
    End Function

    ''' <summary>
    ''' The command's Connection is replaced by con before srv executes it; con is Nothing when the
    ''' argument is omitted.
    ''' </summary>
    Public Overridable Sub ExecuteDelete(qu As Bpobject.DeleteQuery, Optional con As SqlClient.SqlConnection = Nothing)
        Dim comm = qu.GetComand
        comm.Connection = con
        srv.ExecuteCommand(comm)

    End Sub


    Public Overridable Function SaveObjectwithProps(obj As t,
                                                    ParamArray props() As Bpobject.BuilderProp) As Boolean


        Return MyBase.SaveObject(obj, props)
    End Function

    ''' <summary>
    ''' obj is typed CR.IUniqueIDObject rather than t, so this method and the three-property variant
    ''' accept objects that are not t; the props reach the base SaveObject in the order given.
    ''' </summary>
    Public Overridable Function SaveObjectFourProperties(obj As CR.IUniqueIDObject, sprop1 As Bpobject.BuilderProp, sprop2 As Bpobject.BuilderProp, sprop3 As Bpobject.BuilderProp, sprop4 As Bpobject.BuilderProp) As Boolean

        Dim lst As New List(Of Bpobject.BuilderProp)
        lst.Add(sprop1)
        lst.Add(sprop2)
        lst.Add(sprop3)
        lst.Add(sprop4)

        Return MyBase.SaveObject(obj, lst)
    End Function

    Public Overridable Function SaveObjectThreeProperties(obj As CR.IUniqueIDObject, sprop1 As Bpobject.BuilderProp, sprop2 As Bpobject.BuilderProp, sprop3 As Bpobject.BuilderProp) As Boolean

        Dim lst As New List(Of Bpobject.BuilderProp)
        lst.Add(sprop1)
        lst.Add(sprop2)
        lst.Add(sprop3)

        Return MyBase.SaveObject(obj, lst)

    End Function

	
	Public Overridable Function SaveObjectTwoProperties(obj As t,
													sprop1 As Bpobject.BuilderProp,
													sprop2 As Bpobject.BuilderProp) As Boolean

		Dim lst As New List(Of Bpobject.BuilderProp)
		lst.Add(sprop1)
		lst.Add(sprop2)


		Return MyBase.SaveObject(obj, lst)

	End Function
	
	Public Overridable Function SaveObjectOneProperty(obj As t,
													sprop As Bpobject.BuilderProp) As Boolean

		Dim lst As New List(Of Bpobject.BuilderProp)
		lst.Add(sprop)


		Return MyBase.SaveObject(obj, lst)

	End Function
	
    ''' <summary>
    ''' No Where clause is added, so the command targets every row of t's table.
    ''' </summary>
    Public Sub DeleteAll()
        Dim qu = GetNewDeletequery()
        srv.ExecuteCommand(qu.GetComand)
        qu = Nothing
    End Sub

    ''' <summary>
    ''' Returns a default NMAllowDelete whatever obj is; the method is overridable, so derived
    ''' classes can supply another result.
    ''' </summary>
    Public Overridable Function AllowDelete(obj As t) As CR.NMAllowDelete
        Return New CR.NMAllowDelete
    End Function

    ''' <summary>
    ''' Keys are CType conversions of PrimaryKey to c, and two rows with the same key make
    ''' Dictionary.Add throw ArgumentException.
    ''' </summary>
    Public Function GetDictPK(Of c)() As Dictionary(Of c, t)
        Dim dict = New Dictionary(Of c, t)
        For Each ob In Getall()

            dict.Add(CType(ob.PrimaryKey, c), ob)
        Next
        Return dict
    End Function

    ''' <summary>
    ''' The select is built from t's holder but its rows come back as c. With pk 5 and no matching
    ''' row the list is empty and Nothing is returned; otherwise the first row is returned.
    ''' </summary>
    Public Overridable Function GetOneByPk(Of c As {t, New})(pk As Integer) As c


        Dim n = New t

        Dim bph = n.GetNewBPholder

        Dim sq As New Bpobject.SelectQuery(bph)

        sq.Where(bph.PrimaryKey, pk)

        Dim lst = sq.GetListFromQuery(Of c)(srv)

        If lst.Count > 0 Then
            Return lst(0)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Creates a blank t and passes it as the INameObject whose NameProperty picks the sort column.
    ''' </summary>
    Public Overridable Function GetAllByNameOf(Of c As {t, New})() As IList
        Dim obj = Activator.CreateInstance(Of t)()
        Return Me.GetAllByNameOf(Of c)(obj)
    End Function

    ''' <summary>
    ''' Looks up obj.NameProperty in c's holder, then sorts the t-based select query ascending by
    ''' that column and returns the rows as c.
    ''' </summary>
    Public Function GetAllByNameOf(Of c As {t, New})(obj As CR.INameObject) As IList
        Dim n = New c
        Dim bph = n.GetNewBPholder
        Dim bpp = bph(obj.NameProperty)
        Dim sq = Me.GetNewSelectquery
        sq.OrderAscending(bpp)
        Return sq.GetListFromQuery(Of c)(srv)

    End Function

    Public Overridable Function GetAllByName() As IList

        Dim obj = Activator.CreateInstance(Of t)()
        Return GetAllByName(obj)
    End Function

    Public Function GetAllByName(obj As CR.INameObject) As IList
        Dim n = New t
        Dim bph = n.GetNewBPholder
        Dim bpp = bph(obj.NameProperty)
        Dim sq = Me.GetNewSelectquery
        sq.OrderAscending(bpp)
        Return sq.GetListFromQuery(Of t)(srv)

    End Function

    ''' <summary>
    ''' parentparentprop is joined onto the parentprop join and is ignored when parentprop is
    ''' Nothing. Keys are primary keys converted to Int32, and a duplicate makes Dictionary.Add
    ''' throw.
    ''' </summary>
    Public Function GetAllDictPK(Optional parentprop As Bpobject.BuilderProp = Nothing, Optional parentparentprop As Bpobject.BuilderProp = Nothing) As Dictionary(Of Integer, t)
        Dim sq = GetNewSelectquery()

        If parentprop IsNot Nothing Then
            Dim jn = sq.InnerJoin(parentprop)
            If parentparentprop IsNot Nothing Then
                jn.InnerJoin(parentparentprop)
            End If
        End If

        Dim dict = New Dictionary(Of Integer, t)

        For Each ob In sq.GetListFromQuery(Of t)(srv)

            dict.Add(CType(ob.PrimaryKey, Int32), ob)
        Next
        Return dict
    End Function

End Class
End Namespace
