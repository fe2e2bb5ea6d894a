' Wraps a growable byte array in a mutable buffer that is built up by appending or prepending, cut
' down from the front or end, searched, split into new appenders, and rendered as text in several
' forms. Every operation works on the single field _buff. Growth and shrinking go through
' Array.Resize, which puts a new array in _buff, so an array taken earlier through Buff may no
' longer be the live one after such a call. Methods that take bytes out, such as RemoveStart and
' the Split methods, copy them into fresh ByteAppender instances. Most string conversions use
' ASCII, while GetencodeString, GetUTF8String and the URL properties use other encodings.
Imports System.IO

Namespace Bytes
Public Class ByteAppender
    ''' <summary>
    ''' Holds all of the appender's bytes. Its length is the logical length, with no separate count
    ''' or spare capacity, so each append reallocates.
    ''' </summary>
    Protected _buff As Byte()
    ''' <summary>
    ''' Creates a buffer of len zero bytes; the Long overload below does the same for a 64-bit
    ''' count.
    ''' </summary>
    Public Sub New(ByVal len As Integer)
        _buff = Array.CreateInstance(GetType(Byte), len)
    End Sub

    Public Sub New(len As Long)
        _buff = Array.CreateInstance(GetType(Byte), len)
    End Sub

    Public Sub New()
        _buff = Array.CreateInstance(GetType(Byte), 0)
    End Sub
    ''' <summary>
    ''' Copies at most LenRequired bytes from the start of buff. A larger LenRequired is clamped to
    ''' buff.Length, so a 5-byte buff with LenRequired 8 gives 5 bytes.
    ''' </summary>
    Public Sub New(ByVal buff As Byte(), ByVal LenRequired As Integer)
        LenRequired = Math.Min(buff.Length, LenRequired)
        _buff = Array.CreateInstance(GetType(Byte), LenRequired)
        Array.Copy(buff, 0, _buff, 0, LenRequired)
    End Sub

    ''' <summary>
    ''' Keeps buff itself rather than a copy, so writes through either reference show in both until
    ''' a resize replaces _buff.
    ''' </summary>
    Public Sub New(ByVal buff As Byte())
        _buff = buff
    End Sub
    ''' <summary>
    ''' The ASCII encoder turns characters outside ASCII into '?'.
    ''' </summary>
    Public Sub New(ByVal str As String)
        _buff = System.Text.Encoding.ASCII.GetBytes(str)
    End Sub

    ''' <summary>
    ''' The reader works over the current array. Bytes appended later are not seen, because
    ''' appending replaces _buff with a new array.
    ''' </summary>
    Public Function GetBinaryReader() As BinaryReader
        Dim mystream As New MemoryStream(_buff)
        GetBinaryReader = New System.IO.BinaryReader(mystream)
    End Function

    ''' <summary>
    ''' Returns True for an empty buffer, since no byte differs.
    ''' </summary>
    Public Function OnlyContains(bt As Byte)
        For Each abt In _buff
            If abt <> bt Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Cuts the buffer into consecutive pieces of nsize bytes, with the last piece holding the
    ''' rest; for example, 10 bytes with nsize 4 give pieces of 4, 4 and 2. pos only advances when
    ''' nsize is positive, and the buffer itself is left unchanged.
    ''' </summary>
    Public Overridable Function SplitBySize(nsize As Integer) As List(Of ByteAppender)
        Dim bapp As ByteAppender
        Dim pos As Integer
        Dim buff As Byte()
        Dim endpos As Integer
        SplitBySize = New List(Of ByteAppender)
        Do While pos < _buff.Count
            endpos = Math.Min(pos + nsize, _buff.Count)
            buff = GetBuffAt(pos, endpos - pos)
            bapp = New ByteAppender(buff)
            SplitBySize.Add(bapp)
            pos = endpos
        Loop
    End Function

    ''' <summary>
    ''' Drops every zero byte and keeps the others in order, so {5,0,7,0} becomes {5,7}. buff2
    ''' collects the kept bytes and newpos counts them before _buff is shrunk and refilled.
    ''' </summary>
    Public Sub clearZeros()
        Dim buff2 As Byte() = Array.CreateInstance(GetType(Byte), _buff.Length)
        Dim newpos As Integer = 0
        For i = 0 To _buff.Length - 1
            If _buff(i) <> 0 Then
                buff2(newpos) = Buff(i)
                newpos += 1
            End If
        Next
        Array.Resize(_buff, newpos)
        Array.Copy(buff2, _buff, newpos)
    End Sub

    ''' <summary>
    ''' Wraps the single byte at byteNum in a BitArray whose index 0 is that byte's least
    ''' significant bit, so 6 gives False, True, True, then False for the rest.
    ''' </summary>
    Public Function GetBitArray(byteNum As Integer) As BitArray
        Dim buff(0) As Byte
        buff(0) = _buff(byteNum)
        GetBitArray = New BitArray(buff)
    End Function

    Public Sub Clear()
        ' ReDim with upper bound -1 leaves an empty array, not Nothing.
        ReDim _buff(-1)
    End Sub
    ''' <summary>
    ''' Splits off the first len bytes, clamped to the buffer length, into a new appender and keeps
    ''' the rest here. For example, 10 bytes with len 4 returns 4 and leaves 6, and a len at or over
    ''' the length empties this buffer.
    ''' </summary>
    Public Function RemoveStart1(len As Integer) As ByteAppender
        len = Math.Min(_buff.Length, len)
        Dim nretbuff As Byte() = _buff.Take(len).ToArray
        If _buff.Length > len Then
            _buff = GetBuffAt(len, _buff.Length - len)
        Else
            _buff = Array.CreateInstance(GetType(Byte), 0)
        End If
        RemoveStart1 = New ByteAppender(nretbuff)
    End Function

    ''' <summary>
    ''' Makes the same split as above, but the removed bytes go into a new t made with its
    ''' parameterless constructor and filled through Append, so subclasses get their own type back.
    ''' </summary>
    Public Function RemoveStart1(Of t As {ByteAppender, New})(len As Integer) As t
        len = Math.Min(_buff.Length, len)
        Dim nretbuff As Byte() = _buff.Take(len).ToArray
        If _buff.Length > len Then
            _buff = GetBuffAt(len, _buff.Length - len)
        Else
            _buff = Array.CreateInstance(GetType(Byte), 0)
        End If
        RemoveStart1 = New t
        RemoveStart1.Append(nretbuff)
    End Function

    ''' <summary>
    ''' Makes the same split again: the removed bytes are copied into buff2 and the rest is moved to
    ''' the front of _buff. spot records how far the steps got, an exception is only logged when
    ''' logger is set, and buff2 is returned in whatever state it reached.
    ''' </summary>
    Public Function RemoveStart(len As Integer, logger As Logging.LoggingClass) As ByteAppender
        len = Math.Min(_buff.Length, len)
        Dim buff2 As Byte() = New Byte() {}
        Dim newlen As Integer
        Dim buff As Byte() = New Byte() {}
        Dim spot As Short
        Try
            buff2 = Array.CreateInstance(GetType(Byte), len)
            Array.Copy(_buff, 0, buff2, 0, len)
            newlen = _buff.Length - len
            spot = 1
            If newlen > 0 Then
                buff = Array.CreateInstance(GetType(Byte), newlen)
                Array.Copy(_buff, len, buff, 0, newlen)
                spot = 2
                Array.Resize(_buff, newlen)
                Array.Copy(buff, _buff, newlen)
                spot = 3
            ElseIf newlen = 0 Then
                Array.Resize(_buff, 0)
            End If
        Catch ex As Exception
            If logger IsNot Nothing Then logger.LogAlways("exception " & _buff.Length & " " & newlen & " " & buff2.Length & " " & buff.Length & " pos " & spot)
        End Try
        RemoveStart = New ByteAppender(buff2)
    End Function
    ''' <summary>
    ''' Truncates at the first zero byte, so {65,66,0,67} becomes {65,66}. When no zero is found,
    ''' the For loop leaves i at _buff.Length, so the resize keeps everything.
    ''' </summary>
    Public Sub StripNulls()
        Dim i As Integer
        For i = 0 To _buff.Length - 1
            If _buff(i) = 0 Then
                Exit For
            End If
        Next
        Array.Resize(_buff, i)
    End Sub

    ''' <summary>
    ''' Resets to an empty array; Clear does the same with ReDim.
    ''' </summary>
    Public Sub InitBytes()
        _buff = Array.CreateInstance(GetType(Byte), 0)
    End Sub

    ''' <summary>
    ''' Each returned piece ends with the matching byte, so {1,0,2,0,3} split on 0 gives {1,0} and
    ''' {2,0}, and bytes after the last match are not returned. lastconditionpos marks the previous
    ''' match and starts at -1, so the first piece begins at index 0.
    ''' </summary>
    Public Function SplitbyByte(btfind As Byte) As List(Of ByteAppender)
        SplitbyByte = New List(Of ByteAppender)
        Dim newbuff As Byte()
        Dim ba As New ByteAppender
        Dim lastconditionpos As Integer = -1
        Dim currpos As Integer
        For Each abt In _buff
            If abt = btfind Then
                newbuff = GetBuffAt(lastconditionpos + 1, currpos - lastconditionpos)
                ba = New ByteAppender(newbuff)
                SplitbyByte.Add(ba)
                lastconditionpos = currpos
            End If
            currpos += 1
        Next
    End Function


    ''' <summary>
    ''' Adds len zero bytes at the end.
    ''' </summary>
    Public Sub ExtendBuffer(len As Integer)
        Array.Resize(_buff, len + _buff.Length)
    End Sub

    ''' <summary>
    ''' Sets the length directly: a smaller len drops bytes from the end, and a larger one pads with
    ''' zeros.
    ''' </summary>
    Public Sub Resize(len As Integer)
        Array.Resize(_buff, len)
    End Sub

    ''' <summary>
    ''' Finds the first place where all of buff occurs. Array.IndexOf locates each candidate for
    ''' buff(0) and the inner loop checks the rest: for _buff {1,2,1,3} and buff {1,3}, the
    ''' candidate at 0 fails on 2 and the one at 2 matches, so 2 is returned. A candidate whose
    ''' match would run past the end returns -1 at once, since any later candidate would run out
    ''' too. buff must hold at least one byte.
    ''' </summary>
    Public Function IndexOf(buff As Byte()) As Integer
        Dim spos As Integer = -1
        Dim bfound As Boolean
        Do
            spos = Array.IndexOf(_buff, buff(0), spos + 1)
            If spos < 0 Then Return -1
            bfound = True
            For i = 1 To buff.Length - 1
                If _buff.Length > spos + i Then
                    If _buff(spos + i) = buff(i) Then

                    Else
                        bfound = False
                        Exit For
                    End If
                Else
                    Return -1
                End If
            Next
        Loop While bfound = False
        Return spos
    End Function

    Public Function IndexOf(bt As Byte) As Integer
        Return Array.IndexOf(_buff, bt)
    End Function


    ''' <summary>
    ''' Finds str as ASCII bytes from Startindex. On a mismatch, i steps back by the number of bytes
    ''' already matched, and the loop increment then restarts one past where the attempt began. For
    ''' 'aab' and 'ab', the attempt at 0 fails at 1 and the one at 1 succeeds, so 1 is returned.
    ''' </summary>
    Public Function GetIndexOf(ByVal str As String, Optional Startindex As Integer = 0) As Integer
        Dim compareindex As Integer
        If Startindex > Buff.Length - 1 Then Return -1
        For i As Integer = Startindex To _buff.Length - 1
            If _buff(i) = Asc(str(compareindex)) Then
                compareindex += 1
                If compareindex = str.Length Then Return i - compareindex + 1
            Else
                i -= compareindex
                compareindex = 0
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Like GetIndexOf, but keeps scanning after each hit and returns the start of the last one.
    ''' compareindex is the index of the last matched character, or -1 for none. After a full match,
    ''' i steps back to that match's start so overlapping hits are tried too. For 'abab' and 'ab'
    ''' the hits end at 1 and 3, so 3 - 2 + 1 = 2 is returned.
    ''' </summary>
    Public Function GetLastIndexOf(ByVal str As String, Optional Startindex As Integer = 0) As Integer
        Dim compareindex As Integer = -1
        Dim lastendpos As Integer = -1
        For i As Integer = Startindex To _buff.Length - 1
            If _buff(i) = Asc(str(compareindex + 1)) Then
                compareindex += 1
                If compareindex = str.Length - 1 Then
                    lastendpos = i
                    i -= compareindex
                    compareindex = -1
                End If
            Else
                i -= compareindex + 1
                compareindex = -1
            End If
        Next
        If lastendpos >= 0 Then Return lastendpos - str.Length + 1 Else Return -1
    End Function

    ''' <summary>
    ''' Splits the text at the first chr that follows some collected text, giving at most two
    ''' strings: the bytes before it (without leading chr bytes) and everything after it. For
    ''' example, 'key=a=b' on '=' gives 'key' and 'a=b'. If no such chr is found, the loop ends with
    ''' i equal to the length and the whole buffer comes back as one string; an empty remainder is
    ''' not added.
    ''' </summary>
    Public Function SplitfromFirstChar(chr As Char) As List(Of String)
        SplitfromFirstChar = New List(Of String)
        Dim strcolleted As String = ""
        Dim i As Integer
        Dim stopped As Boolean
        For i = 0 To _buff.Length - 1
            If _buff(i) = Asc(chr) Then
                If strcolleted.Length > 0 AndAlso stopped = False Then
                    SplitfromFirstChar.Add(strcolleted)
                    Exit For
                End If

            Else
                strcolleted &= ChrW(_buff(i))
            End If
        Next
        If i < _buff.Length Then
            strcolleted = GetStringAtEnd(i + 1)
        Else
            strcolleted = Me.GetString
        End If
        If strcolleted.Length > 0 Then
            SplitfromFirstChar.Add(strcolleted)
        End If
    End Function

    ''' <summary>
    ''' Grows the array by one and writes bt at the new last index; Append(Byte) does the same.
    ''' </summary>
    Public Sub AppendByte(bt As Byte)
        Array.Resize(_buff, 1 + _buff.Length)
        _buff(_buff.Length - 1) = bt
    End Sub

    ''' <summary>
    ''' Appends str wrapped in double quotes (Chr(34)). Nothing adds nothing, not even the quotes.
    ''' </summary>
    Public Sub AppendIC(ByVal str As String)
        If str IsNot Nothing Then
            Dim buff As Byte() = System.Text.Encoding.ASCII.GetBytes(Chr(34) & str & Chr(34))
            Append(buff)
        End If
    End Sub
    Public Sub Append(bt As Byte)
        Array.Resize(_buff, 1 + _buff.Length)
        _buff(_buff.Length - 1) = bt
    End Sub
    ''' <summary>
    ''' Appends the four bytes BitConverter gives for ival in the machine's byte order, so 1 on a
    ''' little-endian system adds {1,0,0,0}.
    ''' </summary>
    Public Sub Append(ival As Integer)
        Dim buff As Byte() = System.BitConverter.GetBytes(ival)
        Append(buff)
    End Sub

    Public Sub Append(ByVal str As String)
        If str IsNot Nothing Then
            Dim buff As Byte() = System.Text.Encoding.ASCII.GetBytes(str)
            Append(buff)
        End If
    End Sub

    ''' <summary>
    ''' Resizes first and then copies appbuff into the tail, which starts at the new length minus
    ''' appbuff.Length. Nothing is ignored.
    ''' </summary>
    Public Sub Append(appbuff() As Byte)
        If appbuff IsNot Nothing Then
            Array.Resize(_buff, appbuff.Length + _buff.Length)
            Array.Copy(appbuff, 0, _buff, _buff.Length - appbuff.Length, appbuff.Length)
        End If
    End Sub
    ''' <summary>
    ''' Restores an empty array if _buff is Nothing, as after Destroy, before copying ba's bytes
    ''' onto the end.
    ''' </summary>
    Public Overridable Sub Append(ba As ByteAppender)
        If ba IsNot Nothing Then
            If _buff Is Nothing Then _buff = Array.CreateInstance(GetType(Byte), 0)
            Array.Resize(_buff, ba.Length + _buff.Length)
            Array.Copy(ba._buff, 0, _buff, _buff.Length - ba.Length, ba.Length)
        End If
    End Sub


    ''' <summary>
    ''' Gives an independent copy of the current bytes, so Prepend can keep them while _buff is
    ''' replaced.
    ''' </summary>
    Private Function CreateTempBuff() As Byte()
        Dim nbuff() As Byte = Array.CreateInstance(GetType(Byte), _buff.Length)
        Array.Copy(_buff, nbuff, _buff.Length)
        Return nbuff
    End Function
    ''' <summary>
    ''' Puts ba's bytes in front. The old bytes are saved, _buff takes ba's array, Array.Resize
    ''' makes room for both, and the saved bytes are copied in after ba.Length. For ba {1,2} and
    ''' this {3}, the result is {1,2,3}.
    ''' </summary>
    Public Sub Prepend(ba As ByteAppender)
        If ba IsNot Nothing Then
            Dim nbuff() As Byte = CreateTempBuff()
            _buff = ba._buff
            Array.Resize(_buff, ba.Length + nbuff.Length)
            Array.Copy(nbuff, 0, _buff, ba.Length, nbuff.Length)
        End If
    End Sub

    ''' <summary>
    ''' Zeroes the old array before dropping it, so any reference to it taken through Buff reads
    ''' only zeros afterwards.
    ''' </summary>
    Public Sub ZeroiseBufflen()
        Array.Clear(_buff, 0, _buff.Length)
        Array.Resize(_buff, 0)
    End Sub

    ''' <summary>
    ''' Returns the live array, not a copy; writes through it change this appender until the next
    ''' resize.
    ''' </summary>
    Public ReadOnly Property Buff() As Byte()
        Get
            Return _buff
        End Get
    End Property

    Public ReadOnly Property Length As Integer
        Get
            Return _buff.Length
        End Get
    End Property
    ''' <summary>
    ''' Reads four bytes from pos with BitConverter in the machine's byte order, so pos + 4 must not
    ''' exceed Length.
    ''' </summary>
    Public Function GetIntAt(pos As Integer)
        Return BitConverter.ToInt32(_buff, pos)
    End Function
    ''' <summary>
    ''' Copies the last len bytes; len must not exceed Length, or the start index goes negative and
    ''' Array.Copy throws.
    ''' </summary>
    Public Function GetLastBuff(len As Integer) As Byte()
        Dim buff As Byte() = Array.CreateInstance(GetType(Byte), len)
        Array.Copy(_buff, _buff.Length - len, buff, 0, len)
        Return buff
    End Function

    ''' <summary>
    ''' Copies len bytes starting at pos, and the range must lie inside the buffer. The Integer
    ''' overload below does the same.
    ''' </summary>
    Public Function GetBuffAt(pos As Long, len As Long) As Byte()
        Dim buff As Byte() = Array.CreateInstance(GetType(Byte), len)
        Array.Copy(_buff, pos, buff, 0, len)
        Return buff
    End Function

    Public Function GetBuffAt(pos As Integer, len As Integer) As Byte()
        Dim buff As Byte() = Array.CreateInstance(GetType(Byte), len)
        Array.Copy(_buff, pos, buff, 0, len)
        Return buff
    End Function

    ''' <summary>
    ''' Copies from pos to the end; pos equal to Length gives an empty array.
    ''' </summary>
    Public Function GetBuffendAt(pos As Integer) As Byte()
        Dim len As Integer = _buff.Length - pos
        Dim buff As Byte() = Array.CreateInstance(GetType(Byte), len)
        Array.Copy(_buff, pos, buff, 0, len)
        Return buff
    End Function


    ''' <summary>
    ''' Clamps len to the bytes left after pos and writes the clamped value back through ByRef, so
    ''' the caller learns how many bytes were copied. For example, pos 8 with len 5 on 10 bytes
    ''' copies 2 and sets len to 2.
    ''' </summary>
    Public Function GetBuffMaxAt(pos As Integer, ByRef len As Integer) As Byte()
        len = Math.Min(_buff.Length - pos, len)
        Dim buff As Byte() = Array.CreateInstance(GetType(Byte), len)
        Array.Copy(_buff, pos, buff, 0, len)
        Return buff
    End Function
    ''' <summary>
    ''' Decodes from pos to the end as ASCII.
    ''' </summary>
    Public Overridable Function GetStringAtEnd(pos As Integer) As String
        Dim len As Integer = _buff.Length - pos
        Dim buff As Byte() = GetBuffAt(pos, len)
        Return System.Text.Encoding.ASCII.GetString(buff)
    End Function
    ''' <summary>
    ''' Builds a one-line view: LF and CR become spaces, zero bytes become the character '0', and
    ''' other bytes go through Chr.
    ''' </summary>
    Public Function GetCrSpaced() As String
        GetCrSpaced = ""
        For Each bt In _buff
            If bt = 10 Then
                GetCrSpaced += " "
            ElseIf bt = 13 Then
                GetCrSpaced += " "
            ElseIf bt = 0 Then
                GetCrSpaced += "0"
            Else
                GetCrSpaced += Chr(bt)
            End If
        Next
    End Function
    ''' <summary>
    ''' Renders up to len bytes from pos, showing LF, CR and zero as the escapes \n, \r and \0.
    ''' Indexes past the end are skipped, so a range running off the end just yields a shorter
    ''' string.
    ''' </summary>
    Public Function GetCPlusPlusStringAt(pos As Integer, len As Integer) As String
        Dim bt As Byte
        GetCPlusPlusStringAt = ""
        For i = pos To pos + len - 1
            If i < _buff.Length Then
                bt = _buff(i)
                If bt = 10 Then
                    GetCPlusPlusStringAt &= "\n"
                ElseIf bt = 13 Then
                    GetCPlusPlusStringAt &= "\r"
                ElseIf bt = 0 Then
                    GetCPlusPlusStringAt &= "\0"
                Else
                    GetCPlusPlusStringAt &= Chr(bt)
                End If
            End If
        Next
    End Function


    Public Overridable Function GetStringAt(pos As Integer, len As Integer) As String
        Dim buff As Byte() = GetBuffAt(pos, len)
        Return System.Text.Encoding.ASCII.GetString(buff)
    End Function


    ''' <summary>
    ''' Lists each byte as a decimal with at least two digits, separated by spaces, so {5,200} gives
    ''' '05 200'.
    ''' </summary>
    Public Shared Function GetBytestring(buff As Byte()) As String
        GetBytestring = ""
        For i = 0 To buff.Length - 1
            If i > 0 Then
                GetBytestring &= " " & Format(buff(i), "00")
            Else
                GetBytestring = Format(buff(i), "00")
            End If
        Next
    End Function
    ''' <summary>
    ''' Gives two-digit uppercase hex for one byte, so 10 gives '0A'.
    ''' </summary>
    Private Function gethx(bt As Byte)
        Dim strhx As String = Hex(bt)
        If strhx.Length = 1 Then
            Return "0" & strhx
        Else
            gethx = strhx
        End If
    End Function

    ''' <summary>
    ''' Hex dump with bytes separated by single spaces, so {10,255} gives '0A FF'.
    ''' </summary>
    Public Function GetHexBytestring() As String
        GetHexBytestring = ""
        For i = 0 To _buff.Length - 1
            If i > 0 Then
                GetHexBytestring += " " & gethx(_buff(i))
            Else
                GetHexBytestring = gethx(_buff(i))
            End If
        Next
    End Function
    Public Function GetBytestring() As String
        Return GetBytestring(_buff)
    End Function
    ''' <summary>
    ''' Uses the same escaping as GetCPlusPlusStringAt over the whole buffer. With bignorezeros set,
    ''' zero bytes are left out instead of shown as \0.
    ''' </summary>
    Public Function GetCPlusPlusString(Optional bignorezeros As Boolean = False) As String
        Dim bt As Byte
        GetCPlusPlusString = ""
        For Each bt In _buff
            If bt = 10 Then
                GetCPlusPlusString &= "\n"
            ElseIf bt = 13 Then
                GetCPlusPlusString &= "\r"
            ElseIf bt = 0 Then
                If bignorezeros = False Then GetCPlusPlusString &= "\0"
            Else
                GetCPlusPlusString &= Chr(bt)
            End If
        Next
    End Function
    ''' <summary>
    ''' Removes len bytes from the end by cutting to Length - len. A len above Length gives a
    ''' negative size, which Array.Resize rejects.
    ''' </summary>
    Public Sub CutOffEnd(len As Integer)
        len = _buff.Length - len
        Cut(len)
    End Sub

    ''' <summary>
    ''' Only shortens: a len at or above the current length leaves the buffer as it is.
    ''' </summary>
    Public Overridable Sub Cut(len As Integer)
        If _buff.Length > len Then
            Array.Resize(_buff, len)
        End If
    End Sub
    Public ReadOnly Property GetString() As String
        Get
            Return System.Text.Encoding.ASCII.GetString(_buff)
        End Get
    End Property
    ''' <summary>
    ''' Replaces every zero byte except the final one with a space (32) before decoding, so
    ''' {65,0,66,0} reads as 'A B' plus a trailing zero character. The change is made in _buff
    ''' itself, so the buffer stays altered afterwards.
    ''' </summary>
    Public Function GetstringNoZeros() As String
        For i = 0 To _buff.Length - 1
            If i <> _buff.Length - 1 AndAlso _buff(i) = 0 Then
                _buff(i) = 32
            End If
        Next
        Return System.Text.Encoding.ASCII.GetString(_buff)
    End Function
    ''' <summary>
    ''' URL-encodes the raw bytes with HttpUtility; GetUrlDecoded below reverses the escapes and
    ''' reads the result as UTF-8.
    ''' </summary>
    Public ReadOnly Property GetUrlEncoded As String
        Get
            Return System.Web.HttpUtility.UrlEncode(_buff)
        End Get
    End Property
    Public ReadOnly Property GetUrlDecoded As String
        Get
            Return System.Web.HttpUtility.UrlDecode(_buff, System.Text.Encoding.UTF8)
        End Get
    End Property
    ''' <summary>
    ''' Formats a byte as '/', two uppercase hex digits and a trailing space, so 7 gives '/07 '.
    ''' </summary>
    Private Function getvalstr(bt As Byte) As String
        getvalstr = Hex(bt)
        If getvalstr.Length = 1 Then
            getvalstr = "/0" & getvalstr & " "
        Else
            getvalstr = "/" & getvalstr & " "
        End If
    End Function
    ''' <summary>
    ''' Shows printable ASCII (32 to 126) as characters and every other byte in the '/XX ' form, so
    ''' {72,10} gives 'H/0A '.
    ''' </summary>
    Public Function GetMixedByteString() As String
        Dim buffstring As String = ""
        If buffstring <> "" Then Return buffstring
        For Each bt In _buff
            If bt > 31 Then
                If bt < 127 Then
                    buffstring &= Chr(bt)
                Else
                    buffstring &= getvalstr(bt)
                End If
            Else
                buffstring &= getvalstr(bt)

            End If
        Next
        Return buffstring
    End Function

    ''' <summary>
    ''' Lists decimal byte values separated by spaces with no padding, so {5,200} gives '5 200'. The
    ''' first value is assigned rather than appended, so no leading space appears.
    ''' </summary>
    Public Function GetAscivalString() As String
        GetAscivalString = ""
        For Each bt In _buff
            If GetAscivalString = "" Then GetAscivalString = bt Else GetAscivalString &= " " & bt
        Next
    End Function


    ''' <summary>
    ''' Compares str backwards against the end of the buffer, skipping a single zero byte only when
    ''' it is the very last byte. For the buffer 'abc' plus a zero and str 'bc', the zero is passed
    ''' over and 'c' then 'b' match, so True is returned. Running out of buffer before str is
    ''' matched gives False, and an empty str gives True.
    ''' </summary>
    Public Function Endswith(ByVal str As String) As Boolean
        Dim len As Integer
        Dim endpos As Integer = _buff.Length - 1
        Do While len < str.Length
            If endpos < 0 Then Return False
            If endpos = _buff.Length - 1 Then
                If Buff(endpos) = 0 Then
                Else
                    If Asc(str(str.Length - 1 - len)) <> _buff(endpos) Then
                        Return False
                    End If
                    len += 1
                End If
                endpos -= 1
            Else
                If Asc(str(str.Length - 1 - len)) <> _buff(endpos) Then Return False
                len += 1
                endpos -= 1
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Gives the same ASCII text as GetString and toString.
    ''' </summary>
    Public ReadOnly Property StringValue As String
        Get
            Return (System.Text.Encoding.ASCII.GetString(_buff))
        End Get
    End Property

    ''' <summary>
    ''' Builds a new appender over a copy of the bytes, so later changes to either one don't reach
    ''' the other.
    ''' </summary>
    Public Function Clone() As ByteAppender
        Dim nbuff As Byte() = TryCast(_buff.Clone(), Byte())
        If nbuff Is Nothing Then
            nbuff = GetBuffendAt(0)
        End If
        Return New ByteAppender(nbuff)
    End Function

    ''' <summary>
    ''' Decodes with the given encoding, or with ASCII when none is passed.
    ''' </summary>
    Public Function GetencodeString(Optional encoding As System.Text.Encoding = Nothing) As String
        If encoding Is Nothing Then
            Return System.Text.Encoding.ASCII.GetString(_buff)
        Else
            Return encoding.GetString(_buff)
        End If
    End Function

    Public Function GetUTF8String() As String
        Return (System.Text.Encoding.UTF8.GetString(_buff))
    End Function

    ''' <summary>
    ''' Checks this buffer against bb over bb's length only, ignoring any extra bytes here. Returns
    ''' 'ok', or a message with the first differing index and the two characters, or only the index
    ''' when this buffer is shorter.
    ''' </summary>
    Public Function CompareBytes(bb As ByteAppender) As String
        For i = 0 To bb.Length - 1
            If Length > i Then
                If _buff(i) = bb._buff(i) Then
                Else
                    Return "error at " & i & Chr(_buff(i)) & "compared to " & Chr(bb._buff(i))
                End If
            Else
                Return "error at " & i
            End If
        Next
        Return "ok"
    End Function

    ''' <summary>
    ''' Returns the bytes from pos to the end, or Nothing when pos is the last index or beyond, so a
    ''' one-byte tail is not returned.
    ''' </summary>
    Public Shared Function GetBytesAtEnd(buff As Byte(), pos As Integer) As Byte()
        If pos < buff.Length - 1 Then
            Dim nbuff() As Byte = Array.CreateInstance(GetType(Byte), buff.Length - pos)
            Array.Copy(buff, pos, nbuff, 0, buff.Length - pos)
            Return nbuff
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the first pos bytes, or Nothing when pos is zero or negative.
    ''' </summary>
    Public Shared Function GetBytesBeforePos(buff As Byte(), pos As Integer) As Byte()
        If pos > 0 Then
            Dim nbuff() As Byte = Array.CreateInstance(GetType(Byte), pos)
            Array.Copy(buff, 0, nbuff, 0, pos)
            Return nbuff
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Splits into lines on LF, dropping every CR and skipping empty lines, so 'a\r\n\nb\n' gives
    ''' 'a' and 'b'. Each line is written into a fresh appender sized to the bytes left, then cut to
    ''' pos at the LF. Text after the last LF is not returned.
    ''' </summary>
    Public Function SplitByLineFeed() As List(Of ByteAppender)
        Dim ltmp As New List(Of ByteAppender)
        Dim pos As Integer
        Dim tmpba As New ByteAppender
        For i = 0 To _buff.Length - 1
            If pos = 0 Then
                tmpba = New ByteAppender(_buff.Length - i)
            End If
            If _buff(i) = 10 Then
                tmpba.Cut(pos)
                If tmpba.Length > 0 Then ltmp.Add(tmpba)
                pos = 0
            ElseIf _buff(i) = 13 Then
            Else
                tmpba.Buff(pos) = _buff(i)
                pos += 1
            End If
        Next
        Return ltmp
    End Function
    ''' <summary>
    ''' Drops the array. Members that read _buff.Length then throw NullReferenceException until a
    ''' new array is set, for example by InitBytes.
    ''' </summary>
    Public Sub Destroy()
        _buff = Nothing
    End Sub
    Public Overrides Function toString() As String
        toString = GetString
    End Function

    ''' <summary>
    ''' Overwrites bytes in place from pos without growing the buffer, so pos + abuff.Length must
    ''' not exceed Length.
    ''' </summary>
    Public Sub SetbuffAt(pos As Integer, abuff() As Byte)
        Array.Copy(abuff, 0, _buff, pos, abuff.Length)
    End Sub
    ''' <summary>
    ''' Replaces the buffer with len zero bytes; ReDim takes the upper bound, hence len - 1.
    ''' </summary>
    Public Sub CreateBuff(len As Integer)
        ReDim _buff(len - 1)
    End Sub

    ''' <summary>
    ''' Pairs each byte with its position as ByteInfo items, in buffer order.
    ''' </summary>
    Public Function GetByteInfoList() As List(Of ByteInfo)
        GetByteInfoList = New List(Of ByteInfo)
        For i = 0 To _buff.Length - 1
            GetByteInfoList.Add(New ByteInfo(_buff(i), i))
        Next
    End Function
    ''' <summary>
    ''' Exposes one byte as a character, as two-digit hex and as a decimal, together with its index.
    ''' </summary>
    Public Class ByteInfo
        Private _bt As Byte
        Private _Index As Integer
        Public Property Index As Integer
            Get
                Return _Index
            End Get
            Set(ByVal value As Integer)
                _Index = value
            End Set
        End Property
        Public Sub New()
        End Sub
        Public Sub New(bt As Byte, index As Integer)
            _bt = bt
            Me.Index = index
        End Sub
        Public ReadOnly Property CharValue As Char
            Get
                Return Chr(_bt)
            End Get
        End Property
        Public ReadOnly Property Hexvalue As String
            Get
                Dim strhx As String = Hex(_bt)
                If strhx.Length = 1 Then
                    Return "0" & strhx
                Else
                    Return strhx
                End If
            End Get
        End Property
        Public ReadOnly Property Decimalvalue As Byte
            Get
                Return _bt
            End Get
        End Property
    End Class

End Class
End Namespace
