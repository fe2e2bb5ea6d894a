imports System.ComponentModel
imports System.Runtime.CompilerServices
Imports CR.ValidationBase

''' <summary>
''' Attribute carrying a flag plus a table name and primary-key column name; its values are fixed by
''' the constructor.
''' </summary>
Public Class IsDBClass
    Inherits System.Attribute
    Public Istrue As Boolean
    Public TableName As String
    Public PkName As String
    Public Sub New(ByVal isTrue As Boolean, ByVal TableName As String, ByVal PKName As String)

        Me.Istrue = isTrue
        Me.TableName = TableName
        Me.PkName = PKName
    End Sub
End Class
''' <summary>
''' Attribute pairing a PropertyType with source and target column names, both of which default to
''' an empty string.
''' </summary>
Public Class DbProperty
    Inherits System.Attribute
    Public PropType As PropertyType
    Public SourceCol As String
    Public TargetCol As String
    Public Sub New(ByVal pt As PropertyType, Optional ByVal SourceCol As String = "", Optional ByVal TargetCol As String = "")
        Me.PropType = pt
        Me.SourceCol = SourceCol
        Me.TargetCol = TargetCol
    End Sub
End Class
''' <summary>
''' Delete-check result: the parameterless constructor means allowed with no message, while the
''' message constructor means refused with Serror giving the reason. letuserchoose starts False.
''' </summary>
Public Class NMAllowDelete
    Public Property Serror As String
    Public Allow As Boolean

    Public letuserchoose As Boolean
    Public Sub New()
        Allow = True
    End Sub
    Public Sub New(ByVal smessage As String)
        Serror = smessage
        Allow = False
    End Sub
End Class
<Serializable()> 
Public Class NotifyChangeObject
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Callers must pass the property name explicitly, unlike ValidatingObject's version, which
    ''' fills it from CallerMemberName.
    ''' </summary>
    Protected Overridable Sub OnValueChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

End Class
Public MustInherit Class ValidatingObject
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Keyed by property name, so each property holds at most one rule. The first Add call for a
    ''' property wins, and later ones for the same name are silently ignored.
    ''' </summary>
    Protected validators As New Dictionary(Of String, RuleBase)
    ''' <summary>
    ''' Declared without a type, so this is an Object field holding True.
    ''' </summary>
    Public T = True
    Public Sub New()


    End Sub
    ''' <summary>
    ''' Does nothing here; derived classes can override it to append their rules to lst.
    ''' </summary>
    Public Overridable Sub AddToValidators(lst As List(Of RuleBase))
    End Sub
    ''' <summary>
    ''' Registers the same RequiredObject rule as AddRequiredObject, so both helpers behave
    ''' identically.
    ''' </summary>
    Protected Sub AddRequiredString(ByVal sprop As String, Optional ByVal salias As String = "")
        If Not validators.ContainsKey(sprop) Then validators.Add(sprop, New RequiredObject(sprop, salias))
    End Sub
    Protected Sub AddRequiredObject(ByVal sprop As String, Optional ByVal salias As String = "")
        If Not validators.ContainsKey(sprop) Then validators.Add(sprop, New RequiredObject(sprop, salias))
    End Sub
    Protected Sub AddMaxStringLength(ByVal sprop As String, ByVal len As Integer, Optional ByVal salais As String = "")
        If Not validators.ContainsKey(sprop) Then
            validators.Add(sprop, New MaxStringlen(sprop, len, salais))


        End If
    End Sub
    Protected Sub AddGreaterThanZero(ByVal sprop As String, Optional ByVal salais As String = "")
        If Not validators.ContainsKey(sprop) Then
            validators.Add(sprop, New NonNegativeValue(sprop, salais))


        End If
    End Sub
    ''' <summary>
    ''' The rule is stored under sprop, not sconditionprop, so the condition property can still
    ''' carry its own separate rule.
    ''' </summary>
    Protected Sub AddRequiredonConditionlValidator(ByVal sconditionprop As String, ByVal conditionValue As Object, ByVal sprop As String, Optional ByVal salias As String = "")
        If Not validators.ContainsKey(sprop) Then
            validators.Add(sprop, New RequiredonConditionlValidator(sconditionprop, conditionValue, sprop, salias))


        End If
    End Sub
    Protected Sub AddRequiredifNotTrueValidator(ByVal sconditionprop As String, ByVal conditionValue As Object, ByVal sprop As String, Optional ByVal salias As String = "")
        If Not validators.ContainsKey(sprop) Then
            validators.Add(sprop, New RequiredifNotTrueValidator(sconditionprop, conditionValue, sprop, salias))


        End If
    End Sub
    Protected Sub AddRequiredListValues(ByVal sprop As String, ByVal salias As String)
        If Not validators.ContainsKey(sprop) Then
            validators.Add(sprop, New RequiredListValues(sprop, salias))


        End If
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' When the name is omitted, CallerMemberName supplies the caller's member name; a call from
    ''' the Name property's setter raises the event for "Name".
    ''' </summary>
    Protected Overridable Sub OnValueChanged(<CallerMemberName> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

End Class
