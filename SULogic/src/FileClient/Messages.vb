Imports CR.Bytes
Imports SULogic.Bytes

Namespace FileClient
''' <summary>
''' The messages between a file client and the FileServer. Each is a 4-byte length, then that many
''' bytes of UTF-8 text, encrypted (EncryptedBa):
''' client to server "GET|first upload 1/0|is upgrader 1/0|application name";
''' server to client "LIST|file count|total bytes", then per file "FILE|length|name" followed by
''' the file's bytes encrypted in chunks, then "END"; or "ERR|reason" in place of the list.
''' </summary>
Public Class Messages
    Public Const GetFiles As String = "GET"
    Public Const List As String = "LIST"
    Public Const FileStart As String = "FILE"
    Public Const EndOfFiles As String = "END"
    Public Const ErrorText As String = "ERR"

    Public Shared Function Build(ParamArray parts As Object()) As ByteAppender
        Dim eba As New EncryptedBa
        eba.Append(Text.Encoding.UTF8.GetBytes(String.Join("|", parts)))
        eba.Encrypt()
        Dim ba As New ByteAppender
        ba.Append(BitConverter.GetBytes(eba.Length))
        ba.Append(eba)
        Return ba
    End Function

    ''' <summary>
    ''' Takes one whole message off the front of pending and returns its fields split at "|" (the
    ''' last field keeps any "|" of its own); Nothing while the message is not all there yet.
    ''' </summary>
    Public Shared Function TryRead(pending As ByteAppender, maxparts As Integer) As String()
        If pending.Length < 4 Then Return Nothing
        Dim n = BitConverter.ToInt32(pending.Buff, 0)
        If n < 0 OrElse pending.Length < 4 + n Then Return Nothing
        pending.RemoveStart1(4)
        Dim eba = pending.RemoveStart1(Of EncryptedBa)(n)
        eba.Decrypt()
        Return Text.Encoding.UTF8.GetString(eba.Buff).Split({"|"c}, maxparts)
    End Function
End Class
End Namespace
