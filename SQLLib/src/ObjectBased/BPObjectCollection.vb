' Fills one-to-many collection properties while query rows are turned into objects. DictProp keeps
' a map for each parent key, from child key to child, so a child repeated across joined rows is
' created once and then reused. ListProp uses the same tracking but stores the children in a list
' property. For each row, BPJoin.AddObjects calls AddSetObjectfromDataRow with the parent it
' already built. The first child of a parent creates the collection and assigns it to the parent;
' later children are appended. SetLinkedProp must run first, through UpdateLinkedProps while
' GetComand builds the command, so each new child can be pointed back at its parent.
Imports System.ComponentModel.DataAnnotations
Imports System.Data.SqlClient
Imports CR

Namespace ObjectBased
Partial Public Class Bpobject

    ''' <summary>
    ''' A collection property holding the children that reference this object. _childrenByParentKey maps parent key
    ''' to child key to child, so each child is added once per parent however many rows repeat it.
    ''' </summary>
    Public Class DictProp
        Inherits ParentProp
        ''' <summary>
        ''' Outer key is the parent's PrimaryKey and inner key the child's. The map lives on this
        ''' prop instance and is only added to here, so it spans every row and every parent this
        ''' prop has processed.
        ''' </summary>
        Protected _childrenByParentKey As Dictionary(Of Object, System.Collections.IDictionary)
        Sub New(prop As String)
            MyBase.New(prop)
            _childrenByParentKey = New Dictionary(Of Object, System.Collections.IDictionary)
        End Sub
        Sub New(prop As String, sourcecol As String, targetecol As String)
            MyBase.New(prop, sourcecol, targetecol)
            _childrenByParentKey = New Dictionary(Of Object, System.Collections.IDictionary)
        End Sub
        ''' <summary>
        ''' The child type's reference back to the parent, found by SetLinkedProp. It stays Nothing
        ''' when no match exists, and then children get no back-reference.
        ''' </summary>
        Protected _LinkedparentProp As ParentProp

        ''' <summary>
        ''' Receives the child holder's props and keeps the first ParentProp whose TargetColumnName
        ''' equals this collection's, i.e. the child-side reference that joins on the same column.
        ''' The TryCast lets only ParentProp instances through.
        ''' </summary>
        Public Overrides Sub SetLinkedProp(dict As Dictionary(Of String, BuilderProp))
            'Target Column

            Dim PP As BuilderProp

            For Each obj In dict.Values

                If obj.TargetColumnName = Me.TargetColumnName Then

                    PP = TryCast(obj, ParentProp)

                    If PP IsNot Nothing Then
                        _LinkedparentProp = PP
                        Exit Sub
                    End If

                End If

            Next

        End Sub
        ''' <summary>
        ''' For DictProp the tracking dictionary is itself assigned as the parent's property value.
        ''' Later Adds into _childrenByParentKey therefore show up in the parent's property
        ''' directly.
        ''' </summary>
        Protected Overridable Sub SetNewPropertyDictOrList(propObject As Bpobject, bpparent As Bpobject, dict As System.Collections.IDictionary, pk As Object)

            PD.SetValue(bpparent, dict)

        End Sub

        ''' <summary>
        ''' The tracking dictionary is built from the property's declared type, so that type must be
        ''' an IDictionary with a parameterless constructor.
        ''' </summary>
        Protected Overridable Function GetNewDict() As System.Collections.IDictionary

            Return Activator.CreateInstance(PD.PropertyType)

        End Function
        ''' <summary>
        ''' Empty here because the shared dictionary has already received the child. ListProp
        ''' overrides it to append to its list.
        ''' </summary>
        Protected Overridable Sub AddNewPropObjectDictOrList(propObject As Bpobject, bpparent As Bpobject)


        End Sub
        ''' <summary>
        ''' The owning object's primary key name becomes the source column, so the child table is
        ''' expected to hold a column named like the parent's key. A Nothing owner keeps the
        ''' previous source column.
        ''' </summary>
        Public Overrides Sub SetparentObject(pobj As Bpobject)

            _ParentObject = pobj

            Dim bo As Bpobject = pobj

            If bo IsNot Nothing Then


                _SourceColName = bo.PrimaryKeyName

            Else

                bo = PropertyObject

            End If

        End Sub
        ''' <summary>
        ''' With no source column given, falls back to the owner's key name. ParentObject creates an
        ''' owner from the stored type if none is bound.
        ''' </summary>
        Public Overrides ReadOnly Property SourceColname As String
            Get
                If _SourceColName = "" Then

                    Dim bo As Bpobject = ParentObject

                    If bo IsNot Nothing Then

                        _SourceColName = bo.PrimaryKeyName

                    End If


                End If

                Return _SourceColName

            End Get
        End Property

        ''' <summary>
        ''' Without an explicit target, the ON clause compares the same key name on both sides. For
        ''' example, with owner key OrderId the join reads EprChild.OrderId = EprParent.OrderId.
        ''' </summary>
        Public Overrides ReadOnly Property TargetColumnName As String
            Get
                If _targetColumName Is "" Then

                    Dim bo As Bpobject = ParentObject

                    If bo IsNot Nothing Then
                        _targetColumName = bo.PrimaryKeyName

                    End If


                End If

                Return _targetColumName

            End Get
        End Property
        ''' <summary>
        ''' Fills the new child from this join's row columns and keeps this join's holder on it, so
        ''' the child's props carry this join's row suffixes. It then sets the back-reference to the
        ''' parent if SetLinkedProp found one.
        ''' </summary>
        Protected Overridable Sub SetOtherStuff(Drow As DataRow, CreatedBPParent As Bpobject, bph As BPHolder, CreatedPropobject As Bpobject)

            CreatedPropobject.SetDataRow(Drow, bph)
            CreatedPropobject.SetQueryPropHolder(bph)

            If _LinkedparentProp IsNot Nothing Then
                _LinkedparentProp.SetPropertyvalue(CreatedPropobject, CreatedBPParent)
            End If


        End Sub
        ''' <summary>
        ''' Returns the child for this row, or Nothing when the row has no child key (an outer join
        ''' without a match, or a missing key column); BPJoin.AddObjects then skips nested joins.
        ''' Example: rows (parent 1, child 10), (1, 11), (1, 10) create children 10 and 11 once
        ''' each. The third row returns the existing child 10, so deeper joins still attach to it.
        ''' </summary>
        Friend Overrides Function AddSetObjectfromDataRow(Drow As DataRow, Createdbpparent As Bpobject, bph As BPHolder) As Bpobject
            Dim PropObject As Bpobject = Nothing
            Dim PropObjectPK As Object
            Dim ParentObjectPK As Object = Createdbpparent.PrimaryKey

            PropObjectPK = bph.PrimaryKey.GetPropertyvalue(Drow, Nothing)

            If PropObjectPK IsNot Nothing Then
                If _childrenByParentKey.ContainsKey(ParentObjectPK) Then

                    If _childrenByParentKey(ParentObjectPK).Contains(PropObjectPK) Then

                        PropObject = _childrenByParentKey(ParentObjectPK)(PropObjectPK)

                    Else

                        PropObject = Createdbpparent.GetnewPropObject(_prop, PD.PropertyType)
                        _childrenByParentKey(ParentObjectPK).Add(PropObjectPK, PropObject)
                        AddNewPropObjectDictOrList(PropObject, Createdbpparent)
                        SetOtherStuff(Drow, Createdbpparent, bph, PropObject)


                    End If

                Else
                    ' First child of this parent. The tracking dictionary is registered before the
                    ' collection is handed to the parent, so the next row for the same parent
                    ' takes the branch above.
                    PropObject = Createdbpparent.GetnewPropObject(_prop, PD.PropertyType)

                    Dim dict As System.Collections.IDictionary = GetNewDict()
                    _childrenByParentKey.Add(ParentObjectPK, dict)
                    _childrenByParentKey(ParentObjectPK).Add(PropObjectPK, PropObject)
                    SetNewPropertyDictOrList(PropObject, Createdbpparent, dict, PropObjectPK)

                    SetOtherStuff(Drow, Createdbpparent, bph, PropObject)

                End If

            Else

                PropObjectPK = bph.PrimaryKey.GetPropertyvalue(Drow, Nothing)

            End If

            Return PropObject

        End Function

    End Class 'dictProp

    ''' <summary>
    ''' Collection exposed as a list. The inherited per-parent dictionary only detects repeated
    ''' children; the children themselves go into an IList created from the property type.
    ''' </summary>
    Public Class ListProp
        Inherits DictProp
        Public Sub New(prop As String)
            MyBase.New(prop)

        End Sub
        Public Sub New(prop As String, sourcecol As String, targetecol As String)
            MyBase.New(prop, sourcecol, targetecol)

        End Sub

        ''' <summary>
        ''' Creates a new list of the property's type, assigns it to the parent in place of whatever
        ''' the property held, and adds the first child. The dict argument stays private tracking.
        ''' </summary>
        Protected Overrides Sub SetNewPropertyDictOrList(propObject As Bpobject, bpparent As Bpobject, dict As System.Collections.IDictionary, pk As Object)
            Dim pl As IList = Activator.CreateInstance(PD.PropertyType)
            PD.SetValue(bpparent, pl)

            pl.Add(propObject)
        End Sub

        ''' <summary>
        ''' Appends later children to the list already on the parent. If the property is Nothing at
        ''' that point, the child is tracked but not listed.
        ''' </summary>
        Protected Overrides Sub AddNewPropObjectDictOrList(propObject As Bpobject, bpparent As Bpobject)
            Dim pl As IList = PD.GetValue(bpparent)
            If pl IsNot Nothing Then
                pl.Add(propObject)
            End If

        End Sub

        ''' <summary>
        ''' Private tracking map that is never handed to the parent, so the list property's type
        ''' need not be a dictionary.
        ''' </summary>
        Protected Overrides Function GetNewDict() As System.Collections.IDictionary

            Return New Dictionary(Of Object, Bpobject)

        End Function

    End Class

End Class
End Namespace
