Namespace HelpersAutoprov
    ''' <summary>Reads values from a params text: one "\path=value" line each.</summary>
    Public Class Params
        Public Enum paramsListDelimiter
            Lf = 0
            CrLf = 1
        End Enum

        Public Shared Function GetParamValue(params As String, path As String, Optional delimiter As paramsListDelimiter = paramsListDelimiter.Lf) As String
            Dim value As String = ""
            ' The whole text is parsed again on each call. An absent path returns Nothing, not "",
            ' because TryGetValue resets its output value.
            ToDictionary(params).TryGetValue(path, value)
            Return value
        End Function

        Public Shared Function ToDictionary(params As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            ' CR and LF both split lines, so LF and CRLF texts read alike and blank lines drop
            ' out.
            For Each line As String In If(params, "").Split(New Char() {ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                Dim pos As Integer = line.IndexOf("="c)
                ' Only the key is trimmed, so "\a = 5" gives "\a" and " 5". Lines without "=" or
                ' starting with it are skipped, and a repeated key keeps its last value.
                If pos > 0 Then result(line.Substring(0, pos).Trim) = line.Substring(pos + 1)
            Next
            Return result
        End Function
    End Class
End Namespace
