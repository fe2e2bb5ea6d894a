Module StringExtensions


    ''' <summary>
    ''' Extension method for printing to the console.
    ''' </summary>
    ''' <param name="aString"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub Print(ByVal aString As String)
        Console.WriteLine(aString)

    End Sub
    ''' <summary>
    ''' Text between the first chrfrom and the next chrto; "" if either is missing. Example:
    ''' "a[bc]d" with '[' and ']' gives "bc".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function FindBetween(ByVal aString As String, ByVal chrfrom As Char, ByVal chrto As Char) As String
        ' based on string find substring starting at chr from going to chr to
        Dim ist As Integer = aString.IndexOf(chrfrom)
        If ist > -1 Then
            ist += 1 ' skip past chrfrom
            aString = aString.Substring(ist, aString.Length - ist)
            ist = aString.IndexOf(chrto)
            If ist > -1 Then
                Return aString.Substring(0, ist)
            End If
        End If
        Return ""


    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetLastSplit(aString As String, Optional chr As Char = ".") As String
        Dim aryret() = aString.Split(chr)
        ' this one just return the last entry after spliting by chr
        Return aryret(aryret.Length - 1)

    End Function

    ''' <summary>
    ''' Splits on ch, then cuts each piece into maxlen chunks. Pieces after the first keep their
    ''' leading delimiter, so joining the result gives back the input. Example: "abcdefg,hi" with 3
    ''' and "," gives "abc", "def", "g", ",hi".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetMaxLenSplit(astring As String, ByVal maxlen As Integer, ch As String) As List(Of String)
        Dim aryret() = astring.Split(ch)
        Dim lstret As New List(Of String) ' return list

        For i As Integer = 0 To aryret.Length - 1
            Dim astr As String = aryret(i)

            Dim startpos As Integer = 0


            If i > 0 Then

                astr = ch + astr ' need to add the delimiter character back to string to keep fidelety
            End If
            Dim strlen As Integer = astr.Length
            'keep adding pices greater than maxlen

            If strlen > maxlen Then ' split string up 
                For k As Double = 0 To Math.Floor(strlen / (maxlen)) - 1
                    lstret.Add(astr.Substring(startpos, maxlen)) ' arrange to add max length
                    startpos += maxlen
                Next
                If startpos < strlen Then ' add remaining chars
                    lstret.Add(astr.Substring(startpos, strlen - startpos))
                End If
            Else
                lstret.Add(astr)
            End If
        Next
        Return lstret

    End Function
    ''' <summary>
    ''' startin a string split a string  by given string stra
    ''' </summary>
    ''' <param name="astring"></param>
    ''' <param name="stra"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SplitByString(astring As String, stra As String) As List(Of String)
        Dim lstret As New List(Of String) ' return list
        Dim i As Integer
        Dim start As Integer = 0
        ' i starts at 0, so the loop is always entered.
        While i > -1
            If start > astring.Length - 1 Then
                Exit While
            End If

            i = astring.IndexOf(stra, start) ' start looking at current start

            If i > -1 Then
                lstret.Add(astring.Substring(start, i - start))
                start = i + stra.Length  '' start looking at i plus the stra char lenght
            End If


        End While
        If start < astring.Length Then ' add in remainder to ret string
            lstret.Add(astring.Substring(start, astring.Length - start))
        End If

        Return lstret
    End Function

End Module
