' Plain data holder that implements IMessage for EmailBuilder.SendMessage, which reads the
' destinations, subject, footer and attachment creators, then writes MessageSent. Most properties
' are Overridable, so subclasses can compute them.
Namespace Emails
Public Class message
    Implements IMessage

    Private _DestinationList As List(Of String)
    Private _Subject As String
    Private _Footer As String

    Private _MessageSent As Boolean

    Private _AtachmentObjects As List(Of IAttachmentCreator)

    Public Sub New()
        ' Starts with an empty attachment list, so SendMessage can loop over it without a Nothing
        ' check.
        AtachmentObjects = New List(Of IAttachmentCreator)
    End Sub

    Public Overridable Property DestinationList() As List(Of String) Implements IMessage.DestinationList
        Get
            ' Starts as Nothing, and SendMessage reads its Count, so it must be assigned before
            ' sending.
            Return _DestinationList
        End Get
        Set(ByVal value As List(Of String))
            _DestinationList = value
        End Set
    End Property


    Public Overridable Property Subject() As String Implements IMessage.Subject
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            _Subject = value
        End Set
    End Property

    Public Overridable Property Footer() As String Implements IMessage.Footer
        Get
            Return _Footer
        End Get
        Set(ByVal value As String)
            _Footer = value

        End Set
    End Property

    ''' <summary>
    ''' Written by EmailBuilder.SendMessage: True after a successful Send, and False when sending
    ''' throws.
    ''' </summary>
    Public Property MessageSent() As Boolean Implements IMessage.MessageSent
        Get
            Return _MessageSent
        End Get
        Set(ByVal Value As Boolean)
            _MessageSent = Value
        End Set
    End Property

    Public Overridable Property AtachmentObjects As List(Of IAttachmentCreator) Implements IMessage.AtachmentObjects
        Get
            Return _AtachmentObjects
        End Get
        Set(value As List(Of IAttachmentCreator))
            _AtachmentObjects = value
        End Set
    End Property
End Class
End Namespace
