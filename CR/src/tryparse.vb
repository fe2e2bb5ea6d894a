' ParseLongDate parses dd/MM/yyyy HH:mm:ss text under the invariant culture.
Imports System.Globalization

Public Class tryparse

    Sub ParseLongDate(ByVal str As String)
        Dim dt As DateTime
        DateTime.TryParseExact(str, "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, _
                       DateTimeStyles.None, dt)
    End Sub


End Class
