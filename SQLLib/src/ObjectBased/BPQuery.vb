' Builds parameterized SQL Server commands from a tree of query nodes and turns the result rows
' back into object graphs. A root BPQuery wraps the holder of one mapped type; InnerJoin and
' OuterJoin hang BPJoin nodes off it, each linked through a ParentProp and able to carry its own
' joins, conditions and orders. GetComand first numbers everything depth-first (aliases, condition
' parameters, orders, row column suffixes) and wires collection back-references. It then writes
' the select, from/join, where and order text and adds the parameters. GetObjectList and
' GetObjectDict walk each row, reusing objects by primary key and letting every join attach its
' related objects.
Imports System.Data.SqlClient
Imports CR

Namespace ObjectBased
Partial Public Class Bpobject

    ''' <summary>
    ''' Fluent builder. The condition and order methods return the node itself, while the join
    ''' methods return the new join, so calls made after a join apply to the joined table.
    ''' </summary>
    Public Class BPQuery

        Private _wher As Whers
        ''' <summary>
        ''' Set only on joins: the node whose alias appears on the right side of this join's ON
        ''' clause.
        ''' </summary>
        Friend Queryparent As BPQuery


        ''' <summary>
        ''' Makes the holder create and bind its owner object now, so props asked for column or key
        ''' names have an object to consult.
        ''' </summary>
        Protected Sub New(bph As BPHolder)
            Me.bph = bph

            bph.GetaParentObject()

            _wher = New Whers(Me)
            _Joins = New Joins(Me)

        End Sub
        ''' <summary>
        ''' Used by BPJoin, which assigns bph itself after picking the related type's holder.
        ''' </summary>
        Protected Sub New()

            _wher = New Whers(Me)
            _Joins = New Joins(Me)

        End Sub
        Friend bph As BPHolder

        Protected _Joins As Joins
        ''' <summary>
        ''' Depth-first position assigned by SetJoinIndexes. 0 marks the root; the value drives both
        ''' the alias and whether AddSelects writes a leading comma.
        ''' </summary>
        Protected _index As Integer
        Public ReadOnly Property GetMe As BPQuery
            Get
                Return Me
            End Get
        End Property
        ''' <summary>
        ''' A throwaway instance of t exists only to obtain a fresh holder through GetNewBPholder.
        ''' The update and select factories below use the same pattern.
        ''' </summary>
        Public Shared Function GetNewdeletequery(Of t As {New, Bpobject})() As DeleteQuery


            Dim bp As t = Activator.CreateInstance(GetType(t))

            Dim bph As Bpobject.BPHolder = bp.GetNewBPholder

            Return New DeleteQuery(bph)

        End Function
        Public Shared Function GetNewUpdatequery(Of t As {New, Bpobject})() As Updatequery


            Dim bp As t = Activator.CreateInstance(GetType(t))

            Dim bph As Bpobject.BPHolder = bp.GetNewBPholder

            Return New Updatequery(bph)

        End Function
        Public Shared Function GetNewSelectquery(Of t As {New, Bpobject})() As SelectQuery

            Dim bp As t = Activator.CreateInstance(GetType(t))

            Dim bph As Bpobject.BPHolder = bp.GetNewBPholder

            Return New SelectQuery(bph)


        End Function
        ''' <summary>
        ''' With no connection given, opens one through the service, returns Nothing when that
        ''' fails, and disposes the connection once the table is filled. A caller-supplied
        ''' connection is used as is and left open for the caller. GetComand runs here, so all
        ''' numbering and linking happens on each fetch.
        ''' </summary>
        Private Function GetdataTable(srv As IBPSQLService, Optional con As SqlConnection = Nothing) As DataTable

            Dim dt As DataTable

            If con Is Nothing Then

                Dim cif As IConOpen = srv.OpenConnection

                If cif.ConnectedOk Then


                    Dim cmd As SqlCommand = Me.GetComand
                    con = cif.con
                    cmd.Connection = con

                    Using cif.con


                        dt = srv.GetDataTable(cmd, cif.con)

                    End Using

                Else

                    Return Nothing

                End If

            Else

                Dim cmd As SqlCommand = Me.GetComand
                cmd.Connection = con

                dt = srv.GetDataTable(cmd, con)

            End If


            Return dt

        End Function
        ''' <summary>
        ''' Nothing means the connection could not be opened; a query with no rows gives an empty
        ''' dictionary.
        ''' </summary>
        Public Function GetDictFromQuery(Of t As {Bpobject, New})(srv As IBPSQLService, Optional con As SqlConnection = Nothing) As Dictionary(Of Object, t)

            Dim dt As DataTable = Nothing

            dt = GetdataTable(srv, con)

            If dt IsNot Nothing Then

                Return GetObjectDict(Of t)(dt)

            End If

            Return Nothing


        End Function
        Public Function GetListFromQuery(Of t As {Bpobject, New})(srv As IBPSQLService, Optional con As SqlConnection = Nothing) As List(Of t)

            Dim dt As DataTable = Nothing

            dt = GetdataTable(srv, con)

            If dt IsNot Nothing Then

                Return GetObjectList(Of t)(dt)

            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Each row builds a probe object carrying only the row's key. List.Contains, through
        ''' Bpobject.Equals (same type, equal key), decides whether the row starts a new object or
        ''' repeats a listed one. The search is linear, so cost grows with rows times objects. Rows
        ''' repeated by joins fill the object once but still pass through every join, so each repeat
        ''' can add another child. Example: three rows for key 7 give one object whose joins see all
        ''' three rows.
        ''' </summary>
        Public Function GetObjectList(Of t As {Bpobject, New})(dt As DataTable) As List(Of t)


            Dim tobj As t


            Dim l As New List(Of t)


            For Each dr1 In dt.Rows

                Dim dr As DataRow = TryCast(dr1, DataRow)
                ' Read through this node's holder so the key column suffix assigned by
                ' UpdateColumNames is used.
                Dim pk As Object = Me.bph.PrimaryKey.GetPropertyvalue(dr, Nothing)

                tobj = Activator.CreateInstance(Of t)()
                tobj.PrimaryKey = pk

                If l.Contains(tobj) = False Then

                    ' The holder is set before the row is applied, so the object keeps the root
                    ' node's holder rather than creating its own.
                    tobj.SetQueryPropHolder(Me.bph)
                    tobj.SetDataRow(dr, Me.bph)
                    l.Add(tobj)

                Else
                    tobj = l(l.IndexOf(tobj))
                End If


                For Each join As BPJoin In _Joins.lst

                    join.AddObjects(dr, tobj)


                Next

            Next

            Return l

        End Function

        ''' <summary>
        ''' Same walk, keyed directly by primary key; the object's own key is filled by SetDataRow
        ''' through the holder's PrimaryKey prop. Every row needs a key value, since a Dictionary
        ''' does not accept Nothing as a key.
        ''' </summary>
        Public Function GetObjectDict(Of t As {Bpobject, New})(dt As DataTable) As Dictionary(Of Object, t)

            Dim tobj As t

            Dim d As Dictionary(Of Object, t)

            d = New Dictionary(Of Object, t)

            For Each dr In dt.Rows


                Dim pk As Object = Me.bph.PrimaryKey.GetPropertyvalue(dr, Nothing)

                If d.ContainsKey(pk) = False Then

                    tobj = Activator.CreateInstance(Of t)()


                    tobj.SetQueryPropHolder(Me.bph)

                    tobj.SetDataRow(dr, Me.bph)

                    d.Add(pk, tobj)

                Else

                    tobj = d(pk)


                End If

                For Each join As BPJoin In _Joins.lst

                    join.AddObjects(dr, tobj)


                Next

            Next

            Return d


        End Function
        ''' <summary>
        ''' Alias used for this node's table in every clause, e.g. Epr0 for the root and Epr2 for
        ''' the second join in depth-first order.
        ''' </summary>
        Friend ReadOnly Property Alais As String
            Get
                Return "Epr" + _index.ToString
            End Get
        End Property
        ''' <summary>
        ''' Orders of this node only. Addorderstrings gathers the orders of all nodes and sorts them
        ''' together.
        ''' </summary>
        Friend _Lstorders As New List(Of Orderh)
        Private _TOP As Long
        ''' <summary>
        ''' 0 means no TOP clause; any other value is written as TOP n right after Select.
        ''' </summary>
        Public Property TOP As Long
            Get
                Return _TOP
            End Get
            Set(value As Long)
                _TOP = value
            End Set
        End Property

        ''' <summary>
        ''' Index fixes the position among all ORDER BY terms of the tree, and -1 lets Updateorders
        ''' number it. Example: Ascending(A) then Descending(B, Index:=0) gives A index 1 and B
        ''' index 0, so the clause lists B desc first, then A.
        ''' </summary>
        Public Function OrderAscending(prop As BuilderProp, Optional Index As Integer = -1)

            _Lstorders.Add(New Orderh(Index, bph(prop.ToString), True, Me))

            Return Me

        End Function

        Public Function OrderDescending(prop As BuilderProp, Optional Index As Integer = -1)

            _Lstorders.Add(New Orderh(Index, bph(prop.ToString), False, Me))

            Return Me

        End Function

        ''' <summary>
        ''' Raw SQL text appended as written, with no parameter. isor writes or instead of and
        ''' before it; the first condition of the tree ignores isor.
        ''' </summary>
        Public Function Where(wherestr As String, Optional isor As Boolean = False)

            _wher.Add(New Whers.Whereholder(_wher, wherestr, isor))
            Return Me

        End Function

        Public Function Where(bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False)

            Dim whph As New Whers.Whereholder(_wher, bph(bp.ToString), wherobj, isor, Whers.WhereOperator.Equals)

            _wher.Add(whph)


            Return Me

        End Function
        ''' <summary>
        ''' As with the other comparisons below, a Nothing value turns this into is not null instead
        ''' of a comparison with a parameter.
        ''' </summary>
        Public Function WhereNotEqual(bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False)

            Dim whph As New Whers.Whereholder(_wher, bph(bp.ToString), wherobj, isor, Whers.WhereOperator.NotEqual)

            _wher.Add(whph)


            Return Me

        End Function

        Public Function WhereGreaterThan(bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False)

            Dim whph As New Whers.Whereholder(_wher, bph(bp.ToString), wherobj, isor, Whers.WhereOperator.GeaterThan)

            _wher.Add(whph)


            Return Me

        End Function

        Public Function WhereLessThan(bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False)

            Dim whph As New Whers.Whereholder(_wher, bph(bp.ToString), wherobj, isor, Whers.WhereOperator.LessThan)

            _wher.Add(whph)


            Return Me

        End Function

        Public Function WhereLessorEqual(bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False)

            Dim whph As New Whers.Whereholder(_wher, bph(bp.ToString), wherobj, isor, Whers.WhereOperator.LessthaorEqualTo)

            _wher.Add(whph)


            Return Me

        End Function

        Public Function WhereGreaterOrEqual(bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False)

            Dim whph As New Whers.Whereholder(_wher, bph(bp.ToString), wherobj, isor, Whers.WhereOperator.GreaterThanOrEqualTo)

            _wher.Add(whph)


            Return Me

        End Function

        Public Function Wherein(bp As BuilderProp, wherobj As IList, Optional isor As Boolean = False, Optional isnotIn As Boolean = False)

            Dim whinh As New Whers.WhereIn(_wher, bph(bp.ToString), wherobj, isor, isnotIn)

            _wher.Add(whinh)


            Return Me

        End Function

        ''' <summary>
        ''' ParamArray form. The values array serves as the list, always joined with and and never
        ''' negated.
        ''' </summary>
        Public Function Wherein(bp As BuilderProp, ParamArray wherobj() As Object)

            Dim whinh As New Whers.WhereIn(_wher, bph(bp.ToString), wherobj, False, False)

            _wher.Add(whinh)

            Return Me

        End Function

        ''' <summary>
        ''' Resolves the reference prop in this node's holder and returns the new join, so nested
        ''' joins and conditions for the related table chain on the result. The inner join drops
        ''' parent rows without a match; OuterJoin keeps them, and AddObjects then finds no related
        ''' key.
        ''' </summary>
        Public Function InnerJoin(pp As ParentProp) As BPJoin


            Dim prop As BuilderProp = bph(pp.ToString)
            Dim newjoin As New BPJoin(True, prop, Me)

            _Joins.lst.Add(newjoin)

            Return newjoin
        End Function

        Public Function OuterJoin(pp As ParentProp) As BPJoin


            Dim prop As BuilderProp = bph(pp.ToString)
            Dim newjoin As New BPJoin(False, prop, Me)

            _Joins.lst.Add(newjoin)

            Return newjoin
        End Function

        ''' <summary>
        ''' Depth-first pre-order numbering: a node takes the current value, then its joins follow.
        ''' Example: a root with joins A (which has join C) and B gives root 0, A 1, C 2, B 3.
        ''' </summary>
        Friend Sub SetJoinIndexes(ByRef index As Integer)

            _index = index

            index += 1

            For Each jn In _Joins.lst

                jn.SetJoinIndexes(index)

            Next

        End Sub

        ''' <summary>
        ''' Builds the column-name map from scratch. Each node, in the same depth-first order as the
        ''' select list, claims suffixes for its columns, and DrIndexObject turns repeats of a name
        ''' into Id, Id1, Id2 for successive tables.
        ''' </summary>
        Public Function UpdateColumNames(dictio As Dictionary(Of String, DrIndexObject)) As Dictionary(Of String, DrIndexObject)

            If dictio Is Nothing Then
                dictio = New Dictionary(Of String, DrIndexObject)
            End If

            bph.UpdateColumNames(dictio, _index)

            For Each jn In _Joins.lst

                jn.UpdateColumNames(dictio)

            Next

        End Function

        ''' <summary>
        ''' Join node: the query state of the related type plus the ParentProp that links it to
        ''' Queryparent.
        ''' </summary>
        Public Class BPJoin

            Inherits BPQuery

            Friend IsInner As Boolean = True
            Friend parentProp As ParentProp
            Sub New(bInner As Boolean, pprop As ParentProp, parent As BPQuery)
                MyBase.New()

                Queryparent = parent
                Me.IsInner = bInner
                Me.parentProp = pprop
                ' Binding the prop to the parent node's owner object settles its source column
                ' before any SQL is built.
                pprop.SetparentObject(parent.bph.GetaParentObject)
                ' The join works on the holder of the related type (the property's type or its
                ' last generic argument). Its columns, row suffixes and created objects therefore
                ' belong to that type.
                Me.bph = pprop.PropertyObject.PropHolder


            End Sub

            ''' <summary>
            ''' Lets a collection prop find its back-reference on the child holder, then repeats
            ''' this for the whole subtree.
            ''' </summary>
            Protected Overrides Sub UpdateLinkedProps()

                parentProp.SetLinkedProp(bph.Getdict())

                For Each j In _Joins.lst

                    j.UpdateLinkedProps()


                Next


            End Sub
            ''' <summary>
            ''' Called for every row, repeats included. Nested joins run only when this level
            ''' produced or found an object, and they attach to that object.
            ''' </summary>
            Friend Overridable Sub AddObjects(Drow As DataRow, Createdbpparent As Bpobject)

                Dim obj As Bpobject = parentProp.AddSetObjectfromDataRow(Drow, Createdbpparent, bph)

                If obj IsNot Nothing Then

                    For Each j In _Joins.lst

                        j.AddObjects(Drow, obj)


                    Next

                End If


            End Sub

        End Class
        Protected Class Joins
            Protected parent As BPQuery
            Sub New(parent As BPQuery)
                Me.parent = parent
            End Sub

            Public lst As New List(Of BPJoin)

        End Class

        '***************************************************************************************************************************************************
        '****************************************   Wher Classes
        '************************************************************************************************************************************************
        Friend Class Whers

            Private parentJoin As BPQuery

            Sub New(parent As BPQuery)
                Me.parentJoin = parent
            End Sub

            ''' <summary>
            ''' Conditions in the order added. UpdateWhereIndexes gives each one a distinct index
            ''' across the whole tree, starting at 1.
            ''' </summary>
            Friend lst As New List(Of WhereBase)
            '--------------------------------------------------------------------------------------------------------------------------------

            Friend Enum WhereOperator
                Equals = 1
                NotEqual = 2
                GeaterThan = 3
                LessThan = 4
                GreaterThanOrEqualTo = 5
                LessthaorEqualTo = 6

            End Enum
            ''' <summary>
            ''' A single comparison or a raw text condition; wopertor picks the operator that
            ''' BuilderProp.AddToWhereString writes.
            ''' </summary>
            Friend Class Whereholder
                Inherits WhereBase

                Friend wopertor As WhereOperator

                Public Sub New(parent As Whers, bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False, Optional wopertor As WhereOperator = WhereOperator.Equals)
                    MyBase.New(parent, bp, wherobj, isor)


                    Me.wopertor = wopertor


                End Sub

                Public Sub New(parent As Whers, WhereStr As String, Optional isor As Boolean = False)

                    MyBase.New(parent, WhereStr, isor)


                End Sub

            End Class

            Friend Sub Add(wh As Whers.WhereBase)

                lst.Add(wh)

            End Sub

            Public Sub AddtoCommand(cmd As SqlCommand)

                Dim wherstr As String = ""

                For Each whholder In lst

                    If whholder.GetType Is GetType(Whereholder) Then

                        whholder.bp.AddWhereParameter(cmd, whholder)

                    Else

                        whholder.bp.AddWhereInString(whholder, parentJoin, wherstr)

                        whholder.bp.AddWhereParameter(cmd, whholder)

                    End If


                Next

                cmd.CommandText += " " + wherstr

            End Sub

            ''' <summary>
            ''' wherobj holds the IList of values; WhereList exposes it to the string and parameter
            ''' builders.
            ''' </summary>
            Friend Class WhereIn
                Inherits Whers.WhereBase
                Friend isnotIn As Boolean

                Public Sub New(parent As Whers, bp As BuilderProp, wherobj As IList, Optional isor As Boolean = False, Optional isnotIn As Boolean = False)
                    MyBase.New(parent, bp, wherobj, isor)
                    Me.isnotIn = isnotIn

                End Sub

                Friend ReadOnly Property WhereList As IList
                    Get
                        Return wherobj


                    End Get


                End Property


                Public Overrides Sub AddToWhereString(ByRef str As String)

                    bp.AddWhereInString(Me, parent.parentJoin, str)
                End Sub

            End Class


            ''' <summary>
            ''' bp and wherobj are set for prop conditions, WhereStr for raw text. index is assigned
            ''' by UpdateWhereIndex and becomes part of the parameter name.
            ''' </summary>
            Friend Class WhereBase
                Friend index As Integer
                Friend parent As Whers
                Friend bp As BuilderProp
                Friend wherobj As Object
                Friend isor As Boolean

                Friend WhereStr As String = ""
                Public Sub New(parent As Whers, WhereStr As String, Optional isor As Boolean = False)


                    Me.parent = parent
                    Me.WhereStr = WhereStr
                    Me.isor = isor

                End Sub

                Public Sub New(parent As Whers, bp As BuilderProp, wherobj As Object, Optional isor As Boolean = False)


                    Me.parent = parent
                    Me.bp = bp
                    Me.wherobj = wherobj
                    Me.isor = isor

                End Sub

                ''' <summary>
                ''' Pre-increment, so the first condition of the tree gets 1.
                ''' </summary>
                Friend Sub UpdateWhereIndex(ByRef index As Integer)
                    index += 1

                    Me.index = index

                End Sub

                ''' <summary>
                ''' Raw text conditions are joined here. Prop conditions delegate to the prop so it
                ''' can add the alias, operator and parameter.
                ''' </summary>
                Public Overridable Sub AddToWhereString(ByRef str As String)

                    If bp IsNot Nothing Then

                        bp.AddToWhereString(Me, parent.parentJoin, str)

                    Else
                        If str <> "" Then

                            If isor Then

                                str += " or "
                            Else

                                str += " and "
                            End If

                        End If

                        str += " " + WhereStr

                    End If

                End Sub


            End Class

        End Class

        ''' <summary>
        ''' One ORDER BY term; sorting compares Index only.
        ''' </summary>
        Friend Class Orderh
            Implements IComparable(Of Orderh)



            Friend Index As Integer = -1
            Friend bp As BuilderProp
            Friend Isascending As Boolean
            Friend parent As BPQuery

            Public Sub New(idx As Integer, bp As BuilderProp, Isascending As Boolean, parent As BPQuery)

                Index = idx
                Me.bp = bp
                Me.Isascending = Isascending
                Me.parent = parent

            End Sub

            ''' <summary>
            ''' Only automatic orders (-1) take the next counter value; explicit indexes stay as
            ''' given.
            ''' </summary>
            Friend Sub UpdateIndex(ByRef idx As Integer)

                If Index = -1 Then

                    idx += 1

                    Index = idx

                End If


            End Sub
            ''' <summary>
            ''' Ascending by Index. Equal indexes compare as equal, and List.Sort does not keep
            ''' their insertion order.
            ''' </summary>
            Public Function CompareTo(other As Orderh) As Integer Implements IComparable(Of Orderh).CompareTo

                If Index > other.Index Then Return 1
                If Index = other.Index Then Return 0

                Return -1


            End Function
        End Class 'Orderh
        '---------------------------------------------------------------------------------------------------------------------------------------'
        Protected Sub Updateorders(ByRef index As Integer)
            ' Root orders are numbered before those of joins, depth-first, all sharing one
            ' counter.
            For Each ordh In _Lstorders

                ordh.UpdateIndex(index)
            Next

            'loopjoins
            For Each jn In _Joins.lst

                jn.Updateorders(index)

            Next

        End Sub
        ''' <summary>
        ''' One counter runs across the whole tree, so each condition gets a distinct index.
        ''' Updatequery continues the same counter for its Set parameters.
        ''' </summary>
        Protected Sub UpdateWhereIndexes(ByRef index As Integer)

            For Each whh In _wher.lst

                whh.UpdateWhereIndex(index)
            Next

            For Each join As BPJoin In _Joins.lst

                join.UpdateWhereIndexes(index)

            Next

        End Sub
        ''' <summary>
        ''' The order of steps matters. Join indexes must exist before aliases and column suffixes
        ''' are used, and where and order indexes before parameter names are formed.
        ''' UpdateColumNames must run before any DrColumnName is read, and linked props must be
        ''' wired before rows are turned into objects. Result shape: Select TOP n Epr0.*,Epr1.* From
        ''' T0 as Epr0 INNER JOIN T1 as Epr1 on Epr1.S = Epr0.T Where ... Order by ...
        ''' </summary>
        Public Overridable Function GetComand() As SqlCommand

            Dim cmd As New SqlCommand

            Dim i As Integer = 0
            SetJoinIndexes(i)

            i = 0

            UpdateWhereIndexes(i)
            i = 0

            Updateorders(i)


            UpdateColumNames(Nothing)

            UpdateLinkedProps()

            Dim selstr As String = "Select "

            If Me.TOP <> 0 Then

                selstr += "TOP " + Me.TOP.ToString + " "

            End If

            AddSelects(selstr)

            AddJoinStrings(selstr)

            Dim Wherestr As String = ""

            Wherestr = AddWherestrings(Wherestr)

            If Wherestr <> "" Then

                selstr += " Where " + Wherestr

            End If

            Dim strorderby As String = ""
            Addorderstrings(strorderby)

            selstr += strorderby

            cmd.CommandText = selstr

            AddWhereParameters(cmd)

            Return cmd

        End Function
        ''' <summary>
        ''' Selects every column of each table, so the result row repeats column names shared by
        ''' several tables. The suffixes from UpdateColumNames tell those repeats apart.
        ''' </summary>
        Public Function AddSelects(ByRef str As String) As String

            If _index = 0 Then

                str += Alais + ".*"

            Else
                str += "," + Alais + ".*"


            End If

            For Each join As BPJoin In _Joins.lst

                join.AddSelects(str)

            Next


            Return str


        End Function

        ''' <summary>
        ''' The root writes From Table as Epr0. Each join writes its join type, table alias and ON
        ''' clause, then recurses, so joins appear in the same depth-first order as their aliases.
        ''' </summary>
        Public Function AddJoinStrings(ByRef str As String) As String

            Dim bj As BPJoin = TryCast(Me, BPJoin)

            If bj Is Nothing Then

                str += " From "

                bph.AddNameAlias(str, Me)

            Else
                bj.parentProp.AddJoinType(str, bj)
                bj.parentProp.AddNameAlias(str, bj)
                bj.parentProp.AddJoinToSql(str, bj)

            End If


            For Each join As BPJoin In _Joins.lst



                join.AddJoinStrings(str)

            Next

            Return str


        End Function

        ''' <summary>
        ''' Adds parameters for the prop conditions of every node; raw text conditions have none. A
        ''' Nothing value still yields a DBNull parameter, which the is null text does not use.
        ''' </summary>
        Protected Sub AddWhereParameters(cmd As SqlCommand)

            For Each whereh In _wher.lst

                If whereh.bp IsNot Nothing Then
                    whereh.bp.AddWhereParameter(cmd, whereh)
                End If

            Next

            For Each jn In _Joins.lst

                jn.AddWhereParameters(cmd)

            Next


        End Sub

        ''' <summary>
        ''' Collects this node's orders, then those of its joins depth-first, into one list.
        ''' </summary>
        Friend Function AddToOrderList(lst As List(Of Orderh)) As List(Of Orderh)

            If lst Is Nothing Then
                lst = New List(Of Orderh)

            End If


            Dim Oder As Orderh

            For Each Oder In _Lstorders
                lst.Add(Oder)
            Next


            For Each bpjoin In _Joins.lst

                lst = bpjoin.AddToOrderList(lst)

            Next


            Return lst

        End Function


        ''' <summary>
        ''' Sorted by Index and written comma-separated; the first term adds the Order by prefix.
        ''' Example: two orders give ' Order by Epr0.Name , Epr1.Date desc '.
        ''' </summary>
        Protected Sub Addorderstrings(ByRef ordstr As String)

            Dim lst As List(Of Orderh) = AddToOrderList(Nothing)

            If lst IsNot Nothing AndAlso lst.Count Then

                lst.Sort()

                Dim i As Integer = 0

                For Each Oder In lst

                    If i > 0 Then

                        ordstr += " , "

                    End If
                    Oder.bp.AddOrderString(ordstr, Oder, Oder.parent)

                    i += 1
                Next

            End If


        End Sub
        ''' <summary>
        ''' The root has no link of its own; it only passes the call on to its joins.
        ''' </summary>
        Protected Overridable Sub UpdateLinkedProps()

            For Each jn In _Joins.lst

                jn.UpdateLinkedProps()

            Next

        End Sub
        Protected Function AddWherestrings(ByRef wstr As String) As String

            For Each whh In _wher.lst

                whh.AddToWhereString(wstr)

            Next

            For Each join As BPJoin In _Joins.lst

                join.AddWherestrings(wstr)

            Next

            Return wstr

        End Function

    End Class
    ''' <summary>
    ''' Plain select, built by the base GetComand.
    ''' </summary>
    Public Class SelectQuery
        Inherits BPQuery

        Public Sub New(bph As BPHolder)

            MyBase.New(bph)

        End Sub

    End Class

End Class
End Namespace
