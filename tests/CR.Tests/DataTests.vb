Imports System.IO
Imports CR.Bytes
Imports CR.CSV

' Byte buffers, splitters, CSV, string encryption and the serialisers.
Public Class DataTests

    ''' <summary>
    ''' Supplies a CSV header through Columns and one line per object through CSV.
    ''' </summary>
    Public Class Row
        Implements ICSVObjectCols
        Public Property A As Integer
        Public Property B As String
        Public ReadOnly Property Columns As String Implements ICSVObjectCols.Columns
            Get
                Return "A,B"
            End Get
        End Property
        Public ReadOnly Property CSV As String Implements ICSVObject.CSV
            Get
                Return A & "," & B
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The gap between 1 and 5 shows that the converters use the numeric values, not positions.
    ''' </summary>
    Public Enum Colour
        Red = 1
        Blue = 5
    End Enum

    <Serializable()>
    Public Class Setting
        Public Property Name As String
        Public Property Port As Integer
    End Class

    ''' <summary>
    ''' XmlSerializer built for Setting cannot write this derived type, which gives a reliable
    ''' serialise failure.
    ''' </summary>
    <Serializable()>
    Public Class SpecialSetting
        Inherits Setting
    End Class

    <Serializable()>
    Public Class Tracked
        ''' <summary>
        ''' Set only when an instance is deserialized, so the test can tell whether the type was
        ''' ever built.
        ''' </summary>
        Public Shared Made As Boolean
        <Runtime.Serialization.OnDeserialized()>
        Private Sub Done(ctx As Runtime.Serialization.StreamingContext)
            Made = True
        End Sub
    End Class

    <Fact>
    Public Sub ByteBuffersAppendPrependAndCut()
        Dim ba As New ByteAppender("abc")
        ba.Append("def")
        ba.Prepend(New ByteAppender("<"))
        ' "<" + "abc" + "def" is "<abcdef"; cutting one byte off the end leaves "<abcde".
        ba.CutOffEnd(1)
        Assert.Equal("<abcde", ba.GetString)
        Dim fb As New FlexiBytes(4)
        ' Six bytes go into a FlexiBytes created with 4, and all six are expected to be kept.
        fb.SetBytes(New Byte() {65, 66, 67, 68, 69, 70}, 6)
        ' CutFromStart returns the first two bytes and removes them from the buffer.
        Assert.Equal("AB", fb.CutFromStart(2).GetString)
        Assert.Equal("CDEF", fb.Getstring)
    End Sub

    <Fact>
    Public Sub EndByteSplitterHoldsTailUntilNextCall()
        Dim sp As IByteSplitter = New EndByteSplitter(AscW("|"c))
        ' "a|bb|c" gives two pieces that end in "|"; the "c" with no delimiter is held back.
        Dim first = sp.Split(New ByteAppender("a|bb|c"), 6)
        Assert.Equal({"a|", "bb|"}, first.Select(Function(b) b.GetString).ToArray)
        Dim second = sp.Split(New ByteAppender("d|"), 2)
        ' The held "c" is joined to the next "d|".
        Assert.Equal("cd|", Assert.Single(second).GetString)
        Assert.Empty(sp.Split(New ByteAppender("ef"), 2))
        Assert.Empty(sp.Split(New ByteAppender("gh"), 2))
        ' Input with no delimiter keeps piling up across calls, so "ef" + "gh" + "i|" comes out as
        ' one piece.
        Assert.Equal("efghi|", Assert.Single(sp.Split(New ByteAppender("i|"), 2)).GetString)
    End Sub

    <Fact>
    Public Sub StartingbytesSplitterEmitsEachMessageOnNextMarker()
        Dim sp As New StartingbytesSplitter("##", 100)
        ' A message is only emitted when the next marker arrives, so "##c" waits in Laststring.
        Dim out = sp.Split(New ByteAppender("##a##bb##c"), 10)
        Assert.Equal({"##a", "##bb"}, out.Select(Function(b) b.GetString).ToArray)
        Assert.Equal("##c", sp.Laststring)
        ' An empty message between two markers, and a marker that starts inside a failed match.
        sp = New StartingbytesSplitter("##", 100)
        ' "####" gives an empty "##" message; the last "##b" is held back.
        Assert.Equal({"##a", "##"}, sp.Split(New ByteAppender("##a####b"), 8).Select(Function(b) b.GetString).ToArray)
        sp = New StartingbytesSplitter("AAB", 100)
        ' At "xAAAB", the match that starts at the first A fails on the second A, and the scan
        ' must restart one byte on so that "AAB" is found; "AABxA" is emitted and "AABy" is held.
        Assert.Equal("AABxA", Assert.Single(sp.Split(New ByteAppender("AABxAAABy"), 9)).GetString)
        Assert.Equal("AABy", sp.Laststring)
    End Sub

    <Fact>
    Public Sub CsvBuildersConverterAndFile()
        Dim rows As New List(Of Row) From {New Row With {.A = 1, .B = "x"}, New Row With {.A = 2, .B = "y"}}
        Dim expect = "A,B" & vbCrLf & "1,x" & vbCrLf & "2,y" & vbCrLf
        ' The header comes from the first row's Columns, and every line, the last included, ends
        ' in CRLF.
        Assert.Equal(expect, CSVBuilder.GetCsvstring(rows))
        Assert.Equal(expect, New CSVBuilder(Of Row)(rows).GetCsvstring())
        ' Lists the numeric values of all enum members, comma-separated.
        Assert.Equal("1,5", Converter.GetPropertyFromAllenum(Of Colour)())
        Assert.Equal({Colour.Red, Colour.Blue}, Converter.GetEnumlist(Of Colour)("1,5").ToArray)
        Assert.Equal("Red,Blue", Converter.GetEnumPropertyString(Of Colour)("1,5"))
        ' Contains checks whether a number is in a comma-separated list.
        Assert.True(Converter.Contains("3,7", 7))
        Dim f = Path.Combine(Path.GetTempPath(), "crtests_" & Guid.NewGuid.ToString("N"), "out.csv")
        ' The folder is new, so CreateFile is expected to create it; the output has a blank line
        ' after the header.
        CSV.File.CreateFile(rows, f, "A,B")
        Assert.Equal({"A,B", "", "1,x", "2,y"}, IO.File.ReadAllLines(f))
        Directory.Delete(Path.GetDirectoryName(f), True)
    End Sub

    <Fact>
    Public Sub BasicEncryterRoundTrips()
        Dim ben As New CR.Encryption.BasicEncryter()
        Dim plain = "Server=127.0.0.1;Password=p@ss word 42"
        Dim enc = ben.Encrypt(plain)
        ' The test pins the ciphertext length for this 38-character input at 50.
        Assert.Equal(50, enc.Length)
        Assert.NotEqual(plain, enc)
        Assert.Equal(plain, ben.Decrypt(enc))
        Dim lng = New String("x"c, 45) & "tail"
        ' A 49-character input checks that longer strings still round-trip.
        Assert.Equal(lng, ben.Decrypt(ben.Encrypt(lng)))
        Assert.Equal("abc", ben.DecryptBytes(ben.EncryptGetBytes("abc")))
        Dim accented = "C:\Données\café ÿ"
        ' Accented and non-ASCII characters must survive both the string form and the byte form.
        Assert.Equal(accented, ben.Decrypt(ben.Encrypt(accented)))
        Assert.Equal(accented, ben.DecryptBytes(ben.EncryptGetBytes(accented)))
    End Sub

    <Fact>
    Public Sub SerialisersRoundTrip()
        Dim dir = Path.Combine(Path.GetTempPath(), "crtests_" & Guid.NewGuid.ToString("N"))
        Dim s As New Setting With {.Name = "srv", .Port = 2525}
        ' Each serialiser writes into its own folder that does not exist yet, so each must create
        ' its path.
        Dim xs As New CR.Serialisation.XMLSerialise(Path.Combine(dir, "a", "s.xml"))
        xs.Serialise(s)
        Assert.Equal(2525, xs.Deserialise(Of Setting)().Port)
        Dim xr As New CR.Serialisation.XMLSerialiser(Path.Combine(dir, "b", "s.xml"))
        xr.Serialise(s)
        Assert.Equal("srv", xr.Deserialise(Of Setting)().Name)
        Dim bs As New CR.Serialisation.BinarySerialiser(Path.Combine(dir, "c", "s.bin"))
        bs.Serialise(s)
        Assert.Equal(2525, bs.DeSerialise(Of Setting)().Port)
        ' A file that names another type is refused before that type is made.
        bs.Serialise(New Tracked)
        ' Reading a file that holds a Tracked as a Setting gives Nothing, and Tracked.Made shows
        ' no Tracked was built.
        Assert.Null(bs.DeSerialise(Of Setting)())
        Assert.False(Tracked.Made)
        Dim serr = ""
        Dim hp = Path.Combine(dir, "h.xml")
        CR.General.XMLSerialiseHelper.SerailizetoFile(hp, s, serr)
        Assert.Equal("srv", CR.General.XMLSerialiseHelper.DeSerailize(Of Setting)(hp, serr).Name)
        ' serr stays empty on success.
        Assert.Equal("", serr)
        ' An object the serializer cannot write sets serr and leaves the saved file as it was.
        CR.General.XMLSerialiseHelper.SerailizetoFile(Of Setting)(hp, New SpecialSetting With {.Name = "new"}, serr)
        Assert.NotEqual("", serr)
        Assert.Equal("srv", CR.General.XMLSerialiseHelper.DeSerailize(Of Setting)(hp, serr).Name)
        Directory.Delete(dir, True)
    End Sub
End Class
