Namespace HelpersAutoprov
    Public Class SoftwareNEW
        ''' <summary>"6.5.3" gives 6005003: major * 1000000 + minor * 1000 + build.</summary>
        Public Shared Function SoftwareVersionToInteger(version As String) As Integer
            Dim result As Integer = 0
            Dim parts As String() = If(version, "").Split("."c)
            For i As Integer = 0 To 2
                ' Missing or non-numeric parts count as 0, so "6.5" gives 6005000. A part above
                ' 999 spills into the next field, and a major above 2147 overflows Integer.
                result = result * 1000 + If(i < parts.Length AndAlso IsNumeric(parts(i)), CInt(parts(i)), 0)
            Next
            Return result
        End Function
    End Class
End Namespace
