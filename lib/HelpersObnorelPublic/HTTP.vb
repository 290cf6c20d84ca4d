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

        ''' <summary>How ResponseBYTE sends a file: each as a download; ForceDownload as octet-stream whatever the file is.</summary>
        Public Enum ResponseType
            Attachment
            Download
            ForceDownload
        End Enum

        ''' <summary>
        ''' Sends the bytes as a file download and ends the response. contentType Nothing takes the
        ''' type of the file name's extension; noCache forbids caching; utf8FileName adds the RFC 5987
        ''' UTF-8 form of the name, for names beyond ASCII.
        ''' </summary>
        Public Shared Sub ResponseBYTE(data As Byte(), fileName As String, Optional type As ResponseType = ResponseType.Attachment,
                                       Optional contentType As String = Nothing, Optional noCache As Boolean = False, Optional utf8FileName As Boolean = False)
            Dim response As HttpResponse = HttpContext.Current.Response
            response.Clear()
            response.ContentType = If(type = ResponseType.ForceDownload, "application/octet-stream", If(contentType, MimeMapping.GetMimeMapping(fileName)))
            Dim disposition As String = String.Format("attachment; filename=""{0}""", fileName.Replace("""", ""))
            If utf8FileName Then disposition &= "; filename*=UTF-8''" & Uri.EscapeDataString(fileName)
            response.AddHeader("Content-Disposition", disposition)
            If noCache Then response.Cache.SetCacheability(HttpCacheability.NoCache)
            If data IsNot Nothing Then response.BinaryWrite(data)
            response.End()
        End Sub
    End Class
End Namespace
