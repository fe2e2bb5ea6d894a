Imports System.IO
Imports System.Threading
Imports SULogic

''' <summary>
''' The rules the Main page's jobs rest on.
''' </summary>
Public Class RuleTests
    Inherits SettingsTest

    <Fact>
    Public Sub EncryptedPieces_ReassembleAcrossBufferEdges_LeavingSurplus()
        ' 700 bytes cycling through 0 to 250, so the data is longer than either piece and spans
        ' the 300-byte split.
        Dim plain = Enumerable.Range(0, 700).Select(Function(i) CByte(i Mod 251)).ToArray()
        ' Pieces encrypted at their offsets equal the whole encrypted at once.
        Dim whole As New Bytes.EncryptedBa(CType(plain.Clone(), Byte()))
        whole.Encrypt()
        Dim p1 As New Bytes.EncryptedBa(plain.Take(300).ToArray())
        p1.Encrypt(0)
        ' The second piece carries the remaining 400 bytes plus two extra and is encrypted from
        ' offset 300, so its bytes line up with the same positions in the whole.
        Dim p2 As New Bytes.EncryptedBa(plain.Skip(300).Concat({CByte(1), CByte(2)}).ToArray())
        p2.Encrypt(300)
        ' Only the first 400 bytes of the second piece are compared, because the two extra bytes
        ' lie beyond the 700 encrypted as a whole.
        Assert.Equal(whole.Buff, p1.Buff.Concat(p2.Buff.Take(400)).ToArray())
        Assert.NotEqual(plain, whole.Buff)

        Dim fb As New FileClient.FileReceiver.FileBytes(700)
        ' 300 of the 700 expected bytes leaves the receiver incomplete with no surplus.
        Assert.Null(fb.HandleBa(p1, p1.Length))
        Assert.False(fb.IsComplete)
        ' 300 + 402 - 700 = 2, so the two extra bytes come back as surplus.
        Dim surplus = fb.HandleBa(p2, p2.Length)
        Assert.True(fb.IsComplete)
        Assert.Equal(2, surplus.Length)
        Assert.Equal(plain, fb.GetFileBytes().Buff)
    End Sub

    <Fact>
    Public Sub Deserialise_MissingFile_NothingOrNewWithUpgraderEntry()
        ' With the create flag False, a missing file yields Nothing.
        Assert.Null(DirectoryPathInfo.Deserialise(False, False))
        Dim di = DirectoryPathInfo.Deserialise(True, False)
        Assert.NotNull(di.Upgrader)
        Assert.Same(di, DirectoryPathInfo.Current)
        Dim serr As String = Nothing
        ' Serialise reports success by leaving an empty error string.
        di.Serialise(serr)
        Assert.Equal("", serr)
        ' The file written above is now found.
        Assert.NotNull(DirectoryPathInfo.Deserialise())
    End Sub

    <Fact>
    Public Sub Revert_WithNoPreviousVersion_SaysSo()
        Dim df As New DirectoryPathInfo.DirectoryFiles With {.FileDirectory = Dir}
        Dim serr As String = ""
        df.RevertToPrevious(serr)
        Assert.StartsWith("No previous version", serr)
    End Sub

    ''' <summary>
    ''' Supplies the IDebugger argument that CreateEventandWait takes, logging to
    ''' UpgradeLogger.Inst.
    ''' </summary>
    Private Class Dbg
        Implements CR.Logging.IDebugger
        Public Property Logger As CR.Logging.ALogBase = Logging.UpgradeLogger.Inst Implements CR.Logging.IDebugger.Logger
    End Class

    <Fact>
    Public Sub Event_WaiterReleasedBySet_SecondWaiterReturnsAtOnce()
        ' A fresh name keeps this test from sharing a named event with any other run.
        Dim name = "upgtest" & Guid.NewGuid.ToString("N")
        Dim created As Boolean
        Dim t As New Thread(Sub() CreateEventandWait(name, created, New Dbg))
        t.Start()
        ' Gives the thread time to create the event before the second call.
        Thread.Sleep(300)
        Dim created2 As Boolean = True
        CreateEventandWait(name, created2, New Dbg)
        Assert.False(created2)
        Assert.True(t.IsAlive)
        Using answer As New DialogAnswerer
            SULogic.Events.SetEventWaitHandleMsgbox(name)
        End Using
        ' Setting the event must release the first waiter within three seconds.
        Assert.True(t.Join(3000))
        Assert.True(created)
    End Sub
End Class
