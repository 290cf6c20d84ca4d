Namespace HelpersObnorelPublic
    ''' <summary>Values as text for the pages.</summary>
    Public Class Formatting
        ''' <summary>
        ''' The date as dd.MM.yyyy, the time as HH:mm (HH:mm:ss withSeconds), or a given format;
        ''' emptyIfNotSet gives "" for a date before 1900 (the code's "no date", 31.12.1899).
        ''' </summary>
        Public Shared Function FormatDate(d As Date, Optional format As String = "", Optional withDate As Boolean = True, Optional withTime As Boolean = True,
                                          Optional withSeconds As Boolean = False, Optional emptyIfNotSet As Boolean = False) As String
            If emptyIfNotSet AndAlso d.Year < 1900 Then Return ""
            If format = "" Then format = Trim(If(withDate, "dd.MM.yyyy", "") & If(withTime, If(withSeconds, " HH:mm:ss", " HH:mm"), ""))
            Return d.ToString(format, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The number with this many decimals and a point, no thousands separator (5 → "5.000").</summary>
        Public Shared Function FormatDouble(value As Double, decimals As Integer) As String
            Return value.ToString("F" & decimals, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
