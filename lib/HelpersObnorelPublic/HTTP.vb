Namespace HelpersObnorelPublic
    ''' <summary>Writes responses of the current request.</summary>
    Public Class HTTP
        ''' <summary>Puts the request's own host (as the client sent it) into an absolute URL.</summary>
        Public Shared Function Replace_HTTP_HOST(url As String) As String
            Dim ctx As HttpContext = HttpContext.Current
            Dim host As String = If(ctx Is Nothing, Nothing, ctx.Request.Headers("Host"))
            If String.IsNullOrEmpty(host) Then Return url
            Dim u As New UriBuilder(url)
            Dim parts As String() = host.Split(":"c)
            u.Host = parts(0)
            u.Port = If(parts.Length > 1, CInt(parts(1)), -1)
            Return u.Uri.AbsoluteUri
        End Function

        ''' <summary>Sends the text as the whole response and ends it.</summary>
        Public Shared Sub ResponseString(text As String)
            Dim response As HttpResponse = HttpContext.Current.Response
            response.Clear()
            response.ContentType = "text/plain"
            response.Write(text)
            response.End()
        End Sub
    End Class
End Namespace
