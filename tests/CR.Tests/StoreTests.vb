Imports System.IO
Imports System.Windows.Forms
Imports CR.Logging

' The registry settings store and the loggers.
Public Class StoreTests

    ''' <summary>
    ''' The getters and setters pass no value name, so the base class chooses which registry value
    ''' each one reads or writes. Each instance works under its own subkey.
    ''' </summary>
    Public Class RegSettings
        Inherits CR.Reg.RegAccessLocalMachine
        Public ReadOnly Key As String
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Protected Overrides ReadOnly Property RegPath As String
            Get
                ' The per-instance Key keeps tests from sharing values, and it lets DropKey remove
                ' everything a test wrote.
                Return "SOFTWARE\CRTests\" & Key
            End Get
        End Property
        Public Property Port As Integer
            Get
                Return ReadInt(-1)
            End Get
            Set(value As Integer)
                Write(CStr(value))
            End Set
        End Property
        Public Property Password As String
            Get
                Return ReadEncrypted()
            End Get
            Set(value As String)
                WriteEncrypted(value)
            End Set
        End Property
        Public Property Started As Date
            Get
                Return ReadLongDate()
            End Get
            Set(value As Date)
                WriteLongDate(value)
            End Set
        End Property
        Public Property Name As String
            Get
                ' "none" is what a read gives when the value is absent, and the tests rely on
                ' seeing it before any write.
                Return ReadString("none")
            End Get
            Set(value As String)
                WriteString(value)
            End Set
        End Property
        Public Property Due As TimeSpan
            Get
                Return ReadShortTime()
            End Get
            Set(value As TimeSpan)
                WriteShortTime(value)
            End Set
        End Property
    End Class

    Private Shared Function NewKey() As String
        ' A GUID in "N" format gives a new subkey name on each call.
        Return Guid.NewGuid.ToString("N")
    End Function

    Private Shared Sub DropKey(key As String)
        ' Passing False means no exception is thrown if the key was never created.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\CRTests\" & key, False)
    End Sub

    <Fact>
    Public Sub RegistryStoreWritesDirectlyAndBuffered()
        Dim key = NewKey()
        Try
            ' Without ShouldWrite set to False, each set is expected to reach the registry at
            ' once, so the separate instance r reads the values back.
            Dim w As New RegSettings(key)
            w.Port = 2525
            w.Password = "secret"
            w.Started = #2024-03-05 10:20:30#
            Dim r As New RegSettings(key)
            Assert.Equal(2525, r.Port)
            Assert.Equal("secret", r.Password)
            Assert.Equal(#2024-03-05 10:20:30#, r.Started)
            ' The raw value stored in the registry must differ from the plain text, yet r.Password
            ' above gives the plain text back.
            Dim raw = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\CRTests\" & key).GetValue("Password")
            Assert.NotEqual("secret", raw)

            Dim b As New RegSettings(key) With {.ShouldWrite = False}
            b.Name = "buffered"
            b.Password = "newpass"
            Assert.Equal("buffered", b.Name)
            ' Until WriteAll runs, the buffered values stay in b, so a fresh instance still reads
            ' the default.
            Assert.Equal("none", New RegSettings(key).Name)
            ' WriteAll is expected to store every buffered value, both Name and Password.
            b.WriteAll()
            Dim r2 As New RegSettings(key)
            Assert.Equal("buffered", r2.Name)
            Assert.Equal("newpass", r2.Password)
        Finally
            DropKey(key)
        End Try
    End Sub

    Private Shared Function TempDir() As String
        ' Each call makes a new, empty folder, so log files from different tests never mix.
        Dim d = Path.Combine(Path.GetTempPath(), "crtests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' Directorypath is read in ALog's constructor, before this class's fields are set.
    Private Shared _logDir As String

    ''' <summary>
    ''' This logger always logs debug lines and names its files with the stem "nlogtest". Its
    ''' directory comes from the shared _logDir.
    ''' </summary>
    Public Class NLogLog
        Inherits ALog
        Public Overrides ReadOnly Property Directorypath As String
            Get
                Return _logDir
            End Get
        End Property
        Public Overrides ReadOnly Property GetfileNameNoex As String
            Get
                Return "nlogtest"
            End Get
        End Property
        Public Overrides ReadOnly Property ShouldLogDebug As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Dir is a public field set by the object initializer after construction. ShouldLogDebug is
    ''' False, so debug-only lines are left out.
    ''' </summary>
    Public Class TxtLog
        Inherits FileLogger
        Public Dir As String
        Public Overrides ReadOnly Property Directorypath As String
            Get
                Return Dir
            End Get
        End Property
        Public Overrides ReadOnly Property GetfileNameNoex As String
            Get
                Return "txtlog"
            End Get
        End Property
        Public Overrides ReadOnly Property ShouldLogDebug As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    <Fact>
    Public Sub ALogWritesThroughNLogToDatedFile()
        ' _logDir must be set before New NLogLog, because the constructor already reads
        ' Directorypath.
        _logDir = TempDir()
        Dim lg As New NLogLog()
        lg.LogAlways("warned once")
        lg.LogException("failed", New InvalidOperationException("bad thing"))
        ' Flushing pushes NLog's pending writes to the file before it is read back.
        NLog.LogManager.Flush()
        Dim f = lg.GetChangingFileName(Now)
        ' The file name is the stem, an underscore, today's date as yyyy-MM-dd, and ".log".
        Assert.Equal(Path.Combine(_logDir, "nlogtest_" & Format(Now, "yyyy-MM-dd") & ".log"), f)
        Dim lb As New ListBox()
        ' LoadFile fills the list box with the file's lines and returns the path it loaded.
        Assert.Equal(f, ALogBase.LoadFile(f, lb))
        Dim lines = lb.Items.Cast(Of String).ToList
        ' Each line ends with the level and the message. The exception's own text is not checked
        ' here.
        Assert.Contains(lines, Function(l) l.EndsWith("WARN: warned once"))
        Assert.Contains(lines, Function(l) l.EndsWith("ERROR: failed"))
        Directory.Delete(_logDir, True)
    End Sub

    <Fact>
    Public Sub FileLoggerWritesDatedFileReadBackByLoadFile()
        Dim lg As New TxtLog With {.Dir = TempDir()}
        Dim holder As New LoggingClass With {.Logger = lg}
        holder.LogAlways("first line")
        ' This line is expected to be absent from the file, because TxtLog does not log debug
        ' lines.
        holder.LogData("debug only", True)
        holder.LogException("oops", New Exception("outer", New Exception("inner")))
        Dim lb As New ListBox()
        Dim f = lg.GetChangingFileName(Now)
        Assert.EndsWith("txtlog_" & Format(Now, "yyyy-MM-dd") & ".txt", f)
        Assert.Equal(f, ALogBase.LoadFile(f, lb))
        ' The first nine characters of each line are cut off before comparing, which leaves only
        ' the message text.
        Dim lines = lb.Items.Cast(Of String).Select(Function(l) l.Substring(9)).ToArray
        ' An exception line joins the message, the outer exception's message and the inner one's
        ' with single spaces.
        Assert.Equal({"first line", "oops outer inner"}, lines)
        Directory.Delete(lg.Dir, True)
    End Sub

    <Fact>
    Public Sub LoggingClassWithoutLoggerSurvivesThreads()
        ' No Logger is set, and four threads each log 20 lines at once. The test passes only if no
        ' call throws.
        Dim lc As New LoggingClass()
        Dim errors As New Concurrent.ConcurrentBag(Of Exception)
        Dim ths = Enumerable.Range(1, 4).Select(Function(n) New Threading.Thread(
            Sub()
                Try
                    For i = 1 To 20
                        lc.LogAlways("thread " & n & " line " & i)
                    Next
                Catch ex As Exception
                    errors.Add(ex)
                End Try
            End Sub)).ToList
        ' All the threads are started before any is joined, so their calls overlap.
        ths.ForEach(Sub(t) t.Start())
        ths.ForEach(Sub(t) t.Join())
        Assert.Empty(errors)
    End Sub
End Class
