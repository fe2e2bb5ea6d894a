' Defines validation rules that each check one named property of a ValidatingObject and report
' failure through a ByRef message string. CheckValidate reads the property's current value by
' reflection on the object's runtime type. It passes that value to the subclass's lValidate, whose
' True or False return becomes the rule's result. serr is only written when a check fails.
' Messages name the property by its alias when one was given, otherwise by the property name. The
' two conditional rules read a second property to decide whether the checked property is required
' at all.
Namespace ValidationBase

    Public MustInherit Class RuleBase
        Protected _PropertyName
        Public Property PropertyName() As String
            Get
                Return _propertyname
            End Get
            Set(value As String)
                _PropertyName = value
            End Set
        End Property
        Public Function CheckValidate(baseObj As ValidatingObject, ByRef serr As String) As Boolean
            Dim v = reflectValue(baseObj, _PropertyName)
            ' lValidate returns Object, and that value is converted to Boolean here, so overrides
            ' must return True or False.
            Return lValidate(baseObj, v, serr)
        End Function
        Public Sub New()

        End Sub
        Protected _salias As String = ""
        ''' <summary>
        ''' For example, a rule on property Qty with alias Quantity reports "Quantity cannot be
        ''' negative"; with no alias it reports "Qty cannot be negative".
        ''' </summary>
        Protected ReadOnly Property PropDisplayVal() As String
            Get
                If _salias = "" Then
                    Return Me.PropertyName
                Else
                    Return _salias
                End If
            End Get
        End Property
        Public Sub New(propertyName As String, Optional salias As String = "")

            _PropertyName = propertyName

            _salias = salias
        End Sub
        Protected MustOverride Function lValidate(ByVal baseObj As ValidatingObject, childobject As Object, ByRef serr As String) As Object
        Protected Function reflectValue(ByVal baseObj As ValidatingObject, ByVal sprop As String) As Object
            ' GetProperty finds only public properties and returns Nothing for an unknown name, so
            ' sprop must name an existing public property or the next call fails.
            Dim pinfo = baseObj.GetType().GetProperty(sprop)
            Return pinfo.GetValue(baseObj, Nothing)
        End Function
    End Class

    Public Class MaxStringlen
        Inherits RuleBase
        Private _max As Integer
        Public Sub New(propertyName As String, Maxlen As Integer, salias As String)
            MyBase.New(propertyName, salias)
            _max = Maxlen
        End Sub
        Protected Overrides Function lValidate(component As ValidatingObject, childobject As Object, ByRef serr As String) As Object

            Dim s As String = CType(childobject, String)
            ' A Nothing value passes. With a maximum of 10, a 12-character Name fails with "Name
            ' is beyond the maximum length of 10", while exactly 10 characters passes.
            If s IsNot Nothing AndAlso s.Length > _max Then
                serr = PropDisplayVal + " is beyond the maximum length of " & _max
                Return False
            End If
            Return True
        End Function

    End Class

    Public Class NonNegativeValue
        Inherits RuleBase
        Public Sub New(propertyName As String, Optional salias As String = "")
            MyBase.New(propertyName, salias)
        End Sub
        Protected Overrides Function lValidate(component As ValidatingObject, childobject As Object, ByRef serr As String) As Object

            ' The comparison with zero is late-bound, so the property value must be something
            ' Visual Basic can compare numerically with 0.
            If childobject < 0 Then ' number
                serr = PropDisplayVal & " cannot be negative"
                Return False
            End If
            Return True
        End Function

    End Class

    Public Class RequiredObject
        Inherits RuleBase
        Public Sub New(propertyName As String, Optional salias As String = "")
            MyBase.New(propertyName, salias)
        End Sub
        Protected Overrides Function lValidate(component As ValidatingObject, childobject As Object, ByRef serr As String) As Object
            If childobject Is Nothing Then
                serr = "Please choose a " & PropDisplayVal
                Return False
            End If
            Dim ty = childobject.GetType()
            ' Only Nothing and the empty string fail; any other value, including 0, False or a
            ' string of spaces, counts as chosen.
            If ty Is GetType(String) AndAlso childobject = "" Then
                serr = "Please choose a " & PropDisplayVal
                Return False
            End If
            Return True
        End Function

    End Class
    Public Class RequiredonConditionlValidator
        Inherits RuleBase
        Private _sconditionprop As String
        Private _condValue As Object
        Public Sub New(sconditionprop As String, conditionValue As Object, sprop As String, salias As String)
            MyBase.New(sprop, salias)
            _sconditionprop = sconditionprop
            _condValue = conditionValue
        End Sub
        Protected Overrides Function lValidate(component As ValidatingObject, childobject As Object, ByRef serr As String) As Object
            ' Equals on the boxed condition value compares both type and value: a condition of
            ' True matches a Boolean True, but an Integer 1 does not match a Long 1. The condition
            ' property must not be Nothing, because Equals is called on it.
            If reflectValue(component, _sconditionprop).Equals(_condValue) Then
                ' Reads the checked property again rather than using childobject; both come from
                ' the same object, so the result is the same.
                Dim o = reflectValue(component, _PropertyName)
                If o Is Nothing Then
                    serr = "Please enter the " & PropDisplayVal
                    Return False
                End If
                Dim ty = o.GetType()
                If ty Is GetType(String) AndAlso CType(o, String) = "" Then
                    serr = "Please enter the " & PropDisplayVal
                    Return False
                End If
            End If
            Return True
        End Function

    End Class
    Public Class RequiredifNotTrueValidator
        Inherits RuleBase
        Private _sconditionprop As String
        Private _condValue As Object
        Public Sub New(sconditionprop As String, conditionValue As Object, sprop As String, salias As String)
            MyBase.New(sprop, salias)
            _sconditionprop = sconditionprop
            _condValue = conditionValue
        End Sub
        Protected Overrides Function lValidate(component As ValidatingObject, childobject As Object, ByRef serr As String) As Object
            ' This is the inverse of the rule above: the property is required whenever the
            ' condition property differs from the given value. For example, with a condition value
            ' of True, a condition property of False and an empty string in the checked property,
            ' the rule fails.
            If Not reflectValue(component, _sconditionprop).Equals(_condValue) Then
                Dim o = reflectValue(component, _PropertyName)
                If o Is Nothing Then
                    serr = "Please enter the " & PropDisplayVal
                    Return False
                End If
                Dim ty = o.GetType()
                If ty Is GetType(String) AndAlso CType(o, String) = "" Then
                    serr = "Please enter the " & PropDisplayVal
                    Return False
                End If
            End If
            Return True
        End Function

    End Class

    Public Class RequiredListValues
        Inherits RuleBase

        Public Sub New(propertyName As String, Optional salias As String = "")
            MyBase.New(propertyName, salias)
        End Sub
        Protected Overrides Function lValidate(component As ValidatingObject, childobject As Object, ByRef serr As String) As Object
            ' The value must be Nothing or implement IList, or the cast throws. An empty list
            ' fails with the same message as Nothing.
            Dim lst = CType(childobject, IList)
            If lst Is Nothing Then
                serr = "Please choose at least one " & PropDisplayVal
                Return False
            End If
            If lst.Count = 0 Then
                serr = "Please choose at least one " & PropDisplayVal
                Return False
            End If
            Return True
        End Function

    End Class
End Namespace
