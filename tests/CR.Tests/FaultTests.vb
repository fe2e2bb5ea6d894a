Imports System.Threading
Imports CR.Delegates

' Rules, branches and error paths that the jobs above rest on.
Public Class FaultTests

    <Fact>
    Public Sub IntNotequaltoRejectsOnlyTheRestrictedValue()
        Dim a As New CR.DB.Objects.NewValidaion.CustomAttributes.IntNotequalto(5)
        Assert.True(a.IsValid(3))
        Assert.True(a.IsValid(9))
        Assert.False(a.IsValid(5))
    End Sub

    <Fact>
    Public Sub TwokeyDictionaryTryGetdictHandsBackTheInnerDictionary()
        Dim tk As New CR.Dicts.TwokeyDictionary(Of String, Integer, String)
        tk.AddItem("x", 1, "x1")
        Dim d As Dictionary(Of Integer, String) = Nothing
        Assert.True(tk.TryGetdict("x", d))
        Assert.Equal("x1", d(1))
    End Sub

    <Fact>
    Public Sub NewDelegatesPassEveryCall()
        ThreadTests.WithUiForm(Sub(f)
                                   Dim one As New NewDelegate(f)
                                   Dim two As New NewTwoPDelegate(f)
                                   For i = 1 To 3
                                       one.DelegateFunc(CStr(i))
                                       two.DelegateFunc(i, i)
                                   Next
                                   Assert.Equal({"1", "1+1", "2", "2+2", "3", "3+3"}, f.Calls.ToArray)
                               End Sub)
    End Sub

    <Fact>
    Public Sub BufferedRegistryReadKeepsValueFoundLater()
        Dim key = Guid.NewGuid.ToString("N")
        Try
            Dim buffered As New StoreTests.RegSettings(key) With {.ShouldWrite = False}
            Assert.Equal("none", buffered.Name)
            Dim direct As New StoreTests.RegSettings(key)
            direct.Name = "set elsewhere"
            Assert.Equal("set elsewhere", buffered.Name)
            Assert.Equal("set elsewhere", buffered.Name)
        Finally
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\CRTests\" & key, False)
        End Try
    End Sub
End Class
