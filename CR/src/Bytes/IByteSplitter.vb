' Declares a splitter that turns one ByteAppender and a received length into a list of
' ByteAppenders.
Namespace Bytes
Public Interface IByteSplitter
    Function Split(ba As ByteAppender, receivedlen As Integer) As List(Of ByteAppender)
End Interface
End Namespace
