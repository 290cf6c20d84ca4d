Namespace HelpersObnorelPublic
    ''' <summary>
    ''' Scripts (and, through Styles, style sheets) for the page being served. Header entries are
    ''' collected during the request and added to Page.Header at PreRenderComplete, so a page may
    ''' register them before its header exists (e.g. in Init). An entry whose key (or, without a key,
    ''' whose content) was registered already is not added again.
    ''' </summary>
    Public Class Scripts
        ''' <summary>A script block in the page header.</summary>
        Public Shared Sub RegisterBlockHeader(script As String, Optional key As String = "")
            AddToHeader(CurrentPage, key, "<script type=""text/javascript"">" & vbCrLf & script & vbCrLf & "</script>")
        End Sub

        ''' <summary>A script file ("~/" is the site root, others stay relative to the page) in the page header; noCache appends a version query.</summary>
        Public Shared Sub RegisterFileHeader(page As UI.Page, url As String, noCache As Boolean)
            AddToHeader(page, url, String.Format("<script type=""text/javascript"" src=""{0}""></script>", FileUrl(page, url, noCache)))
        End Sub

        ''' <summary>A script block at the top of the page's form.</summary>
        Public Shared Sub RegisterClientScriptBlock(script As String, key As String)
            CurrentPage.ClientScript.RegisterClientScriptBlock(GetType(Scripts), If(key = "", script, key), script, True)
        End Sub

        Friend Shared ReadOnly Property CurrentPage As UI.Page
            Get
                Return CType(HttpContext.Current.Handler, UI.Page)
            End Get
        End Property

        Friend Shared Function FileUrl(page As UI.Page, url As String, noCache As Boolean) As String
            Return If(url.StartsWith("~"), page.ResolveUrl(url), url) & If(noCache, "?v=" & DateTime.Now.Ticks, "")
        End Function

        Friend Shared Sub AddToHeader(page As UI.Page, key As String, html As String)
            Dim entries As Specialized.OrderedDictionary = CType(page.Items(GetType(Scripts)), Specialized.OrderedDictionary)
            If entries Is Nothing Then
                entries = New Specialized.OrderedDictionary
                page.Items(GetType(Scripts)) = entries
                AddHandler page.PreRenderComplete, AddressOf WriteHeader
            End If
            If String.IsNullOrEmpty(key) Then key = html
            If Not entries.Contains(key) Then entries.Add(key, html)
        End Sub

        ''' <summary>Without a header (no head runat="server") the entries go to the top of the form.</summary>
        Private Shared Sub WriteHeader(sender As Object, e As EventArgs)
            Dim page As UI.Page = CType(sender, UI.Page)
            Dim sb As New Text.StringBuilder
            For Each html As String In CType(page.Items(GetType(Scripts)), Specialized.OrderedDictionary).Values
                sb.AppendLine(html)
            Next
            If page.Header IsNot Nothing Then
                page.Header.Controls.Add(New UI.LiteralControl(sb.ToString))
            Else
                page.ClientScript.RegisterClientScriptBlock(GetType(Scripts), "header", sb.ToString, False)
            End If
        End Sub
    End Class
End Namespace
