Imports System.Text.RegularExpressions

''' <summary>Issue "Schemes page": the scheme list (editor/phone_params/schemes.aspx) and its jobs.</summary>
<Collection("site")>
Public Class SchemesTests
    Implements IDisposable

    ''' <summary>
    ''' Both the GET and each postback go to this path, so a form posted back lands on the page that
    ''' produced its view state.
    ''' </summary>
    Private Const PagePath As String = "/editor/phone_params/schemes.aspx"
    ''' <summary>
    ''' It is shared with every other test class in the "site" collection, so anything written to
    ''' its database or application state outlasts a single test.
    ''' </summary>
    Private ReadOnly pSite As Site
    ''' <summary>
    ''' The browser is logged in as admin in the constructor, so every test starts with an admin
    ''' session unless it makes its own Browser.
    ''' </summary>
    Private ReadOnly pBrowser As Browser

    Public Sub New(site As Site)
        pSite = site
        pBrowser = New Browser(site)
        ' xUnit builds a new instance for each test, so each test gets a new browser and a new
        ' login.
        LoginTests.LogIn(pBrowser, "admin", "admin")
    End Sub

    ''' <summary>The demo licence again for the tests that follow.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' DeletedList and the brand test replace the licence in the shared application state, so
        ' it is set back after each test.
        pSite.Host.SetLicence("", False)
    End Sub

    ''' <summary>
    ''' The description goes into the SQL literal unchanged, so a caller must double any single
    ''' quote, as the braces-and-quotes test does. The result is the new row's GUID as 32 hex
    ''' digits.
    ''' </summary>
    Private Function AddScheme(description As String, Optional deleted As Integer = 0) As String
        Dim guid As String = System.Guid.NewGuid().ToString("N")
        Db.Execute(pSite.Database, String.Format("INSERT INTO ninja_schemes (GUID, Description, Deleted) VALUES ('{0}', '{1}', {2})", guid, description, deleted))
        Return guid
    End Function

    ''' <summary>
    ''' The sql is the format string and its {0} takes the second argument. That argument need not
    ''' be a GUID: the duplicate test passes a description.
    ''' </summary>
    Private Function Scalar(sql As String, guid As String) As String
        Return Convert.ToString(Db.Scalar(pSite.Database, String.Format(sql, guid)))
    End Function

    ''' <summary>Clicks the image button with this title in the scheme's row.</summary>
    Private Function Click(page As SiteResponse, guid As String, title As String) As SiteResponse
        ' The tempered pattern ((?!</tr>).)* keeps the match inside one row, so it picks the row
        ' whose clipboard text is this GUID and not a wider span. The GUID is hex only, so it
        ' needs no regex escaping.
        Dim row As String = Regex.Match(page.Text, "<tr[^>]*>((?!</tr>).)*data-clipboard-text=""" & guid & """((?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' This takes the name attribute that comes just before the given title.
        Dim name As String = Regex.Match(row, "name=""([^""]+)"" title=""" & title & """").Groups(1).Value
        ' An image button counts as clicked when its name.x and name.y fields are posted, so
        ' coordinates of 1,1 are enough.
        Return pBrowser.PostBack(PagePath, page, New Dictionary(Of String, String) From {{name & ".x", "1"}, {name & ".y", "1"}})
    End Function

    ''' <summary>The list with the deleted filter set (shown with a branding licence).</summary>
    Private Function DeletedList() As SiteResponse
        ' The licence is set before the GET, so the first page is already rendered under it.
        pSite.Host.SetLicence("", False, True)
        Return pBrowser.PostBack(PagePath, pBrowser.Get(PagePath), New Dictionary(Of String, String) From {
            {"ctl00$cph_01$cbox_FilterDeleted", "on"}, {"ctl00$cph_01$btn_FilterSet.x", "1"}, {"ctl00$cph_01$btn_FilterSet.y", "1"}})
    End Function

    <Fact>
    Public Sub TheGridListsTheSchemesAPageAtATime()
        ' With 21 rows and the two-digit padding, "Qpage 01" to "Qpage 21" sort the same as text
        ' and as numbers. The first page must end at 20 and leave 21 for page 2.
        For i As Integer = 1 To 21
            AddScheme(String.Format("Qpage {0:00}", i))
        Next

        Dim page = pBrowser.Get(PagePath & "?alphaIndex=Q")
        ' This captures the postback target of the pager link whose text is 2. Its quotes appear
        ' HTML-encoded as &#39;, and its event argument is empty.
        Dim nextPage As String = Regex.Match(page.Text, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">2<").Groups(1).Value
        ' The query string is kept on the postback so the list stays narrowed to Q.
        Dim page2 = pBrowser.PostBack(PagePath & "?alphaIndex=Q", page, New Dictionary(Of String, String) From {{"__EVENTTARGET", nextPage}})

        Assert.Contains("Qpage 20", page.Text)
        Assert.DoesNotContain("Qpage 21", page.Text)
        Assert.Contains("Qpage 21", page2.Text)
        Assert.DoesNotContain("Qpage 01", page2.Text)
    End Sub

    <Fact>
    Public Sub TheAlphaIndexNarrowsTheList()
        AddScheme("Xray one")
        AddScheme("Yankee two")

        Dim page = pBrowser.Get(PagePath & "?alphaIndex=X")

        Assert.Contains("schemes.aspx?alphaIndex=Y", page.Text)
        Assert.Contains("Xray one", page.Text)
        Assert.DoesNotContain("Yankee two", page.Text)
    End Sub

    <Theory>
    <InlineData("1", "0")>
    <InlineData("3", "1")>
    Public Sub DuplicateCopiesTheSchemeWithGroupsAndAccountsWhenAsked(method As String, copies As String)
        ' With method "1" the copy must get 0 groups and 0 accounts. With method "3" it gets 1 of
        ' each, which means the deleted group d and account e are left out.
        Dim guid = AddScheme("Original " & method)
        ' The account of a deleted group stays behind.
        Db.Execute(pSite.Database, String.Format("INSERT INTO ninja_groups (GUID, SchemeGUID) VALUES ('g{1}', '{0}');" &
                   "INSERT INTO ninja_accounts (GUID, SchemeGUID, GroupGUID) VALUES ('a{1}', '{0}', 'g{1}');" &
                   "INSERT INTO ninja_groups (GUID, SchemeGUID, Deleted) VALUES ('d{1}', '{0}', 1);" &
                   "INSERT INTO ninja_accounts (GUID, SchemeGUID, GroupGUID) VALUES ('e{1}', '{0}', 'd{1}')", guid, guid.Substring(1)))

        ' The GET under alphaIndex=O supplies the view state. The hidden field names the scheme,
        ' the radio value picks the method, and the button coordinates fire the duplicate.
        Dim r = pBrowser.PostBack(PagePath, pBrowser.Get(PagePath & "?alphaIndex=O"), New Dictionary(Of String, String) From {
            {"ctl00$cph_01$hid_ExportSchemeGUID", guid}, {"ctl00$cph_01$rad_DuplicateScheme", method},
            {"ctl00$cph_01$btn_DuplicateScheme.x", "1"}, {"ctl00$cph_01$btn_DuplicateScheme.y", "1"}})

        ' The copy is found by the " [DUPL]" suffix added to the description.
        Dim copy = Scalar("SELECT GUID FROM ninja_schemes WHERE Description='{0} [DUPL]'", "Original " & method)
        Assert.Contains("Original " & method & " [DUPL]", r.Text)
        Assert.Equal(copies, Scalar("SELECT COUNT(*) FROM ninja_groups WHERE SchemeGUID='{0}'", copy))
        Assert.Equal(copies, Scalar("SELECT COUNT(*) FROM ninja_accounts WHERE SchemeGUID='{0}'", copy))
    End Sub

    <Fact>
    Public Sub ADescriptionWithBracesQuotesAndMarkupIsListedAndHandedToTheScriptsAsText()
        ' Each part tests something different: the braces test format strings, the apostrophe
        ' tests the SQL and script string quoting, and the tags test HTML encoding.
        Const description As String = "Brace {x} O'Hara <i>x</i>"
        ' The quote is doubled only for the SQL literal, so the stored description equals the
        ' constant.
        Dim guid = AddScheme(description.Replace("'", "''"))

        Dim page = pBrowser.Get(PagePath & "?alphaIndex=B")

        ' The table cell must show the markup as text, so the page holds the encoded form.
        Assert.Contains("<td>" & Net.WebUtility.HtmlEncode(description) & "</td>", page.Text)
        ' The onclick as the browser reads it: a string literal that holds the description as HTML text.
        Dim onclick As String = Net.WebUtility.HtmlDecode(Regex.Match(page.Text, "onclick=""(showDuplicateScheme\(&#39;" & guid & "[^""]*)""").Groups(1).Value)
        ' The literal may hold no bare quote and no "<", and a backslash only as the start of an
        ' escape. Raw markup or an unescaped apostrophe would make the match fail.
        Dim literal As Match = Regex.Match(onclick, "^showDuplicateScheme\('\w+', '((?:[^'\\<]|\\.)*)'\)$")
        Assert.True(literal.Success, onclick)
        ' Undoing the script escapes and then the HTML encoding must give back the exact
        ' description.
        Assert.Equal(description, Net.WebUtility.HtmlDecode(Regex.Unescape(literal.Groups(1).Value)))
    End Sub

    <Fact>
    Public Sub DeleteTakesTheSchemeOffTheList()
        Dim guid = AddScheme("Delete me")

        ' Under D the list holds "Delete me", so the row and its button are on the page.
        Dim r = Click(pBrowser.Get(PagePath & "?alphaIndex=D"), guid, "Delete scheme")

        ' Delete only sets the flag and keeps the row. Tinyint values come back as numbers, so the
        ' value reads "1".
        Assert.Equal("1", Scalar("SELECT Deleted FROM ninja_schemes WHERE GUID='{0}'", guid))
        Assert.DoesNotContain("Delete me", r.Text)
    End Sub

    <Fact>
    Public Sub TheDeletedFilterListsTheDeletedSchemes()
        AddScheme("Deleted one", 1)
        AddScheme("Kept one")

        Dim page = DeletedList()

        Assert.Contains("Deleted one", page.Text)
        Assert.DoesNotContain("Kept one", page.Text)
    End Sub

    <Fact>
    Public Sub RestoreBringsADeletedSchemeBack()
        Dim guid = AddScheme("Restore me", 1)

        ' The restore button is taken from the deleted list, because the row only shows there.
        Click(DeletedList(), guid, "Restore scheme")

        Assert.Equal("0", Scalar("SELECT Deleted FROM ninja_schemes WHERE GUID='{0}'", guid))
    End Sub

    <Fact>
    Public Sub RemoveDeletesADeletedSchemeForGood()
        Dim guid = AddScheme("Remove me", 1)

        Click(DeletedList(), guid, "Remove scheme")

        ' A count of 0 shows the row itself is gone, unlike Delete, which only sets the flag.
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM ninja_schemes WHERE GUID='{0}'", guid))
    End Sub

    <Fact>
    Public Sub ToggleBrandSetsTheBrandFlag()
        ' The licence is put in place before the page is fetched, since the click needs the row's
        ' Toggle brand button in that page.
        pSite.Host.SetLicence("5724c85885ed4c5b9a0d124ce1c30c4e", False)
        Dim guid = AddScheme("Brand me")

        Click(pBrowser.Get(PagePath & "?alphaIndex=B"), guid, "Toggle brand")

        Assert.Equal("1", Scalar("SELECT isBrand FROM ninja_schemes WHERE GUID='{0}'", guid))
    End Sub

    <Fact>
    Public Sub ExportDownloadsTheSerializedScheme()
        Dim guid = AddScheme("Export me")

        Dim r = Click(pBrowser.Get(PagePath & "?alphaIndex=E"), guid, "Export scheme")

        ' The response body is the downloaded file itself, read back as a data set.
        Dim ds = HelpersObnorelPublic.Data.DeserializeDataset(r.Body, True, "<SERIALIZATION_KEY>")
        Assert.StartsWith("attachment; filename=""export_scheme_", r.Header("Content-Disposition"))
        Assert.Equal("Export me", ds.Tables("ninja_schemes").Rows(0)("Description"))
    End Sub

    <Fact>
    Public Sub AUserWithoutTheShowRightIsRefused()
        ' This agent has only the two rights listed, and the page refuses it.
        Db.Execute(pSite.Database, "INSERT INTO ninja_agents (GUID, LoginName, LoginPsw, Rights) VALUES ('noshowright', 'noshow', 'pw', '11;12')")
        ' A separate browser keeps this login apart from the admin session in pBrowser.
        Dim browser As New Browser(pSite)
        LoginTests.LogIn(browser, "noshow", "pw")

        ' The whole body is the refusal text, with no page markup around it.
        Assert.Equal("You are not allowed to see this page!", browser.Get(PagePath).Text)
    End Sub
End Class
