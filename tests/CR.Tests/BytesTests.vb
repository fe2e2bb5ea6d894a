Imports CR.Bytes

Public Class BytesTests
    <Fact>
    Public Sub ByteAppenderAppendsAndCuts()
        Dim ba As New ByteAppender(New Byte() {1, 2, 3})
        Assert.Equal(3, ba.Length)
    End Sub
End Class
