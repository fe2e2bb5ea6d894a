Imports System.Runtime.CompilerServices
Imports CR.General

Namespace Encryption
Public Class BasicEncryter

    Private _dict As New Dictionary(Of Char, Integer)
    Private _arr(253) As Char
    ''' <summary>
    ''' Slot in the 50-slot block that holds the plaintext length. Data positions from the index
    ''' table must never equal this slot, because the length byte is written after the data and
    ''' would overwrite it.
    ''' </summary>
    Private m_sLenPos As Integer = 14
    ''' <summary>
    ''' Shared character table used for every character-to-value conversion in both directions.
    ''' </summary>
    Private _bg As StartupByteGetter = StartupByteGetter.Inst

    ''' <summary>
    ''' Each call returns a new array, so a caller may change its copy freely.
    ''' </summary>
    Public Shared Function Get20ByteArr20MaxSize() As Byte()
        Return New Byte() {9, 13, 15, 1, 5, 8, 19, 6, 16, 12, 18, 2, 17, 3, 0, 14, 11, 4, 7, 10}
    End Function

    Public Shared Function Get40ByteEncArray40MaxSize() As Byte()
        Return New Byte() {9, 13, 37, 1, 33, 8, 19, 34, 16, 12, 27, 2, 17, 3, 36, 30, 11, 4, 24, 39, 25, 0, 29, 15, 31, 22, 5, 6, 38, 21, 26, 7, 28, 20, 35, 32, 18, 14, 23, 10}
    End Function

    ''' <summary>
    ''' Entry i is the slot in the 50-slot block that receives encrypted character i. Its 40 entries
    ''' set the limit of 40 characters per block.
    ''' </summary>
    Public Shared Function Get40ByteEncArray50MaxSize() As Integer()
        Return New Integer() {9, 13, 37, 1, 33, 8, 19, 34, 42, 12, 27, 2, 17, 3, 45, 30, 11, 4, 24, 39, 25, 0, 29, 15, 31, 22, 5, 6, 38, 21, 26, 7, 28, 20, 35, 32, 18, 48, 23, 10}
    End Function

    ''' <summary>
    ''' Checks Get40ByteEncArray40MaxSize by counting each value 0 to 39. A message box appears for
    ''' any value found twice or not found at all.
    ''' </summary>
    Public Shared Sub TestEnc50enc()
        Dim arr = Get40ByteEncArray40MaxSize()

        For kk As Integer = 0 To 39
            Dim _hasinserted = False
            For i As Integer = 0 To 39
                If arr(i) = kk Then
                    If _hasinserted Then
                        MsgBox("found twice" & kk)
                    End If
                    _hasinserted = True
                End If
            Next
            If _hasinserted = False Then
                MsgBox("no found " & kk)
            End If
        Next
    End Sub

    Private Function Get21ByteArr50MaxSize() As Integer()
        Return New Integer() {41, 13, 23, 27, 5, 32, 48, 6, 21, 34, 18, 47, 36, 29, 43, 8, 39, 17, 35, 46, 2, 0}
    End Function

    ''' <summary>
    ''' Splits the text into 39-character pieces and encrypts each to its own 50-character block,
    ''' then concatenates them. For example, 85 characters become pieces of 39, 39 and 7, giving 150
    ''' output characters. Encrypt calls this only for more than 40 characters, so the final
    ''' remainder is never empty.
    ''' </summary>
    Private Function MultiEncrypt(stext As String) As String
        Dim sPrevText As String = stext
        Dim r As String = ""
        While stext.Length > 39
            sPrevText = stext.Substring(0, 39)
            stext = stext.Remove(0, 39)
            r = r & Encrypt(sPrevText)
        End While

        r = r & Encrypt(stext)
        Return r
    End Function

    ''' <summary>
    ''' Decrypts 50-character blocks in order. A trailing piece shorter than 50 goes to Decrypt,
    ''' which returns "" for it.
    ''' </summary>
    Private Function Multidecrypt(stext As String) As String
        Dim sPrevText As String = stext
        Dim r As String = ""
        While stext.Length > 50
            sPrevText = stext.Substring(0, 50)
            stext = stext.Remove(0, 50)
            r = r & Decrypt(sPrevText)
        End While
        If stext.Length > 0 Then
            r = r & Decrypt(stext)
        End If

        Return r
    End Function

    ''' <summary>
    ''' Text of up to 40 characters fits in one block. Anything longer is handed to MultiEncrypt.
    ''' </summary>
    Public Function Encrypt(stext As String) As String
        If stext IsNot Nothing AndAlso stext.Length > 40 Then

            Return MultiEncrypt(stext)
        End If

        ' Slots not used for data or length keep the cryptographic random bytes, so encrypting the
        ' same text twice gives different output.
        Dim arr As Byte() = CType(Array.CreateInstance(GetType(Byte), 50), Byte())

        Dim skey As String = "ENCRYPTION_KEY_PLACEHOLDER"
        RandomGenerator.NextBytes(arr)
        Dim idata As Integer = 0
        If stext Is Nothing Then
            Return ""
        End If
        Dim skeyc As Char
        Dim keyl As Integer
        Dim farr As Integer() = Get40ByteEncArray50MaxSize()
        If stext.Length = 0 Then
            Return ""
        End If
        Dim ls As New List(Of Integer)
        For i = 0 To stext.Length - 1
            skeyc = skey(keyl)
            ' Adds the key character's table value to the text character's value, wrapping at 254.
            ' For example, 200 and 100 give 300 Mod 254 = 46.
            idata = (CInt(_bg.AscVal(skeyc)) + _bg.AscVal(stext(i))) Mod 254
            idata = CType(idata, Byte)
            ls.Add(idata)
            ' The key index cycles back to 0 after its last character, so text longer than the key
            ' reuses it.
            If keyl >= skey.Length - 1 Then
                keyl = 0
            Else
                keyl += 1
            End If
        Next
        For i = 0 To ls.Count - 1
            arr(farr(i)) = CType(ls(i), Byte)
        Next
        ' Stores the length so Decrypt knows how many data slots to read. Lengths here are 1 to
        ' 40.
        arr(m_sLenPos) = CType(stext.Length, Byte)
        Dim rstr As String = ""

        ' All 50 bytes are mapped through GetChar, which wraps random values 254 and 255 to 0 and
        ' 1. The result is therefore always exactly 50 characters from the table.
        For i = 0 To 49
            rstr = rstr & _bg.GetChar(arr(i))
        Next

        Return rstr

    End Function

    ''' <summary>
    ''' Exactly 50 characters is one block, more than 50 is split by Multidecrypt, and fewer than 50
    ''' gives "". Any exception, such as a null input or a character missing from the table, is
    ''' swallowed and the result built so far is returned.
    ''' </summary>
    Public Function Decrypt(stext As String) As String
        Dim sresult As String = String.Empty
        Dim skey As String = String.Empty
        Try
            If stext.Length > 50 Then
                Return Multidecrypt(stext)
            ElseIf stext.Length < 50 Then
                Return ""
            Else
                ' Recovers the length that Encrypt wrote at m_sLenPos.
                Dim slen As Integer = _bg.AscVal(stext(m_sLenPos))
                Dim s2 As String = ""
                Dim farr As Integer() = Get40ByteEncArray50MaxSize()
                Dim skeyc As Char
                Dim ldata As Integer
                Dim keyl As Integer
                Dim newarr = CType(Array.CreateInstance(GetType(Byte), 50), Byte())
                ' Collects the data characters from the same slots Encrypt used, in the same
                ' order. The guard stops the gathering at the table's 40 entries.
                For i = 0 To slen - 1
                    If farr.Length > i Then
                        s2 = s2 & stext(farr(i))
                    End If
                Next
                skey = "ENCRYPTION_KEY_PLACEHOLDER"
                ldata = 0
                Dim bkey As Byte
                Dim bdatatake As Byte
                For i = 0 To slen - 1
                    bkey = _bg.AscVal(s2(i))
                    bdatatake = _bg.AscVal(skey(keyl))
                    ' Subtracts the same key value Encrypt added. A negative difference is wrapped
                    ' by GetChar adding 254: stored 46 minus key 200 gives -154, which maps to
                    ' index 100, the original value.
                    ldata = CType(bkey, Integer) - bdatatake
                    skeyc = _bg.GetChar(ldata)
                    sresult = sresult & skeyc
                    If keyl >= skey.Length - 1 Then
                        keyl = 0
                    Else
                        keyl = keyl + 1
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return sresult
    End Function

    ''' <summary>
    ''' Byte-valued counterpart of the encryption step. A sum over 255 is reduced by 255 rather than
    ''' taken Mod 254, so 200 plus 100 gives 45. The largest possible sum, 253 plus 253, becomes 251
    ''' and still fits in a Byte.
    ''' </summary>
    Private Function GetNewByteList(stext As String) As List(Of Byte)
        Dim b As New List(Of Byte)
        Dim idata As Integer = 0
        Dim keyl As Integer
        Dim s As String = "ENCRYPTION_KEY_PLACEHOLDER"
        For i = 0 To stext.Length - 1
            Dim bkeyc = s(keyl)
            idata = CInt(_bg.AscVal(bkeyc)) + _bg.AscVal(stext(i))
            If idata > 255 Then idata -= 255
            If keyl >= s.Length - 1 Then
                keyl = 0
            Else
                keyl += 1
            End If
            b.Add(CType(idata, Byte))
        Next
        Return b
    End Function

    ''' <summary>
    ''' Empty array if nothing passed in
    ''' </summary>
    ''' <param name="stext"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EncryptGetBytes(stext As String) As Byte()
        If stext IsNot Nothing AndAlso stext.Length > 40 Then
            Throw New Exception("String cannot be longer than 40 Bytes")
        End If
        If stext Is Nothing Then
            Return CType(Array.CreateInstance(GetType(Byte), 0), Byte())
        ElseIf stext.Length = 0 Then
            Return CType(Array.CreateInstance(GetType(Byte), 0), Byte())
        End If
        Dim arr As Byte() = CType(Array.CreateInstance(GetType(Byte), 50), Byte())
        RandomGenerator.NextBytes(arr)
        Dim farr As Integer() = Get40ByteEncArray50MaxSize()
        Dim lst As List(Of Byte) = GetNewByteList(stext)
        For i = 0 To lst.Count - 1
            arr(farr(i)) = lst(i)
        Next
        arr(m_sLenPos) = CType(stext.Length, Byte)
        Return arr
    End Function


    ''' <summary>
    ''' Reverses GetNewByteList by subtracting the key value and adding 255 back when negative. For
    ''' example, 45 minus 200 gives -155, then 100. The result is turned back into a character
    ''' through the table.
    ''' </summary>
    Private Function GetNewStringFromList(lst As List(Of Byte), slen As Integer) As String
        Dim skey As String = "ENCRYPTION_KEY_PLACEHOLDER"
        Dim idata = 0
        Dim sresult As String = String.Empty
        Dim newarr = CType(Array.CreateInstance(GetType(Byte), 50), Byte())

        Dim keyl As Integer
        For i = 0 To slen - 1
            idata = CInt(lst(i)) - _bg.AscVal(skey(keyl))
            If idata < 0 Then
                idata = 255 + idata
            End If
            sresult = sresult & _bg.GetChar(idata)

            If keyl >= skey.Length - 1 Then
                keyl = 0
            Else
                keyl = keyl + 1
            End If
        Next
        Return sresult
    End Function

    ''' <summary>
    ''' Any array whose length is not 50 gives "". There is no Try block here, so a null array
    ''' raises NullReferenceException.
    ''' </summary>
    Public Function DecryptBytes(sbytes As Byte()) As String
        If sbytes.Length <> 50 Then
            Return ""
        End If
        Dim slen As Integer = sbytes(m_sLenPos)
        Dim farr As Integer() = Get40ByteEncArray50MaxSize()

        Dim lst As New List(Of Byte)
        For i = 0 To slen - 1
            Dim idata As Byte = sbytes(farr(i))
            lst.Add(idata)
        Next
        Return GetNewStringFromList(lst, slen)
    End Function


End Class

''' <summary>
''' One lazily created instance holds a 254-entry index-to-character table and its reverse
''' dictionary. Encryption and decryption depend on the two staying exact inverses.
''' </summary>
Friend Class StartupByteGetter

    Private Shared _inst As StartupByteGetter
    Private _dict As New Dictionary(Of Char, Integer)
    Private _arr(253) As Char


    Public Shared ReadOnly Property Inst As StartupByteGetter
        Get
            If _inst Is Nothing Then _inst = New StartupByteGetter
            Return _inst
        End Get
    End Property

    Private Sub New()
        LoadEncryptChars()
    End Sub

    ''' <summary>
    ''' Defines the alphabet. Text containing any character outside these 254 entries cannot be
    ''' encrypted, because AscVal throws for it. The constructor already runs this method, and
    ''' calling it again would find every entry as a duplicate and raise 254 message boxes.
    ''' </summary>
    Public Sub LoadEncryptChars()
        _arr(0) = ChrW(0)
        _arr(1) = ChrW(1)
        _arr(2) = ChrW(2)
        _arr(3) = ChrW(3)
        _arr(4) = ChrW(4)
        _arr(5) = ChrW(5)
        _arr(6) = ChrW(6)
        _arr(7) = ChrW(7)
        _arr(8) = ChrW(8)
        _arr(9) = ChrW(9)
        _arr(10) = ChrW(10)
        _arr(11) = ChrW(11)
        _arr(12) = ChrW(12)
        _arr(13) = ChrW(13)
        _arr(14) = ChrW(14)
        _arr(15) = ChrW(15)
        _arr(16) = ChrW(16)
        _arr(17) = ChrW(17)
        _arr(18) = ChrW(18)
        _arr(19) = ChrW(19)
        _arr(20) = ChrW(20)
        _arr(21) = ChrW(21)
        _arr(22) = ChrW(22)
        _arr(23) = ChrW(23)
        _arr(24) = ChrW(24)
        _arr(25) = ChrW(25)
        _arr(26) = ChrW(26)
        _arr(27) = ChrW(27)
        _arr(28) = ChrW(28)
        _arr(29) = ChrW(29)
        _arr(30) = ChrW(30)
        _arr(31) = ChrW(31)
        _arr(32) = " "c
        _arr(33) = "!"c
        _arr(34) = Chr(34)
        _arr(35) = "#"c
        _arr(36) = "$"c
        _arr(37) = "%"c
        _arr(38) = "&"c
        _arr(39) = "'"c
        _arr(40) = "("c
        _arr(41) = ")"c
        _arr(42) = "*"c
        _arr(43) = "+"c
        _arr(44) = ","c
        _arr(45) = "-"c
        _arr(46) = "."c
        _arr(47) = "/"c
        _arr(48) = "0"c
        _arr(49) = "1"c
        _arr(50) = "2"c
        _arr(51) = "3"c
        _arr(52) = "4"c
        _arr(53) = "5"c
        _arr(54) = "6"c
        _arr(55) = "7"c
        _arr(56) = "8"c
        _arr(57) = "9"c
        _arr(58) = ":"c
        _arr(59) = ";"c
        _arr(60) = "<"c
        _arr(61) = "="c
        _arr(62) = ">"c
        _arr(63) = "?"c
        _arr(64) = "@"c

        _arr(65) = "A"c
        _arr(66) = "B"c
        _arr(67) = "C"c
        _arr(68) = "D"c
        _arr(69) = "E"c
        _arr(70) = "F"c
        _arr(71) = "G"c
        _arr(72) = "H"c
        _arr(73) = "I"c
        _arr(74) = "J"c
        _arr(75) = "K"c
        _arr(76) = "L"c
        _arr(77) = "M"c
        _arr(78) = "N"c
        _arr(79) = "O"c

        _arr(80) = "P"c
        _arr(81) = "Q"c
        _arr(82) = "R"c
        _arr(83) = "S"c
        _arr(84) = "T"c
        _arr(85) = "U"c
        _arr(86) = "V"c
        _arr(87) = "W"c
        _arr(88) = "X"c
        _arr(89) = "Y"c
        _arr(90) = "Z"c

        _arr(91) = "["c
        _arr(92) = "\"c
        _arr(93) = "]"c
        _arr(94) = "^"c
        _arr(95) = "_"c
        _arr(96) = "`"c
        _arr(97) = "a"c
        _arr(98) = "b"c
        _arr(99) = "c"c

        _arr(100) = "d"c
        _arr(101) = "e"c
        _arr(102) = "f"c
        _arr(103) = "g"c
        _arr(104) = "h"c
        _arr(105) = "i"c
        _arr(106) = "j"c
        _arr(107) = "k"c
        _arr(108) = "l"c
        _arr(109) = "m"c
        _arr(110) = "n"c
        _arr(111) = "o"c

        _arr(112) = "p"c
        _arr(113) = "q"c
        _arr(114) = "r"c
        _arr(115) = "s"c
        _arr(116) = "t"c
        _arr(117) = "u"c
        _arr(118) = "v"c
        _arr(119) = "w"c
        _arr(120) = "x"c
        _arr(121) = "y"c
        _arr(122) = "z"c

        _arr(123) = "{"c
        _arr(124) = "|"c
        _arr(125) = "}"c
        _arr(126) = "~"c

        _arr(127) = ChrW(127)
        _arr(128) = ChrW(&H20AC)
        _arr(129) = ChrW(129)
        _arr(130) = ChrW(&H201A)
        _arr(131) = ChrW(&H192)
        _arr(132) = ChrW(&H201E)
        _arr(133) = ChrW(&H2026)
        _arr(134) = ChrW(&H2020)
        _arr(135) = ChrW(&H2021)
        _arr(136) = ChrW(&H2C6)
        _arr(137) = ChrW(&H2030)
        _arr(138) = ChrW(&H160)
        _arr(139) = ChrW(&H2039)
        _arr(140) = ChrW(&H152)
        _arr(141) = ChrW(141)
        _arr(142) = ChrW(&H17D)
        _arr(143) = ChrW(143)
        _arr(144) = ChrW(144)
        _arr(145) = ChrW(&H2018)
        _arr(146) = ChrW(&H2019)
        _arr(147) = ChrW(&H2022)
        _arr(148) = ChrW(&H2013)
        _arr(149) = ChrW(&H2014)
        _arr(150) = ChrW(&H2DC)
        _arr(151) = ChrW(&H2122)
        _arr(152) = ChrW(&H161)
        _arr(153) = ChrW(&H203A)
        _arr(154) = ChrW(&H153)
        _arr(155) = ChrW(157)
        _arr(156) = ChrW(&H17E)
        _arr(157) = ChrW(&H178)
        _arr(158) = ChrW(160)
        _arr(159) = ChrW(161)
        _arr(160) = ChrW(162)
        _arr(161) = ChrW(163)
        _arr(162) = ChrW(164)
        _arr(163) = ChrW(165)
        _arr(164) = ChrW(166)
        _arr(165) = ChrW(167)
        _arr(166) = ChrW(168)
        _arr(167) = ChrW(169)
        _arr(168) = ChrW(170)
        _arr(169) = ChrW(171)
        _arr(170) = ChrW(172)
        _arr(171) = ChrW(173)
        _arr(172) = ChrW(174)
        _arr(173) = ChrW(175)
        _arr(174) = ChrW(176)
        _arr(175) = ChrW(177)
        _arr(176) = ChrW(178)
        _arr(177) = ChrW(179)
        _arr(178) = ChrW(180)
        _arr(179) = ChrW(181)
        _arr(180) = ChrW(182)
        _arr(181) = ChrW(183)
        _arr(182) = ChrW(184)
        _arr(183) = ChrW(185)
        _arr(184) = ChrW(186)
        _arr(185) = ChrW(187)
        _arr(186) = ChrW(188)
        _arr(187) = ChrW(189)
        _arr(188) = ChrW(190)
        _arr(189) = ChrW(191)
        _arr(190) = ChrW(192)
        _arr(191) = ChrW(193)
        _arr(192) = ChrW(194)
        _arr(193) = ChrW(195)
        _arr(194) = ChrW(196)
        _arr(195) = ChrW(197)
        _arr(196) = ChrW(198)
        _arr(197) = ChrW(199)
        _arr(198) = ChrW(200)
        _arr(199) = ChrW(201)
        _arr(200) = ChrW(202)
        _arr(201) = ChrW(203)
        _arr(202) = ChrW(204)
        _arr(203) = ChrW(205)
        _arr(204) = ChrW(206)
        _arr(205) = ChrW(207)
        _arr(206) = ChrW(208)
        _arr(207) = ChrW(209)
        _arr(208) = ChrW(210)
        _arr(209) = ChrW(211)
        _arr(210) = ChrW(212)
        _arr(211) = ChrW(213)
        _arr(212) = ChrW(214)
        _arr(213) = ChrW(215)
        _arr(214) = ChrW(216)
        _arr(215) = ChrW(217)
        _arr(216) = ChrW(218)
        _arr(217) = ChrW(219)
        _arr(218) = ChrW(220)
        _arr(219) = ChrW(221)
        _arr(220) = ChrW(222)
        _arr(221) = ChrW(223)
        _arr(222) = ChrW(224)
        _arr(223) = ChrW(225)
        _arr(224) = ChrW(226)
        _arr(225) = ChrW(227)
        _arr(226) = ChrW(228)
        _arr(227) = ChrW(229)
        _arr(228) = ChrW(230)
        _arr(229) = ChrW(231)
        _arr(230) = ChrW(232)
        _arr(231) = ChrW(233)
        _arr(232) = ChrW(234)
        _arr(233) = ChrW(235)
        _arr(234) = ChrW(236)
        _arr(235) = ChrW(237)
        _arr(236) = ChrW(238)
        _arr(237) = ChrW(239)
        _arr(238) = ChrW(240)
        _arr(239) = ChrW(241)
        _arr(240) = ChrW(242)
        _arr(241) = ChrW(243)
        _arr(242) = ChrW(244)
        _arr(243) = ChrW(245)
        _arr(244) = ChrW(246)
        _arr(245) = ChrW(247)
        _arr(246) = ChrW(248)
        _arr(247) = ChrW(249)

        _arr(248) = ChrW(250)
        _arr(249) = ChrW(251)
        _arr(250) = ChrW(252)
        _arr(251) = ChrW(253)
        _arr(252) = ChrW(254)
        _arr(253) = ChrW(255)


        ' Builds the reverse map from character to index. A repeated character keeps its first
        ' index, and the message box shows the later index.
        For i = 0 To 253
            If Not _dict.ContainsKey(_arr(i)) Then
                _dict.Add(_arr(i), i)
            Else
                MsgBox(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Throws KeyNotFoundException for a character that is not in the table.
    ''' </summary>
    Friend Function AscVal(chr As Char) As Byte
        Return CType(_dict.Item(chr), Byte)
    End Function

    ''' <summary>
    ''' Non-negative values wrap Mod 254, so 254 gives index 0 and 300 gives 46. Values from -254 to
    ''' -1 map to 254 plus the value.
    ''' </summary>
    Friend Function GetChar(intval As Integer) As Char
        If intval < 0 Then
            Return _arr(254 + intval)
        Else
            Return _arr(intval Mod 254)
        End If
    End Function
End Class


End Namespace
