' Shared date formats and helpers: pattern strings, functions that format a Date with those
' patterns, and Try-parse functions that read text back with the same pattern. Formatting goes
' through VB Format, which uses the current culture, while parsing uses the invariant culture, so
' in a culture whose date separator isn't "/" the output of GetShortDate won't parse back.
Imports CR.Dates
Public Class DateFMT

    ''' <summary>
    ''' 1900-01-01 serves as the "no date" value; EMPTYDATESQLString is the same instant as a quoted
    ''' SQL literal, and DATENOTSET is a boxed copy used as a field default.
    ''' </summary>
    Public Const EMPTYDATESQLString As String = "'1900-01-01 00:00:00.000'"
    Public Const EMPTYDATE As Date = #1/1/1900#
    Public Const FIRSTSQLDATE As Date = #1/1/1753# 'This is the lowest date for a sql date
    Public Shared DATENOTSET As Object = EMPTYDATE


    Public Shared ReadOnly Property UserDisplayDate() As String
        Get
            ' Gives weekday, day, month abbreviation and 12-hour time, with no year.
            Return "ddd d MMM h:mm tt"
        End Get
    End Property

    Public Shared Function GetSqlstring(ByVal dt As Date) As String
        ' Wraps the value in single quotes, 24-hour clock, whole seconds only, for building SQL
        ' text.
        Return "'" & dt.ToString("yyyy-MM-dd HH:mm:ss") & "'"
    End Function

    ''' <summary>
    ''' dt is ByRef but isn't changed.
    ''' </summary>
    Public Shared Function FormatDate(ByVal formatstring As String, ByRef dt As Date) As String
        Return Format(dt, formatstring)
    End Function

    Public Shared ReadOnly Property ShortDate() As String
        Get
            Return "dd/MM/yyyy"
        End Get
    End Property


    Public Shared ReadOnly Property DevExpressShortDate() As String
        Get
            ' Composite format string with a {0:...} placeholder for String.Format-style binding,
            ' same pattern as ShortDate.
            Return "{0:dd/MM/yyyy}"
        End Get
    End Property


    Public Shared Function ConvertDate(ByVal str As String, ByVal formatstring As String, ByRef dt As Date) As Boolean
        ' Exact match required, no surrounding whitespace; on failure returns False and dt becomes
        ' Date.MinValue.
        Return DateTime.TryParseExact(str, formatstring, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt)
    End Function

    Public Shared Function GetShortDate(ByVal sdate As Date) As String
        Return Format(sdate, "dd/MM/yyyy")
    End Function

    Public Shared Function ConvertShortDate(ByVal str As String, ByRef dt As Date) As Boolean
        ' Day comes first, so "03/02/..." reads as the 3rd of February.
        Return DateTime.TryParseExact(str, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt)
    End Function

    Public Shared ReadOnly Property DevExpressLongDate() As String
        Get
            Return "{0:dd/MM/yyyy HH:mm:ss}"
        End Get
    End Property

    Public Shared ReadOnly Property LongDate() As String
        Get
            Return "dd/MM/yyyy HH:mm:ss"
        End Get
    End Property

    Public Shared Function GetLongDate(ByVal sdate As Date) As String
        Return Format(sdate, "dd/MM/yyyy HH:mm:ss")
    End Function

    Public Shared ReadOnly Property DevExpressLongPmDate() As String
        Get
            Return "{0:dd/MM/yyyy h:mm:ss tt}"
        End Get
    End Property

    Public Shared ReadOnly Property LongPMDate() As String
        Get
            ' h with tt is a 12-hour clock, whereas LongDate's HH is 24-hour.
            Return "dd/MM/yyyy h:mm:ss tt"
        End Get
    End Property

    Public Shared Function GetLongPMDate(ByVal sdate As Date) As String
        Return Format(sdate, "dd/MM/yyyy h:mm:ss tt")
    End Function

    Public Shared Function ConvertLongDate(ByVal str As String, ByRef dt As Date) As Boolean
        Return DateTime.TryParseExact(str, "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt)
    End Function

    Public Shared Function GetFiledateHourTime(ByVal sdate As Date) As String
        ' File-name stamps use underscores and dashes instead of slashes and colons, which aren't
        ' allowed in Windows file names.
        Return Format(sdate, "yyyy_MM_dd_HH")
    End Function

    Public Shared Function GetFiledateTimeFull(ByVal sdate As Date) As String
        Return Format(sdate, "yyyy_MM_dd_HH_mm_ss")
    End Function

    Public Shared Function GetFiledateTimeWithSeconds(ByVal sdate As Date) As String
        Return Format(sdate, "yyyy-MM-dd_HH_mm_ss")
    End Function

    Public Shared ReadOnly Property FiledateTime() As String
        Get
            Return "yyyy-MM-dd  HH:mm:ss"
        End Get
    End Property

    Public Shared Function GetExtraLongDate(ByVal sdate As Date) As String
        Return Format(sdate, "dd/MM/yyyy HH:mm:ss.fff")
    End Function

    Public Shared Function ConvertExtraLongDate(ByVal str As String, ByRef dt As Date) As Boolean
        Return DateTime.TryParseExact(str, "dd/MM/yyyy HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt)
    End Function

    Public Shared ReadOnly Property ExtraLongDate() As String
        Get
            Return "dd/MM/yyyy HH:mm:ss.fff"
        End Get
    End Property

    Public Shared ReadOnly Property ShortTime() As String
        Get
            Return "HH:mm:ss"
        End Get
    End Property

    Public Shared Function GetShortTime(ByVal sdate As Date) As String
        Return Format(sdate, "HH:mm:ss")
    End Function

    Public Shared Function CurrentTimeString() As String
        ' Uses local time from Now, with milliseconds.
        Return (Format(Now, "dd/MM/yyyy HH:mm:ss.fff"))
    End Function

End Class
