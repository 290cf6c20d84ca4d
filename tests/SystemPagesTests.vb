Imports System.Text.RegularExpressions

''' <summary>Issue "System pages": the licence page, the global IP restrictions and the agents, as the default agent.</summary>
<Collection("site")>
Public Class SystemPagesTests
    Private Const LicensePage As String = "/editor/system/license.aspx"
    Private Const IpPage As String = "/editor/system/GlobalIPRestrictions.aspx"
    Private Const AgentsPage As String = "/editor/system/agents.aspx"
    Private ReadOnly pSite As Site
    Private ReadOnly pBrowser As Browser

    Public Sub New(site As Site)
        pSite = site
        pBrowser = New Browser(site)
        ' Each test gets a new instance and so its own admin session.
        LoginTests.LogIn(pBrowser, "admin", "admin")
    End Sub

    ''' <summary>Posts the licence page's upload form with the file.</summary>
    Private Function Upload(fileName As String, data As Byte()) As SiteResponse
        ' The page is fetched first so that its hidden fields, the postback state, can be echoed
        ' in the multipart body.
        Dim page = pBrowser.Get(LicensePage)
        ' A random boundary keeps the boundary text from appearing in the posted data.
        Dim b = "----b" & Guid.NewGuid().ToString("N")
        Dim body As New IO.MemoryStream
        ' Appends a string to the body as UTF-8 bytes.
        Dim write = Sub(s As String) body.Write(Text.Encoding.UTF8.GetBytes(s), 0, Text.Encoding.UTF8.GetByteCount(s))
        ' The pattern expects type, then name, then value within one input tag, in the order the
        ' page renders them.
        For Each m As Match In Regex.Matches(page.Text, "<input type=""hidden"" name=""([^""]*)""[^>]*value=""([^""]*)""")
            ' Attribute values are HTML-encoded on the page and must be posted decoded.
            write(String.Format("--{0}{1}Content-Disposition: form-data; name=""{2}""{1}{1}{3}{1}", b, vbCrLf, m.Groups(1).Value, Net.WebUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        ' The button's name and value tell the page which button submitted the form.
        write(String.Format("--{0}{1}Content-Disposition: form-data; name=""ctl00$cph_01$btn_Load""{1}{1}Load{1}", b, vbCrLf))
        write(String.Format("--{0}{1}Content-Disposition: form-data; name=""ctl00$cph_01$upl_Upload""; filename=""{2}""{1}{1}", b, vbCrLf, fileName))
        body.Write(data, 0, data.Length)
        ' The CRLF ends the file data, and the boundary followed by -- closes the body.
        write(String.Format("{1}--{0}--{1}", b, vbCrLf))
        Return pBrowser.Send("POST", LicensePage, "multipart/form-data; boundary=" & b, body.ToArray())
    End Function

    ''' <summary>Posts the page back with the fields whose names end with the given suffixes.</summary>
    Private Function Post(url As String, page As SiteResponse, fields As Dictionary(Of String, String)) As SiteResponse
        Dim all As New Dictionary(Of String, String)
        For Each f In fields
            ' Each suffix is widened to the first full control name on the page that ends with it,
            ' so $btn_save becomes the complete name ending in it. A suffix found nowhere maps to
            ' the empty name.
            all(Regex.Match(page.Text, "name=""([^""]*" & Regex.Escape(f.Key) & ")""").Groups(1).Value) = f.Value
        Next
        Return pBrowser.PostBack(url, page, all)
    End Function

    ''' <summary>Clicks the image button (by the start of its alternate text) in the grid row holding the text.</summary>
    Private Function ClickInRow(url As String, page As SiteResponse, rowText As String, alt As String) As SiteResponse
        ' Rows are matched by their rgRow or rgAltRow class, and Singleline lets .*? span line
        ' breaks. First throws when no row contains the text.
        Dim row = Regex.Matches(page.Text, "<tr[^>]*class=""rg(Alt)?Row""[^>]*>.*?</tr>", RegexOptions.Singleline).Cast(Of Match).First(Function(m) m.Value.Contains(rowText)).Value
        ' The name must come before alt in the tag, and alt is matched only at its start, so Edit
        ' matches any alt text beginning with Edit.
        Dim name = Regex.Match(row, "name=""([^""]*)""[^>]*alt=""" & alt).Groups(1).Value
        ' An image button click is posted as its name with .x and .y coordinates.
        Return pBrowser.PostBack(url, page, New Dictionary(Of String, String) From {{name & ".x", "1"}, {name & ".y", "1"}})
    End Function

    Private Function ClickLink(url As String, page As SiteResponse, text As String) As SiteResponse
        ' Finds the __doPostBack link whose text, after an optional image, starts with the given
        ' text. &#39; is the encoded quote in the href. Posting the link's target as __EVENTTARGET
        ' raises the link's click.
        Dim target = Regex.Match(page.Text, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)""[^>]*>(<img[^>]*>)?\s*" & text).Groups(1).Value
        Return pBrowser.PostBack(url, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", target}})
    End Function

    ''' <summary>Adds an agent in the grid's insert row (LoginName, LoginPsw, Firstname, Lastname, Email, Rights, active).</summary>
    Private Function AddAgent(loginName As String, password As String) As SiteResponse
        Dim page = ClickLink(AgentsPage, pBrowser.Get(AgentsPage), "Add new")
        ' Picks the tr that reaches alt="Insert" without crossing a </tr>, then collects every
        ' name in that row in page order.
        Dim names = Regex.Matches(Regex.Match(page.Text, "<tr[^>]*>(?:(?!</tr>).)*alt=""Insert"".*?</tr>", RegexOptions.Singleline).Value, "name=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
        ' names(0) is the Insert button and names(1) is not posted. names(2) to names(8) follow
        ' the field order in the summary, with 11 as Rights and on for the checkbox.
        Return pBrowser.PostBack(AgentsPage, page, New Dictionary(Of String, String) From {{names(0) & ".x", "1"}, {names(0) & ".y", "1"},
            {names(2), loginName}, {names(3), password}, {names(4), "New"}, {names(5), "Agent"}, {names(6), ""}, {names(7), "11"}, {names(8), "on"}})
    End Function

    <Fact>
    Public Sub TheLicencePageShowsTheDemoLicenceAndThisCpuId()
        Dim html = pBrowser.Get(LicensePage).Text

        Assert.Contains("DEMO&nbsp;VERSION", html)
        Assert.Contains("License is not valid or can't be found!", html)
        ' The page must show the CPU ids joined with semicolons.
        Assert.Contains("(CPU id: " & String.Join(";", HelpersObnorelPublic.Common.GetCPUID()) & ")", html)
    End Sub

    <Fact>
    Public Sub UploadingAnotherFileThanALicShowsTheDialog()
        Dim html = Upload("notes.txt", Text.Encoding.UTF8.GetBytes("hello")).Text

        ' The message is matched with backslash-escaped quotes, as it stands in a script string.
        Assert.Contains("Select a valid \"".lic\"" file to upload!", html)
        Assert.DoesNotContain("License loaded", html)
    End Sub

    <Fact>
    Public Sub AnUploadedLicThatIsNoLicenceIsDownloadedAndLeavesTheDemoLicence()
        ' Random content, so the equality check on the download proves the uploaded bytes come
        ' back unchanged.
        Dim data = Text.Encoding.UTF8.GetBytes("no licence " & Guid.NewGuid().ToString())
        Try
            Assert.Contains("License loaded successfuly!", Upload("server.lic", data).Text)

            Dim page = pBrowser.Get(LicensePage)
            ' The page still shows the demo licence, since the uploaded content is no licence.
            Assert.Contains("DEMO&nbsp;VERSION", page.Text)
            Dim download = pBrowser.PostBack(LicensePage, page, New Dictionary(Of String, String) From {{"ctl00$cph_01$btn_downloadLicense.x", "1"}, {"ctl00$cph_01$btn_downloadLicense.y", "1"}})
            Assert.Equal(data, download.Body)
            Assert.Contains("filename=""license.lic""", download.Header("Content-Disposition"))
        Finally
            ' Removes the uploaded file even when an assertion fails, so it does not reach later
            ' tests.
            IO.File.Delete(IO.Path.GetFullPath(AutoprovLibs.ServerLicense.Lic.LicenseFilePath))
        End Try
    End Sub

    <Fact>
    Public Sub AddedIpRestrictionsAreListedWithTheirAddresses()
        ' Each entry is a description and, after the bar, the hidden address list, which starts
        ' with a semicolon.
        For Each entry In {"Added office|;10.1.0.1;10.1.0.2", "Added home|;10.2.0.1"}
            Dim form = ClickLink(IpPage, pBrowser.Get(IpPage), "Add new")
            Post(IpPage, form, New Dictionary(Of String, String) From {{"$tbox_Description", entry.Split("|"c)(0)}, {"$hid_ipAddresses", entry.Split("|"c)(1)}, {"$btn_save", "Save"}})
        Next

        Dim html = pBrowser.Get(IpPage).Text
        Assert.Matches("<td>Added home</td><td><div class=""ip""><span class=""desc"">10.2.0.1</span></div></td>", html)
        Assert.Matches("<td>Added office</td><td><div class=""ip""><span class=""desc"">10.1.0.1</span></div><div class=""ip""><span class=""desc"">10.1.0.2</span></div></td>", html)
    End Sub

    <Fact>
    Public Sub AnEditedIpRestrictionIsListedWithItsNewAddresses()
        Db.Execute(pSite.Database, "INSERT INTO ninja_globaliprestrictions (GUID, Description, IPAddresses) VALUES ('gipr_edit', 'To edit', '10.3.0.1')")
        Dim form = ClickInRow(IpPage, pBrowser.Get(IpPage), "<td>To edit</td>", "Edit")
        ' The edit form carries the stored addresses in its hidden field.
        Assert.Matches("<input type=""hidden""[^>]*hid_ipAddresses"" value=""10.3.0.1""", form.Text)

        Dim html = Post(IpPage, form, New Dictionary(Of String, String) From {{"$tbox_Description", "Edited"}, {"$hid_ipAddresses", "10.3.0.2;10.3.0.3"}, {"$btn_save", "Save"}}).Text

        Assert.Matches("<td>Edited</td><td><div class=""ip""><span class=""desc"">10.3.0.2</span></div><div class=""ip""><span class=""desc"">10.3.0.3</span></div>", html)
        Assert.DoesNotContain("To edit", html)
    End Sub

    <Fact>
    Public Sub ADeletedIpRestrictionLeavesTheList()
        Db.Execute(pSite.Database, "INSERT INTO ninja_globaliprestrictions (GUID, Description, IPAddresses) VALUES ('gipr_delete', 'To delete', '10.4.0.1')")

        Dim html = ClickInRow(IpPage, pBrowser.Get(IpPage), "<td>To delete</td>", "Delete").Text

        Assert.DoesNotContain("To delete", html)
        ' COUNT(*) is a BIGINT in MySQL, hence the Long.
        Assert.Equal(0L, Db.Scalar(pSite.Database, "SELECT COUNT(*) FROM ninja_globaliprestrictions WHERE GUID='gipr_delete'"))
    End Sub

    <Fact>
    Public Sub UsersLoadingTheIpRestrictionsAtOnceGetTheColumnsOfTheirOwnRights()
        ' This agent has rights 121 only, and the test expects its pages to have no Edit buttons.
        Db.Execute(pSite.Database, "INSERT INTO ninja_agents (GUID, LoginName, LoginPsw, Rights) VALUES ('iponly', 'iponly', 'pw', '121')")
        Db.Execute(pSite.Database, "INSERT INTO ninja_globaliprestrictions (GUID, Description, IPAddresses) VALUES ('gipr_both', 'Seen by both', '10.5.0.1')")
        Dim users As New List(Of Tuple(Of Browser, Boolean))
        ' Four sessions of each kind, eight in all, alternating viewer and admin.
        For i As Integer = 1 To 4
            Dim viewer As New Browser(pSite)
            LoginTests.LogIn(viewer, "iponly", "pw")
            Dim editor As New Browser(pSite)
            LoginTests.LogIn(editor, "admin", "admin")
            users.Add(Tuple.Create(viewer, False))
            users.Add(Tuple.Create(editor, True))
        Next

        For round As Integer = 1 To 5
            ' The degree of parallelism equals the user count, so all eight requests can run at
            ' once, five times over. Each page must then show Edit buttons only when its own user
            ' is the admin.
            Dim pages = users.AsParallel().WithDegreeOfParallelism(users.Count).Select(Function(u) Tuple.Create(u.Item1.Get(IpPage).Text, u.Item2)).ToList()

            For Each p In pages
                Assert.Contains("<td>Seen by both</td>", p.Item1)
                ' Item2 is true only for the admin sessions.
                Assert.Equal(p.Item2, p.Item1.Contains("alt=""Edit "))
            Next
        Next
    End Sub

    <Fact>
    Public Sub AnAddedAgentIsListedAndLogsIn()
        ' The password column shows only asterisks.
        Assert.Matches("<td>added_agent</td><td>\*+</td><td>New</td>", AddAgent("added_agent", "pw1").Text)

        Dim r = LoginTests.LogIn(New Browser(pSite), "added_agent", "pw1")
        ' The login page redirects to ../phone_params/schemes.aspx, which resolves to this path
        ' from /editor/builder/.
        Assert.EndsWith("/editor/phone_params/schemes.aspx", r.Header("Location"))
    End Sub

    <Fact>
    Public Sub ALoginNameInUseIsRefused()
        Dim html = AddAgent("admin", "other").Text

        Assert.Contains("This login name is empty or used by another agent!", html)
        ' Exactly one admin row remains after the refusal.
        Assert.Equal(1L, Db.Scalar(pSite.Database, "SELECT COUNT(*) FROM ninja_agents WHERE LoginName='admin'"))
    End Sub

    <Fact>
    Public Sub ShowingThePasswordsListsThem()
        ' Inserted with a plain password so that it can be found in the listing.
        Db.Execute(pSite.Database, "INSERT INTO ninja_agents (GUID, LoginName, LoginPsw, Lastname) VALUES ('agent_psw', 'psw_agent', 'visible-psw', 'Psw')")
        Dim page = pBrowser.Get(AgentsPage)
        ' Passwords are hidden until they are asked for.
        Assert.DoesNotContain("visible-psw", page.Text)

        ' The hidden flag is set and the grid is named as the event target. The listing is then
        ' expected to show the passwords.
        Dim html = Post(AgentsPage, page, New Dictionary(Of String, String) From {{"$hid_showPasswords", "1"}, {"__EVENTTARGET", "ctl00$cph_01$rGrid"}}).Text

        Assert.Contains("<td>psw_agent</td><td>visible-psw</td>", html)
    End Sub

    <Fact>
    Public Sub ADeletedAgentLeavesTheList()
        Db.Execute(pSite.Database, "INSERT INTO ninja_agents (GUID, LoginName, Lastname) VALUES ('agent_delete', 'delete_agent', 'Delete')")

        Dim html = ClickInRow(AgentsPage, pBrowser.Get(AgentsPage), "<td>delete_agent</td>", "Delete").Text

        Assert.DoesNotContain("delete_agent", html)
        ' The row stays in the table with Deleted set to 1.
        Assert.Equal(1, CInt(Db.Scalar(pSite.Database, "SELECT Deleted FROM ninja_agents WHERE GUID='agent_delete'")))
    End Sub

    <Fact>
    Public Sub TheLastSuperAdminIsNotDeleted()
        Dim html = ClickInRow(AgentsPage, pBrowser.Get(AgentsPage), "<td>admin</td>", "Delete").Text

        Assert.Contains("The last super admin can&#39;t be deleted!", html)
        ' The refusal leaves admin's Deleted at 0.
        Assert.Equal(0, CInt(Db.Scalar(pSite.Database, "SELECT Deleted FROM ninja_agents WHERE LoginName='admin'")))
    End Sub
End Class
