Imports System.Threading
Imports CR.Delegates

' Rules, branches and error paths that the jobs above rest on.
Public Class FaultTests

    <Fact>
    Public Sub IntNotequaltoRejectsOnlyTheRestrictedValue()
        ' The attribute is built with 5 as its restricted value, so IsValid is expected to fail
        ' for 5 alone while values on either side of it pass.
        Dim a As New CR.DB.Objects.NewValidaion.CustomAttributes.IntNotequalto(5)
        Assert.True(a.IsValid(3))
        Assert.True(a.IsValid(9))
        Assert.False(a.IsValid(5))
    End Sub

    <Fact>
    Public Sub TwokeyDictionaryTryGetdictHandsBackTheInnerDictionary()
        ' TwokeyDictionary stores values by an outer key and an inner key.
        Dim tk As New CR.Dicts.TwokeyDictionary(Of String, Integer, String)
        tk.AddItem("x", 1, "x1")
        Dim d As Dictionary(Of Integer, String) = Nothing
        ' TryGetdict is expected to hand back the inner dictionary for "x", keyed by the second
        ' key, so d(1) reads the value added under ("x", 1).
        Assert.True(tk.TryGetdict("x", d))
        Assert.Equal("x1", d(1))
    End Sub

    <Fact>
    Public Sub NewDelegatesPassEveryCall()
        ' Each iteration makes one one-parameter call and one two-parameter call. The test expects
        ' them to be recorded in that interleaved order.
        ThreadTests.WithUiForm(Sub(f)
                                   Dim one As New NewDelegate(f)
                                   Dim two As New NewTwoPDelegate(f)
                                   For i = 1 To 3
                                       one.DelegateFunc(CStr(i))
                                       two.DelegateFunc(i, i)
                                   Next
                                   ' DelForm.Record appends "!offthread" to any call that runs off
                                   ' the form's thread. Since no entry here carries that suffix,
                                   ' this checks that every call ran on the UI thread, in the
                                   ' order it was made.
                                   Assert.Equal({"1", "1+1", "2", "2+2", "3", "3+3"}, f.Calls.ToArray)
                               End Sub)
    End Sub

    <Fact>
    Public Sub BufferedRegistryReadKeepsValueFoundLater()
        Dim key = Guid.NewGuid.ToString("N")
        Try
            ' With ShouldWrite set to False, the key does not exist yet, so the first read is
            ' expected to give the "none" default.
            Dim buffered As New StoreTests.RegSettings(key) With {.ShouldWrite = False}
            Assert.Equal("none", buffered.Name)
            ' This second instance writes to the same key as the buffered one, but without
            ' buffering.
            Dim direct As New StoreTests.RegSettings(key)
            direct.Name = "set elsewhere"
            ' The buffered instance is expected to see the value written by the other instance, so
            ' its earlier default read was not kept. The repeated read checks that the answer
            ' stays the same.
            Assert.Equal("set elsewhere", buffered.Name)
            Assert.Equal("set elsewhere", buffered.Name)
            ' A missing time read twice gives its default both times.
            Assert.Equal(TimeSpan.Zero, buffered.Due)
            Assert.Equal(TimeSpan.Zero, buffered.Due)
        Finally
            ' Passing False means no exception is thrown if the key was never created. Cleanup
            ' therefore succeeds even when the test failed before writing anything.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\CRTests\" & key, False)
        End Try
    End Sub

    <Fact>
    Public Sub ByteAppenderFindsFirstAndLastOccurrence()
        ' Worked example: in "hello", h=0, e=1, l=2, l=3, o=4. "lo" starts at 3, and a search for
        ' "o" from 4 finds 4. The last "l" is at 3. "aXb" holds no adjacent "ab". In "aaa" the
        ' last "aa" starts at 1, so overlapping matches count.
        Dim ba As New CR.Bytes.ByteAppender("hello")
        Assert.Equal(3, ba.GetIndexOf("lo"))
        Assert.Equal(4, ba.GetIndexOf("o", 4))
        Assert.Equal(-1, ba.GetIndexOf("x"))
        Assert.Equal(3, ba.GetLastIndexOf("l"))
        Assert.Equal(0, ba.GetLastIndexOf("he"))
        Assert.Equal(-1, New CR.Bytes.ByteAppender("aXb").GetLastIndexOf("ab"))
        Assert.Equal(1, New CR.Bytes.ByteAppender("aaa").GetLastIndexOf("aa"))
    End Sub

    <Fact>
    Public Sub ByteAppenderSplitsAtTheFirstSeparatorAndChecksItsEnd()
        ' Only the first "=" splits the text, and the tail keeps any later separators. For "ab=",
        ' the empty tail is expected to be dropped, leaving one element.
        Assert.Equal({"a", "b=c"}, New CR.Bytes.ByteAppender("a=b=c").SplitfromFirstChar("="c))
        Assert.Equal({"ab"}, New CR.Bytes.ByteAppender("ab=").SplitfromFirstChar("="c))
        Assert.True(New CR.Bytes.ByteAppender("abc").Endswith("bc"))
        ' A suffix longer than the content, or any suffix checked against empty content, gives
        ' False rather than an error.
        Assert.False(New CR.Bytes.ByteAppender("c").Endswith("abc"))
        Assert.False(New CR.Bytes.ByteAppender("").Endswith("a"))
    End Sub

    <Fact>
    Public Sub StartingbytesSplitterSplitsOnOneByteMarker()
        Dim sp As New CR.Bytes.StartingbytesSplitter(New Byte() {2}, 100)
        ' The input holds 7 bytes, which equals the second argument. Each returned piece starts
        ' with the marker byte 2.
        Dim out = sp.Split(New CR.Bytes.ByteAppender(ChrW(2) & "a" & ChrW(2) & "bb" & ChrW(2) & "c"), 7)
        Assert.Equal({ChrW(2) & "a", ChrW(2) & "bb"}, out.Select(Function(b) b.GetString).ToArray)
        ' The final piece has no marker after it, so it is not returned by Split. It is instead
        ' left in Laststring.
        Assert.Equal(ChrW(2) & "c", sp.Laststring)
    End Sub

    <Fact>
    Public Sub DeleteOldLogFilesKeepsFilesWithoutADate()
        Dim lg As New StoreTests.TxtLog With {.Dir = IO.Path.Combine(IO.Path.GetTempPath(), "crtests_" & Guid.NewGuid.ToString("N"))}
        IO.Directory.CreateDirectory(lg.Dir)
        ' The first two names come from GetChangingFileName, one for a date 20 days back and one
        ' for today. The third name holds no date that the logger built.
        Dim old = lg.GetChangingFileName(Now.AddDays(-20)), recent = lg.GetChangingFileName(Now), bad = IO.Path.Combine(lg.Dir, "Old_bad-date.txt")
        For Each f In {old, recent, bad}
            IO.File.WriteAllText(f, "x")
        Next
        ' With a limit of 10 days, only the 20-day-old file is expected to go. The file without a
        ' date is kept.
        lg.DeleteOldLogFiles(10)
        ' The sort puts names starting "Old_" before those starting "txtlog_", which fixes the
        ' expected order.
        Assert.Equal({bad, recent}, IO.Directory.GetFiles(lg.Dir).OrderBy(Function(f) f).ToArray)
        IO.Directory.Delete(lg.Dir, True)
    End Sub
End Class
