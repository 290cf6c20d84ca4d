Namespace HelpersObnorelPublic
    Public Class json
        ''' <summary>Sends the object as JSON (JavaScriptSerializer; dates as "\/Date(ms)\/") as the whole response and ends it.</summary>
        Public Shared Sub ResponseJSonObject(obj As Object)
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
            Dim response As HttpResponse = HttpContext.Current.Response
            response.Clear()
            response.ContentType = "application/json"
            response.Write(serializer.Serialize(obj))
            response.End()
        End Sub
    End Class
End Namespace
