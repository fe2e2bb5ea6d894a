' Attribute carrying a Type. Overriding TypeId with one constant string gives every instance the
' same identity, so TypeDescriptor collections keep at most one per member.
Imports System

Namespace Attributes
Public Class CheckComboProperty
    Inherits Attribute

    Private _sType As Type
    Public ReadOnly Property sType() As Type
        Get
            Return _sType
        End Get
    End Property

    Public Sub New(ByVal stype As Type)
        _sType = stype
    End Sub

    Public Const CCTypeId As String = "CheckComboProperty"

    Public Overrides ReadOnly Property TypeId() As Object
        Get
            Return CCTypeId
        End Get
    End Property
End Class
End Namespace
