Imports System.Text.RegularExpressions

''' <summary>A user's browser on a Site: keeps the cookies, posts forms with their hidden fields.</summary>
Public Class Browser
    Private ReadOnly pSite As Site
    ''' <summary>
    ''' Maps each cookie name to the value last set by any response; attributes such as path or
    ''' expiry are dropped, and every stored cookie goes out with every request.
    ''' </summary>
    Private ReadOnly pCookies As New Dictionary(Of String, String)

    Public Sub New(site As Site)
        pSite = site
    End Sub

    Public ReadOnly Property Cookie(name As String) As String
        Get
            ' Nothing when the site has never set that cookie.
            Return If(pCookies.ContainsKey(name), pCookies(name), Nothing)
        End Get
    End Property

    Public Function [Get](url As String) As SiteResponse
        Return Send("GET", url, Nothing, Nothing)
    End Function

    ''' <summary>Posts the fields url-encoded.</summary>
    Public Function Post(url As String, fields As Dictionary(Of String, String)) As SiteResponse
        ' WebUtility.UrlEncode: Uri.EscapeDataString refuses strings above 32766 characters (a large view state).
        Dim body As String = String.Join("&", fields.Select(Function(f) System.Net.WebUtility.UrlEncode(f.Key) & "=" & System.Net.WebUtility.UrlEncode(If(f.Value, ""))))
        Return Send("POST", url, "application/x-www-form-urlencoded", System.Text.Encoding.UTF8.GetBytes(body))
    End Function

    ''' <summary>Posts the page's form back: its hidden and filled-in fields, with the given ones set.</summary>
    Public Function PostBack(url As String, page As SiteResponse, fields As Dictionary(Of String, String)) As SiteResponse
        Dim all As New Dictionary(Of String, String)
        ' Only inputs with type="hidden" are collected, so text boxes and selects reach the server
        ' only when they are passed in fields.
        For Each m As Match In Regex.Matches(page.Text, "<input[^>]*type=""hidden""[^>]*>", RegexOptions.IgnoreCase)
            ' Name and value are searched inside the tag separately, so their order in it does not
            ' matter; a tag without a value attribute yields an empty string.
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            ' Values are HTML-decoded because the page writes them encoded inside attributes, and
            ' Post URL-encodes them again for the body.
            all(name) = System.Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each f In fields
            ' Given fields override collected ones of the same name.
            all(f.Key) = f.Value
        Next
        Return Post(url, all)
    End Function

    Public Function Send(method As String, url As String, contentType As String, body As Byte()) As SiteResponse
        ' The URL is split at its first '?' only; the query goes to the host as a separate string,
        ' empty when the URL has none.
        Dim parts As String() = url.Split(New Char() {"?"c}, 2)
        Dim cookieHeader As String = String.Join("; ", pCookies.Select(Function(c) c.Key & "=" & c.Value))
        Dim response As SiteResponse = pSite.Host.Request(method, parts(0), If(parts.Length > 1, parts(1), ""), contentType, body, cookieHeader)
        For Each h In response.Headers.Where(Function(x) x.StartsWith("Set-Cookie:", StringComparison.OrdinalIgnoreCase))
            ' Skips the 11 characters of "Set-Cookie:" and keeps only the name=value pair before
            ' the first ';'.
            Dim pair As String = h.Substring(11).Split(";"c)(0).Trim()
            Dim eq As Integer = pair.IndexOf("="c)
            pCookies(pair.Substring(0, eq)) = pair.Substring(eq + 1)
        Next
        Return response
    End Function
End Class
