' Stand-in for SQL Server: the TDS data types, token writer and payload reader the stand-in needs
' (MS-TDS: TYPE_INFO, TYPE_VARBYTE, COLMETADATA, ROW, DONE, ERROR, ENVCHANGE, LOGINACK, RETURNSTATUS, RETURNVALUE).
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>A column or parameter type as sent on the wire (only the nullable forms are written).</summary>
Friend Class ColType
    Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, DECIMALN As Byte = &H6A
    Public Const DATETIMN As Byte = &H6F, GUIDTYPE As Byte = &H24, NVARCHAR As Byte = &HE7, BIGVARBIN As Byte = &HA5
    Public Const PLP As Integer = &HFFFF
    ''' <summary>
    ''' Every NVARCHAR column and value is sent with this one fixed collation, whereas SQL Server
    ''' sends the collation of each column or parameter.
    ''' </summary>
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Day0 As New DateTime(1900, 1, 1)

    Public Tds As Byte
    Public Len As Integer
    Public Prec As Byte
    Public Scale As Byte

    Public Sub New(tds As Byte, len As Integer, Optional prec As Byte = 0, Optional scale As Byte = 0)
        Me.Tds = tds : Me.Len = len : Me.Prec = prec : Me.Scale = scale
    End Sub

    ''' <summary>Writes TYPE_INFO.</summary>
    Public Sub WriteInfo(w As BinaryWriter)
        w.Write(Tds)
        Select Case Tds
            Case NVARCHAR
                w.Write(CUShort(Len)) : w.Write(Collation)
            Case BIGVARBIN
                w.Write(CUShort(Len))
            Case DECIMALN
                w.Write(CByte(17)) : w.Write(Prec) : w.Write(Scale)
            Case Else
                w.Write(CByte(Len))
        End Select
    End Sub

    ''' <summary>Writes one value (TYPE_VARBYTE), converting it to this type; DBNull/Nothing is NULL.</summary>
    Public Sub WriteValue(w As BinaryWriter, v As Object)
        Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case Tds
            Case NVARCHAR, BIGVARBIN
                Dim data As Byte() = Nothing
                If Not isNull Then
                    If Tds = NVARCHAR Then
                        data = Encoding.Unicode.GetBytes(ToText(v))
                    ElseIf TypeOf v Is Guid Then
                        data = DirectCast(v, Guid).ToByteArray()
                    ElseIf TypeOf v Is String Then
                        data = Encoding.UTF8.GetBytes(DirectCast(v, String))
                    Else
                        data = DirectCast(v, Byte())
                    End If
                End If
                If Len = PLP Then
                    If isNull Then
                        w.Write(ULong.MaxValue)
                    Else
                        w.Write(CULng(data.Length))
                        If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                        w.Write(0)
                    End If
                ElseIf isNull Then
                    w.Write(UShort.MaxValue)
                Else
                    w.Write(CUShort(data.Length)) : w.Write(data)
                End If
                Return
        End Select
        If isNull Then w.Write(CByte(0)) : Return
        Select Case Tds
            Case INTN
                w.Write(CByte(Len))
                Dim n As Long = Convert.ToInt64(v, CultureInfo.InvariantCulture)
                Select Case Len
                    Case 1 : w.Write(CByte(n))
                    Case 2 : w.Write(CShort(n))
                    Case 4 : w.Write(CInt(n))
                    Case Else : w.Write(n)
                End Select
            Case BITN
                w.Write(CByte(1)) : w.Write(CByte(If(Convert.ToBoolean(v, CultureInfo.InvariantCulture), 1, 0)))
            Case FLTN
                w.Write(CByte(Len))
                If Len = 4 Then w.Write(Convert.ToSingle(v, CultureInfo.InvariantCulture)) Else w.Write(Convert.ToDouble(v, CultureInfo.InvariantCulture))
            Case DECIMALN
                Dim d As Decimal = Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture), Scale)
                Dim whole As Decimal = Math.Abs(d)
                For i As Integer = 1 To Scale
                    whole *= 10D
                Next
                Dim bits As Integer() = Decimal.GetBits(Decimal.Truncate(whole))
                w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1)))
                w.Write(bits(0)) : w.Write(bits(1)) : w.Write(bits(2)) : w.Write(0)
            Case DATETIMN
                Dim dt As DateTime = ToDate(v)
                Dim days As Integer = CInt((dt.Date - Day0).TotalDays)
                Dim ticks As Long = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                w.Write(CByte(8)) : w.Write(days) : w.Write(CUInt(ticks))
            Case GUIDTYPE
                Dim g As Guid
                If TypeOf v Is Guid Then
                    g = DirectCast(v, Guid)
                ElseIf TypeOf v Is Byte() Then
                    g = New Guid(DirectCast(v, Byte()))
                Else
                    g = New Guid(v.ToString())
                End If
                w.Write(CByte(16)) : w.Write(g.ToByteArray())
        End Select
    End Sub

    Private Shared Function ToText(v As Object) As String
        If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(v, Byte()))
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return DirectCast(v, DateTime)
        Return DateTime.Parse(v.ToString(), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reads a parameter's TYPE_INFO and value (RPC ParamMetaData after name and status).</summary>
    Public Shared Function ReadParam(r As PayloadReader, ByRef value As Object) As ColType
        Dim t As Byte = r.ReadByte()
        Dim ct As ColType
        value = DBNull.Value
        Select Case t
            ' ReadParam accepts only the type codes listed in this Select. Any other parameter
            ' type reaches the Case Else below and throws NotSupportedException. SQL Server itself
            ' accepts further RPC parameter types.
            Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3D ' fixed-length: INT1 BIT INT2 INT4 INT8 FLT4 FLT8 DATETIME
                Dim n As Integer = If(t = &H30 OrElse t = &H32, 1, If(t = &H34, 2, If(t = &H38 OrElse t = &H3B, 4, 8)))
                ct = FromWire(t, n)
                value = ct.Decode(r.ReadBytes(n))
            Case INTN, BITN, FLTN, DATETIMN, GUIDTYPE
                ct = New ColType(t, r.ReadByte())
                Dim n As Integer = r.ReadByte()
                If n > 0 Then value = New ColType(t, n).Decode(r.ReadBytes(n))
            Case DECIMALN, &H6C
                r.ReadByte()
                ct = New ColType(DECIMALN, 17, r.ReadByte(), r.ReadByte())
                Dim n As Integer = r.ReadByte()
                If n > 0 Then value = ct.Decode(r.ReadBytes(n))
            Case NVARCHAR, &HA7, &HEF, &HAF, BIGVARBIN, &HAD
                Dim maxLen As Integer = r.ReadUShort()
                Dim isText As Boolean = t <> BIGVARBIN AndAlso t <> &HAD
                ' The parameter's collation is skipped and never used. Single-byte text is always
                ' decoded with one fixed code page (see DecodeBytes), whereas SQL Server takes the
                ' code page from the collation.
                If isText Then r.ReadBytes(5)
                ' Any text or binary parameter that is not PLP is recorded with a length of 8000,
                ' whatever maximum length the client declared.
                ct = New ColType(If(isText, NVARCHAR, BIGVARBIN), If(maxLen = PLP, PLP, If(isText, 8000, 8000)))
                Dim data As Byte()
                If maxLen = PLP Then data = r.ReadPlp() Else data = r.ReadUShortBytes()
                If data IsNot Nothing Then value = DecodeBytes(t, data)
            Case &H63, &H23, &H22 ' NTEXT TEXT IMAGE
                r.ReadInt()
                If t <> &H22 Then r.ReadBytes(5)
                ct = New ColType(If(t = &H22, BIGVARBIN, NVARCHAR), PLP)
                Dim n As Integer = r.ReadInt()
                If n >= 0 Then value = DecodeBytes(t, r.ReadBytes(n))
            Case Else
                Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported by the stand-in")
        End Select
        Return ct
    End Function

    Private Shared Function FromWire(t As Byte, n As Integer) As ColType
        Select Case t
            Case &H32 : Return New ColType(BITN, 1)
            Case &H3B, &H3E : Return New ColType(FLTN, n)
            Case &H3D : Return New ColType(DATETIMN, 8)
            Case Else : Return New ColType(INTN, n)
        End Select
    End Function

    Private Shared Function DecodeBytes(t As Byte, data As Byte()) As Object
        Select Case t
            Case NVARCHAR, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(28591).GetString(data)
            Case Else : Return data
        End Select
    End Function

    ''' <summary>Decodes a fixed-size value of this (byte-length) type.</summary>
    Private Function Decode(b As Byte()) As Object
        Select Case Tds
            Case INTN
                Select Case b.Length
                    Case 1 : Return CInt(b(0))
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case BITN : Return b(0) <> 0
            Case FLTN : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case GUIDTYPE : Return New Guid(b)
            Case DATETIMN
                If b.Length = 4 Then Return Day0.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Dim ms As Long = CLng(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
                Return Day0.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(ms)
            Case DECIMALN
                Dim words(3) As Integer
                For i As Integer = 0 To Math.Min(3, (b.Length - 1) \ 4 - 1)
                    words(i) = BitConverter.ToInt32(b, 1 + 4 * i)
                Next
                Return New Decimal(words(0), words(1), words(2), b(0) = 0, Scale)
        End Select
        Return b
    End Function

End Class

''' <summary>Reads little-endian values from a request payload.</summary>
Friend Class PayloadReader
    Public ReadOnly Data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), pos As Integer)
        Me.Data = data : Me.Pos = pos
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property

    Public Function ReadByte() As Byte
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Public Function ReadUShort() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Public Function ReadInt() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function

    Public Function ReadBytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Data, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Public Function ReadUnicode(chars As Integer) As String
        Return Encoding.Unicode.GetString(ReadBytes(chars * 2))
    End Function

    ''' <summary>USHORT length then bytes; 0xFFFF is NULL (Nothing).</summary>
    Public Function ReadUShortBytes() As Byte()
        Dim n As Integer = ReadUShort()
        If n = &HFFFF Then Return Nothing
        Return ReadBytes(n)
    End Function

    ''' <summary>Partially length-prefixed bytes; NULL gives Nothing.</summary>
    Public Function ReadPlp() As Byte()
        Dim total As ULong = BitConverter.ToUInt64(Data, Pos)
        Pos += 8
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n As Integer = ReadInt()
            If n = 0 Then Exit Do
            ms.Write(Data, Pos, n)
            Pos += n
        Loop
        Return ms.ToArray()
    End Function
End Class

''' <summary>Collects the tokens of one response.</summary>
Friend Class TokenWriter
    Public Const TOKDONE As Byte = &HFD, TOKDONEPROC As Byte = &HFE, TOKDONEINPROC As Byte = &HFF
    Public Const MORE As Integer = &H1, ERR As Integer = &H2, DONECOUNT As Integer = &H10, ATTN As Integer = &H20

    Public ReadOnly Buffer As New MemoryStream()
    Public ReadOnly W As BinaryWriter
    Private _pending As Long = Long.MinValue

    Public Sub New()
        W = New BinaryWriter(Buffer, Encoding.Unicode)
    End Sub

    Public Sub BVarChar(s As String)
        W.Write(CByte(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub Done(token As Byte, status As Integer, count As Long)
        ' CurCmd is always written as 0, while SQL Server fills in the kind of the current
        ' statement.
        W.Write(token) : W.Write(CUShort(status)) : W.Write(CUShort(0)) : W.Write(Math.Max(count, 0L))
    End Sub

    ''' <summary>Ends a statement: inside a procedure at once (DONEINPROC), in a batch the DONE waits until it
    ''' is known whether more follows. count &lt; 0 means no row count.</summary>
    Public Sub StatementDone(inProc As Boolean, count As Long)
        If inProc Then
            Done(TOKDONEINPROC, MORE Or If(count >= 0, DONECOUNT, 0), count)
        Else
            Flush()
            _pending = count
        End If
    End Sub

    ''' <summary>Writes a waiting batch DONE with the MORE bit.</summary>
    Public Sub Flush()
        If _pending <> Long.MinValue Then Done(TOKDONE, MORE Or If(_pending >= 0, DONECOUNT, 0), _pending)
        _pending = Long.MinValue
    End Sub

    ''' <summary>Final DONE of a batch.</summary>
    Public Sub FinishBatch(failed As Boolean)
        Dim c As Long = If(_pending = Long.MinValue, -1, _pending)
        _pending = Long.MinValue
        Done(TOKDONE, If(failed, ERR, 0) Or If(c >= 0, DONECOUNT, 0), c)
    End Sub

    Private Sub WithLength(body As Action(Of BinaryWriter))
        Dim ms As New MemoryStream()
        Dim bw As New BinaryWriter(ms, Encoding.Unicode)
        body(bw)
        bw.Flush()
        W.Write(CUShort(ms.Length)) : W.Write(ms.ToArray())
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        W.Write(CByte(&HE3))
        WithLength(Sub(bw)
                       bw.Write(type)
                       bw.Write(CByte(newValue.Length)) : bw.Write(Encoding.Unicode.GetBytes(newValue))
                       bw.Write(CByte(oldValue.Length)) : bw.Write(Encoding.Unicode.GetBytes(oldValue))
                   End Sub)
    End Sub

    Public Sub EnvChangeBytes(type As Byte, newValue As Byte())
        W.Write(CByte(&HE3))
        WithLength(Sub(bw)
                       bw.Write(type)
                       bw.Write(CByte(newValue.Length)) : bw.Write(newValue) : bw.Write(CByte(0))
                   End Sub)
    End Sub

    Public Sub LoginAck(progName As String)
        W.Write(CByte(&HAD))
        WithLength(Sub(bw)
                       bw.Write(CByte(1))
                       bw.Write(New Byte() {&H74, 0, 0, &H4})
                       bw.Write(CByte(progName.Length)) : bw.Write(Encoding.Unicode.GetBytes(progName))
                       bw.Write(New Byte() {15, 0, &H7, &HD0})
                   End Sub)
    End Sub

    Public Sub ErrorToken(number As Integer, message As String)
        Flush()
        W.Write(CByte(&HAA))
        WithLength(Sub(bw)
                       bw.Write(number) : bw.Write(CByte(1)) : bw.Write(CByte(16))
                       bw.Write(CUShort(message.Length)) : bw.Write(Encoding.Unicode.GetBytes(message))
                       Dim server As String = "SqlServerStandIn"
                       bw.Write(CByte(server.Length)) : bw.Write(Encoding.Unicode.GetBytes(server))
                       bw.Write(CByte(0)) : bw.Write(1)
                   End Sub)
    End Sub

    Public Sub ColMetadata(cols As IList(Of ColType), names As IList(Of String))
        Flush()
        W.Write(CByte(&H81)) : W.Write(CUShort(cols.Count))
        For i As Integer = 0 To cols.Count - 1
            ' UserType is always 0 and the column flags always mark the column as nullable. SQL
            ' Server sends the real flags of each column.
            W.Write(0) : W.Write(CUShort(1))
            cols(i).WriteInfo(W)
            BVarChar(names(i))
        Next
    End Sub

    Public Sub Row(cols As IList(Of ColType), values As Object())
        W.Write(CByte(&HD1))
        For i As Integer = 0 To cols.Count - 1
            cols(i).WriteValue(W, values(i))
        Next
    End Sub

    Public Sub ReturnStatus(value As Integer)
        W.Write(CByte(&H79)) : W.Write(value)
    End Sub

    Public Sub ReturnValue(ordinal As Integer, name As String, col As ColType, value As Object)
        W.Write(CByte(&HAC)) : W.Write(CUShort(ordinal)) : BVarChar(name) : W.Write(CByte(1))
        W.Write(0) : W.Write(CUShort(1))
        col.WriteInfo(W)
        col.WriteValue(W, value)
    End Sub
End Class
