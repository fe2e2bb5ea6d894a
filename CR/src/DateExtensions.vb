Imports System.Globalization
Imports System.Runtime.CompilerServices

''' <summary>
''' Every conversion here uses a custom pattern without a culture argument, so the "/" and ":"
''' placeholders come out as the current culture's date and time separators, and AM/PM text comes
''' from that culture too.
''' </summary>
Module DateExtensions
    <Extension>
    Sub Print(dt As DateTime)
        Console.WriteLine(dt.ToString)

    End Sub
    <Extension()>
    Function DevExpressLongDate(dt As DateTime) As String
        Return dt.ToString("dd/MM/yyyy HH:mm:ss")
    End Function

    ''' <summary>
    ''' Wraps the text in single quotes, for example 'yyyy-MM-dd HH:mm:ss' with real digits, so it
    ''' can be concatenated straight into SQL text as a literal.
    ''' </summary>
    <Extension()>
    Function Sqlstring(dt As DateTime) As String
        Return "'" + dt.ToString("yyyy-MM-dd HH:mm:ss") + "'"
    End Function

    <Extension()>
    Function AusLongDate(dt As DateTime) As String
        Return dt.ToString("dd/MM/yyyy HH:mm:ss")
    End Function

    <Extension()>
    Public Function AusPMDate(dt As DateTime) As String
        ' Uses a 12-hour clock with an unpadded hour, for example 1:05:09 followed by the
        ' culture's PM designator.
        Return dt.ToString("dd/MM/yyyy h:mm:ss tt")
    End Function


    <Extension()>
    Function ExtraLongAusDate(sdate As Date) As String
        ' Same pattern as AusLongDate but with three fractional-second digits.
        Return Format$(sdate, "dd/MM/yyyy HH:mm:ss.fff")
    End Function

    ''' <summary>
    ''' pass with format of dd/MM/yyyy HH:mm:ss
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Function ConvertAusLongDate(ByRef dt As DateTime, str As String) As Boolean
        ' The parse uses the invariant culture, so the text must contain literal "/" and ":" and
        ' two-digit fields. On failure it returns False, and TryParseExact overwrites the caller's
        ' variable with DateTime.MinValue because dt is ByRef.
        Return DateTime.TryParseExact(str, "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, dt)
    End Function

    <Extension()>
    Function FiledateHourTime(sdate As Date) As String
        ' Underscores replace the separators so the result is usable inside a file name.
        Return Format$(sdate, "yyyy_MM_dd_HH")
    End Function
    <Extension()>
    Function FiledateTimeFull(sdate As Date) As String
        Return Format$(sdate, "yyyy_MM_dd_HH_mm_ss")
    End Function

    <Extension()>
    Function FiledateTimeWithSeconds(sdate As Date) As String
        Return Format$(sdate, "yyyy-MM-dd_HH_mm_ss")
    End Function
    ''' <summary>
    ''' pass with format of dd/MM/yyyy HH:mm:ss.fff
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Function ConvertAusExtraLongDate(ByRef dt As DateTime, str As String) As Boolean
        ' Parsing fails unless exactly three millisecond digits follow the seconds.
        Return DateTime.TryParseExact(str, "dd/MM/yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture, DateTimeStyles.None, dt)
    End Function

    <Extension>
    Function AusShortTime(sdate As Date) As String
        Return Format$(sdate, "HH:mm:ss")
    End Function

End Module
