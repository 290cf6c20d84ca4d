Namespace HelpersAutoprov
    ''' <summary>The software's fetch URL (xwcg.aspx) as the editor builds it.</summary>
    Public Class Software
        ''' <summary>Appends "name=value" to the query string, after "?" when it is the first and "&amp;" otherwise.</summary>
        Public Shared Sub BuildFetchUrlQS(qs As Text.StringBuilder, name As String, value As String)
            qs.Append(If(qs.Length = 0, "?", "&")).Append(name).Append("=").Append(value)
        End Sub
    End Class
End Namespace
