Namespace HelpersObnorelPublic
    ''' <summary>Style sheets in the header of the page being served (see Scripts).</summary>
    Public Class Styles
        ''' <summary>A style sheet file ("~/" is the site root); noCache appends a version query.</summary>
        Public Shared Sub RegisterStyleFile(page As UI.Page, url As String, noCache As Boolean)
            Scripts.AddToHeader(page, url, String.Format("<link rel=""stylesheet"" type=""text/css"" href=""{0}"" />", Scripts.FileUrl(page, url, noCache)))
        End Sub

        ''' <summary>A style block; css is a String or a StringBuilder.</summary>
        Public Shared Sub RegisterStyleBlock(css As Object, key As String)
            Scripts.AddToHeader(Scripts.CurrentPage, key, "<style type=""text/css"">" & vbCrLf & css.ToString & vbCrLf & "</style>")
        End Sub
    End Class
End Namespace
