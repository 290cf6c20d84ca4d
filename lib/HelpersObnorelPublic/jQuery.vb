Namespace HelpersObnorelPublic
    ''' <summary>jQuery calls written as script for the pages.</summary>
    Public Class jQuery
        ''' <summary>
        ''' A $.ajax GET of url; data is the body of a JavaScript object ("name:value, ...") sent as
        ''' the query string. successJs runs with the response in data, errorJs on failure, completeJs after either.
        ''' </summary>
        Public Shared Function jQueryAjax(url As String, timeoutSeconds As Integer, data As String, successJs As String, errorJs As String, completeJs As String) As String
            Dim js As New Text.StringBuilder
            js.AppendFormat("$.ajax({{url:'{0}', type:'GET', cache:false, timeout:{1}, data:{{{2}}},", HttpUtility.JavaScriptStringEncode(url), timeoutSeconds * 1000, data)
            js.AppendFormat(" success:function(data, textStatus, jqXHR){{{0}}},", successJs)
            js.AppendFormat(" error:function(xhr, textStatus, errorThrown){{{0}}},", errorJs)
            js.AppendFormat(" complete:function(jqXHR, textStatus){{{0}}}}});", completeJs)
            Return js.ToString
        End Function
    End Class
End Namespace
