' Builds and caches, per database class, a map from property name to PDWrap. The map is driven by
' a nested type named lProp, whose fields name the properties to map. TWMHolder keys its cache by
' Type, packs each call's arguments into an ActionObject and runs it through PerformAction while
' holding a lock on itself. It hands back clones, so callers get their own dictionary and PDWrap
' copies. TypewithMembers uses its map to compare plain values and to copy values between objects.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Linq
Imports CR
Imports CR.Sync


Public Class TWMHolder
   ''' <summary>
   ''' One shape carries the arguments of every holder call and brings serror back out, because
   ''' PerformAction takes a single object.
   ''' </summary>
   Private Class ActionObject
      Public stype As Type, objsource As SqlObject, Targetobj As SqlObject,serror As String ="",prop As String
      Public buildprop As Boolean=true,subType As Type
      Public Sub New(stype As Type)
            Me.stype = stype
        End Sub
        Public Sub New(objsource As SqlObject)
            Me.objsource = objsource
        End Sub
        Public Sub New(stype As Type,prop As String)
            Me.stype = stype
            Me.prop=prop
        End Sub
        Public Sub New(objsource As SqlObject, targetobj As SqlObject)
            Me.objsource = objsource
            Me.Targetobj = targetobj
        End Sub
        Public Sub New(stype As Type, buildprop As Boolean)
            Me.New(stype)
            Me.buildprop = buildprop
        End Sub
        Public Sub New(objsource As SqlObject, targetobj As SqlObject,serror as string)
            Me.objsource = objsource
            Me.Targetobj = targetobj
            Me.serror=serror
        End Sub
    End Class
    Private Enum Funcs
        GetTypeWrapper = 1
        GetPDW = 2
        CompareDBPlainProperties = 3
        DBCopyToTarget = 4
        CheckProperties = 5
        GetTypeWrapperFromType = 6
    End Enum
    ''' <summary>
    ''' lGetTypewrapper is called only from here, so _dict is read and filled only while the holder
    ''' is locked.
    ''' </summary>
    Private Function PerformAction(func As Funcs, ao As ActionObject) As Object
        SyncLock Me
            With ao
                Select Case func
                    Case Funcs.DBCopyToTarget
                        Dim tdw As TypewithMembers = lGetTypewrapper(.objsource.GetTypeLookup, True)
                        Dim trgtDBM As TypewithMembers = Nothing
                        If tdw IsNot Nothing Then
                            ' When source and target types differ, the target's own wrapper
                            ' supplies the descriptors, so values are matched by property name.
                            If (.Targetobj.GetTypeLookup IsNot .objsource.GetTypeLookup) Then
                                trgtDBM = lGetTypewrapper(.Targetobj.GetTypeLookup, True)
                            End If
                            Return tdw.DBCopyToTarget(.objsource, .Targetobj, trgtDBM)
                        End If
                    Case Funcs.CheckProperties
                        ' Builds the wrapper without properties, then runs BuildAllProps in string
                        ' mode, so missing properties come back as text instead of an exception.
                        Return lGetTypewrapper(.stype, False).BuildAllProps(.stype, True)
                    Case Funcs.CompareDBPlainProperties
                        Dim tdw As TypewithMembers = lGetTypewrapper(.objsource.GetTypeLookup, True)
                        If tdw Is Nothing Then
                            .serror = "Cannot find Class Info"
                            Return False
                        End If

                        Return tdw.CompareDBPlainProperties(ao.objsource, .Targetobj, .serror)
                    Case Funcs.GetPDW
                        ' An unknown property name raises KeyNotFoundException from the
                        ' dictionary.
                        Return lGetTypewrapper(.stype, True).Dict(.prop).CloneMe
                    Case Funcs.GetTypeWrapper
                        Return lGetTypewrapper(.stype, .buildprop)
                    Case Funcs.GetTypeWrapperFromType
                        Dim atw As TypewithMembers
                        ' The explicit subType is used only when stype is not yet cached; an
                        ' existing entry is returned regardless of subType.
                        If Not _dict.ContainsKey(.stype) Then

                            atw = New TypewithMembers(.stype, .subType, .buildprop)
                            _dict.Add(.stype, atw)
                        Else
                            atw = _dict(.stype)
                        End If
                        Return atw.CloneMe

                End Select
            End With
        End SyncLock
    End Function
    Public Shared ReadOnly Property Inst As TWMHolder
        Get
                If Not _inst Is Nothing Then
                    Return _inst
                Else
                    _inst = New TWMHolder
                    Return _inst
                End If
            End Get
        End Property
    Private Shared _inst As New TWMHolder
    Private _dict As New Dictionary(Of Type, TypewithMembers)
    Private Const LPROP As String = "lProp"
    Private lstInit As New List(Of String)
    ''' <summary>
    ''' Matches assemblies by prefix, so Data matches both Data and DataTools. A built wrapper is
    ''' cached for each type IsDbClass accepts, and the recorded prefix makes a repeat call do
    ''' nothing. This lock is separate from the holder lock taken inside GetTypeWrapper.
    ''' </summary>
    Public Sub InitNamespace(name As String)
        SyncLock lstInit
        If Not lstInit.Contains(name) Then
            For Each asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If asm.FullName.StartsWith(name) Then
                    For Each sType As Type In asm.GetTypes()
                        If TypewithMembers.IsDbClass(asm, sType) Then
                            GetTypeWrapper(sType, True)
                        End If
                    Next
                End If
            Next
            lstInit.Add(name)
        End If
        End SyncLock
    End Sub
    Public Function GetTypeWrapper(stype As Type, Optional buildprop As Boolean = True) As TypewithMembers
        Return PerformAction(Funcs.GetTypeWrapper, New ActionObject(stype, buildprop))
    End Function
    Public Function GetPDW(stype As Type,prop As string) As PDWrap
        Return PerformAction(Funcs.GetPDW, New ActionObject(stype,prop))
    End Function
    ''' <summary>
    ''' The action object holds serror as a plain field, so its final value is copied back into the
    ''' ByRef argument afterwards.
    ''' </summary>
    Public Function CompareDBPlainProperties(objSource As SqlObject, objtarget As SqlObject, ByRef serror As String) As Boolean
        Dim aao As new ActionObject(objSource, objtarget, serror)
        CompareDBPlainProperties = PerformAction(Funcs.CompareDBPlainProperties, aao)
        serror = aao.serror
    End Function
    Public Function DBCopyToTarget(objsource As SqlObject, Targetobj As SqlObject) As SqlObject
        Return PerformAction(Funcs.DBCopyToTarget, New ActionObject(objsource, Targetobj))
    End Function
    ''' <summary>
    ''' The new object has the source's runtime type, so only the source wrapper is used for the
    ''' copy. That type needs a public parameterless constructor.
    ''' </summary>
    Public Function DBCloneobject(objsource As SqlObject) As SqlObject
        Dim tr As SqlObject = CType(Activator.CreateInstance(objsource.GetType), SqlObject)
        Return DBCopyToTarget(objsource, tr)
    End Function
    Public Function CheckProperties(stype As Type) As String
        Return PerformAction(Funcs.CheckProperties, New ActionObject(stype))
    End Function
    Public Function GetTypeWrapper(stype As Type,subtype As type, Optional buildprop As Boolean = True) As TypewithMembers
        Dim aao As New ActionObject(stype,buildprop)
        aao.subType = subtype
        Return PerformAction(Funcs.GetTypeWrapperFromType, aao)

    End Function
    ''' <summary>
    ''' buildprop matters only when the type is first cached; later calls clone whatever entry
    ''' exists. The constructor throws when no lProp type is found, so nothing is cached for such a
    ''' type.
    ''' </summary>
    Private Function lGetTypewrapper(stype As Type, Optional buildprop As Boolean = True) As TypewithMembers
        If Not _dict.ContainsKey(stype) Then
            Dim tw As New TypewithMembers(stype, LPROP, buildprop)
            _dict.Add(stype, tw)
            Return tw.CloneMe
        End If
        Return _dict(stype).CloneMe

    End Function
End Class
Public Class TypewithMembers
    Implements SyncArray(Of MemberInfo).IAction
    Private Class ActionObject
        Public props As PropertyDescriptorCollection, Buildstring As String, stype As Type, Str As String = ""
        Public Sub New(buildstring As String, stype As Type)
            Me.Buildstring = buildstring
            Me.stype = stype
            props = TypeDescriptor.GetProperties(stype)
        End Sub
        Public Sub New(props As PropertyDescriptorCollection, buildstring As String, stype As Type, str As String)
            Me.props = props
            Me.Buildstring = buildstring
            Me.stype = stype
            Me.Str = str
        End Sub
    End Class
    Public Shared Function IsDbClass(assembly As Reflection.Assembly, stype As Type) As Boolean
        Return Not getSubType(assembly, stype, LPROP) Is Nothing

    End Function
    Private Shared Function getSubType(assembly As Reflection.Assembly, stype As Type, membertypeName As String) As Type
        ' Reflection names nested types Outer+Inner, so for a class Shop.Order this asks for
        ' Shop.Order+lProp.
        Dim asubtype As Type = If(assembly Is Nothing, Nothing, assembly.GetType(stype.FullName & "+" & membertypeName))
        If asubtype Is Nothing Then
            For Each atype As Type In assembly.GetTypes()
                If Not atype.IsSubclassOf(stype) Then Continue For
                If atype.BaseType.Name = "PropListBase" Then

                    Return asubtype
                End If
            Next
        End If
        Return asubtype
    End Function
    Public Shared Function IsDbClass(stype As Type) As Boolean
        Return Not getSubType(System.Reflection.Assembly.GetAssembly(stype), stype, LPROP) Is Nothing
    End Function
    Public Sub New()

    End Sub
    Friend Dict As New Dictionary(Of String, PDWrap)
    Protected _stype As Type
    Private Class nonsyncarr
        Inherits SyncArray(Of MemberInfo)
        ''' <summary>
        ''' Lets a cloned TypewithMembers reuse the member list without calling GetMembers again.
        ''' </summary>
        Public Function Cloneme() As nonsyncarr
            Dim aret As New nonsyncarr
            aret._internalValues = _internalValues
            Return aret
        End Function
    End Class
    Private misyncarr As New nonsyncarr
    Private Const LPROP As String = "lProp"
    Public Sub New(stype As Type, subtype As Type, Optional BuildProps As Boolean = True)
        If subtype Is Nothing Then
            Throw New Exception("Cannot find PropListBase sub type of " & stype.Name)
        Else
            misyncarr.setArray(subtype.GetMembers)
            If BuildProps Then
                BuildAllProps(stype, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks for the member type in stype's own assembly. With BuildProps False, Dict stays empty
    ''' until BuildAllProps is called.
    ''' </summary>
    Public Sub New(stype As Type, membertypeName As String, Optional BuildProps As Boolean = True)
        _stype = stype
        Dim asubtype As Type = getSubType(System.Reflection.Assembly.GetAssembly(stype), stype, membertypeName)
        If asubtype Is Nothing Then
            Throw New Exception("Cannot find PropListBase sub type of " & stype.Name)
        Else
            misyncarr.setArray(asubtype.GetMembers)
            If BuildProps Then
                BuildAllProps(stype, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns an empty string without touching Dict when the member list is empty. Otherwise it
    ''' hands itself and ao to misyncarr.actionitems, and the resulting ActionItem calls fill Dict
    ''' and, in string mode, ao.Str.
    ''' </summary>
    Public Function BuildAllProps(stype As Type, Optional Buildstring As Boolean = False) As String
        Dim ao As New ActionObject(Buildstring, stype)
        If misyncarr.IsEmpty Then
            Return ""
        End If
        misyncarr.actionitems(Me, ao)
        Return ao.Str
    End Function

    ''' <summary>
    ''' Compares only plain entries, with late-bound &lt;&gt;. The first mismatch ends the check and
    ''' is reported, e.g. Amount source 5 target 6. An empty dictionary fails rather than passing.
    ''' </summary>
    Public Function CompareDBPlainProperties(objSource As SqlObject, objtarget As SqlObject, ByRef serror As String) As Boolean
        If Dict.Count = 0 Then
            serror = "cannot find class datbase property members"
            Return False
        End If
        For Each pd As PDWrap In Dict.Values
            If pd.ptyp = Ptypes.plain Then
                Dim sourceval As Object = pd.PD.GetValue(objSource)
                Dim targetval As Object = pd.PD.GetValue(objtarget)
                If sourceval <> targetval Then
                    serror = pd.PD.Name & " source " & Convert.ToString(sourceval) & " target " & Convert.ToString(targetval)
                    Return False
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Copies every entry, not only plain ones. When tw is given, each value goes through tw's
    ''' descriptor of the same name, and names tw lacks are skipped. Otherwise the source's own
    ''' descriptors are applied to cloneobj.
    ''' </summary>
    Public Function DBCopyToTarget(objsource As SqlObject, cloneobj As SqlObject, Optional tw As TypewithMembers = Nothing) As SqlObject
        For Each pd As PDWrap In Dict.Values
            Dim val As Object = pd.PD.GetValue(objsource)
            If tw Is Nothing Then
                pd.PD.SetValue(cloneobj, val)
            ElseIf tw.Dict.ContainsKey(pd.PD.Name) Then
                tw.Dict.Item(pd.PD.Name).PD.SetValue(cloneobj, val)
            End If
        Next
        Return cloneobj
    End Function

    ''' <summary>
    ''' Only fields of the lProp type count, and names already in Dict are skipped, so repeated
    ''' walks add nothing twice. Each field needs a same-named property on the outer type. For a
    ''' field Amount missing on Order, string mode appends Order property Not found Amount plus a
    ''' line break; otherwise this throws.
    ''' </summary>
    Public Sub ActionItem(mi As System.Reflection.MemberInfo, actionobj As Object) Implements SyncArray(Of MemberInfo).IAction.ActionItem
        Dim ao As ActionObject = CType(actionobj, ActionObject)
        With ao
            If (mi.MemberType = MemberTypes.Field) Then
                If Not Dict.ContainsKey(mi.Name) Then
                    Dim pdw As PDWrap
                    Dim pd As PropertyDescriptor = .props.Item(mi.Name)
                    If Not (pd Is Nothing) Then
                        pdw = PDWrap.GetNewPDWrap(pd)
                        Dict.Add(mi.Name, pdw)

                    ElseIf .Buildstring Then
                        .Str &= .stype.Name & " property Not found " & mi.Name & vbCrLf
                    Else
                        Throw New Exception(.stype.Name & " property Not found " & mi.Name)
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Cloning each PDWrap keeps changes to a caller's wrappers, such as to JC, out of the cached
    ''' entry.
    ''' </summary>
    Public Function CloneMe() As TypewithMembers
        Dim aret As New TypewithMembers
        For Each s As String In Dict.Keys
            aret.Dict.Add(s, Dict(s).CloneMe)
        Next
        aret._stype = _stype
        aret.misyncarr = misyncarr.Cloneme
        Return aret
    End Function
End Class
