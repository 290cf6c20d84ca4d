Namespace ASP
    ''' <summary>
    ''' The alpha index (~/editor/builder/alphaIndex.ascx): links to the current page with
    ''' ?alphaIndex= "" (all), "0" (digits) or a letter, which the page reads as its filter.
    ''' </summary>
    Public Class editor_builder_alphaindex_ascx
        Inherits System.Web.UI.UserControl

        Protected Overrides Sub Render(writer As System.Web.UI.HtmlTextWriter)
            Dim current As String = Request.QueryString("alphaIndex") & ""
            writer.Write("<div class=""alphaIndex"">")
            For Each key As String In New String() {"", "0"}.Concat("ABCDEFGHIJKLMNOPQRSTUVWXYZ".Select(Function(c) CStr(c)))
                Dim text As String = If(key = "", "All", If(key = "0", "0-9", key))
                Dim url As String = Request.Path & If(key = "", "", "?alphaIndex=" & key)
                writer.Write("<a href=""{0}""{1}>{2}</a> ", HttpUtility.HtmlAttributeEncode(url), If(key = current, " class=""selected"" style=""font-weight:bold""", ""), text)
            Next
            writer.Write("</div>")
        End Sub
    End Class
End Namespace
