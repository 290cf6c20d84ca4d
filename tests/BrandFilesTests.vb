Imports System.Text.RegularExpressions

''' <summary>
''' Issue "Brand files and their uploads": the upload handlers keep a list of files in the session
''' and save it into the scheme's files; brandFiles.aspx lists, downloads and deletes them.
''' </summary>
<Collection("site")>
Public Class BrandFilesTests
    Private Const Handlers As String = "/handlers/phone_params/"
    Private ReadOnly pSite As Site
    Private ReadOnly pBrowser As Browser
    ''' <summary>
    ''' A fresh scheme GUID for each test instance; xUnit builds one instance per test, so each test
    ''' uploads into, lists and saves the files of a scheme of its own.
    ''' </summary>
    Private ReadOnly pSid As String = Guid.NewGuid().ToString("N")

    Public Sub New(site As Site)
        pSite = site
        pBrowser = New Browser(site)
        ' The constructor logs the browser in before any handler call, since the last test shows
        ' that a browser which never logged in gets no data from the handlers.
        LoginTests.LogIn(pBrowser, "admin", "admin")
        Db.Execute(site.Database, String.Format("INSERT INTO ninja_schemes (GUID, Description) VALUES ('{0}', 'Brand {0}')", pSid))
    End Sub

    ''' <summary>Posts one file as the page's upload does, dated 15.11.2023 12:00 UTC (lastModified in ms).</summary>
    Private Function Upload(browser As Browser, name As String, text As String) As String
        Dim b As String = Guid.NewGuid().ToString("N")
        ' The body has two parts separated by the boundary b, each header block ending in an empty
        ' CRLF line: the hidden last-modified field under the page's own field name, then the file
        ' under "file" as text/plain, closed by "--b--".
        Dim body As String = String.Format("--{0}{1}Content-Disposition: form-data; name=""ctl00$cph_01$hid_lastModified""{1}{1}1700049600000{1}" &
            "--{0}{1}Content-Disposition: form-data; name=""file""; filename=""{2}""{1}Content-Type: text/plain{1}{1}{3}{1}--{0}--{1}", b, vbCrLf, name, text)
        ' The response text is the handler's JSON, which the tests search for FileAccepted,
        ' FileName, FileSize and GUID.
        Return browser.Send("POST", Handlers & "fileUpload.ashx", "multipart/form-data; boundary=" & b, System.Text.Encoding.UTF8.GetBytes(body)).Text
    End Function

    Private Function Listed() As String
        ' The JSON list of the files uploaded in this browser's session and not yet saved into a
        ' scheme; "[]" when there are none.
        Return pBrowser.Get(Handlers & "getUploadedFiles.ashx").Text
    End Function

    Private Function AddFile(name As String) As String
        Dim guid As String = System.Guid.NewGuid().ToString("N")
        ' Stores a file straight into the test's scheme, bypassing the upload handlers, with
        ' FileSize 3 matching the three bytes of FileBytes; the returned GUID lets a test check
        ' the row afterwards.
        Db.Execute(pSite.Database, String.Format("INSERT INTO ninja_files (GUID, SchemeGUID, FileName, FileSize, FileBytes) VALUES ('{0}', '{1}', '{2}', 3, 0x414243)", guid, pSid, name))
        Return guid
    End Function

    ''' <summary>Clicks the image button of the grid's first row in column 0 (download) or 1 (delete).</summary>
    Private Function ClickFirstRow(column As Integer) As SiteResponse
        Dim url As String = "/editor/phone_params/brandFiles.aspx?sid=" & pSid
        ' The column number becomes the last digit of the control name, so only columns 0 to 9 can
        ' be reached this way.
        Dim button As String = "ctl00$cph_01$rGrid$ctl00$ctl01$ctl0" & column
        ' The page is fetched first so the postback carries its hidden fields; the name.x and
        ' name.y pair is how an image button click reaches the server.
        Return pBrowser.PostBack(url, pBrowser.Get(url), New Dictionary(Of String, String) From {{button & ".x", "1"}, {button & ".y", "1"}})
    End Function

    <Fact>
    Public Sub FileUploadAcceptsAFile()
        Dim json As String = Upload(pBrowser, "a.txt", "hello")

        Assert.Contains("""FileAccepted"":true", json)
        ' FileSize 5 is the byte length of "hello" in UTF-8.
        Assert.Contains("""FileName"":""a.txt"",""FileSize"":5", json)
    End Sub

    <Fact>
    Public Sub GetUploadedFilesListsTheUploads()
        Upload(pBrowser, "a.txt", "hello")
        Upload(pBrowser, "b.txt", "hi")

        ' The names come back in upload order.
        Assert.Equal({"a.txt", "b.txt"}, Regex.Matches(Listed(), """FileName"":""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
    End Sub

    <Fact>
    Public Sub RemoveUploadedFileDropsOne()
        Upload(pBrowser, "a.txt", "hello")
        ' The GUID is taken from the second upload's answer, so only b.txt should leave the list.
        Dim guid As String = Regex.Match(Upload(pBrowser, "b.txt", "hi"), """GUID"":""(\w+)""").Groups(1).Value

        pBrowser.Get(Handlers & "removeUploadedFile.ashx?guid=" & guid)

        Assert.Contains("a.txt", Listed())
        Assert.DoesNotContain("b.txt", Listed())
    End Sub

    <Fact>
    Public Sub UploadFilesBatchSavesTheListIntoTheSchemeReplacingSameNamedFiles()
        ' A stored a.txt of 3 bytes that the batch has to replace with the uploaded 5-byte one.
        AddFile("a.txt")
        Upload(pBrowser, "a.txt", "hello")
        Upload(pBrowser, "b.txt", "hi")

        Dim json As String = pBrowser.Get(Handlers & "uploadFilesBatch.ashx?sid=" & pSid).Text

        ' Both uploads are counted, but only a.txt is reported as replaced, since b.txt had no
        ' stored file of the same name.
        Assert.Contains("""FilesToUploadCount"":2", json)
        Assert.Contains("""ReplacedFiles"":[""a.txt""]", json)
        ' Saving empties the session's upload list.
        Assert.Equal("[]", Listed())
        Dim page As String = pBrowser.Get("/editor/phone_params/brandFiles.aspx?sid=" & pSid).Text
        ' The size 5 B shows that the stored file was replaced; the date comes from the posted
        ' lastModified, with any two-digit hour accepted.
        Assert.Matches("<td>a.txt</td><td[^>]*>5 B</td><td[^>]*>15.11.2023 \d\d:00</td>", page)
        Assert.Matches("<td>b.txt</td><td[^>]*>2 B</td>", page)
    End Sub

    <Fact>
    Public Sub TheFileNamesAreShownAsText()
        AddFile("<b>x</b>.txt")

        Dim page As String = pBrowser.Get("/editor/phone_params/brandFiles.aspx?sid=" & pSid).Text

        ' The name is HTML-encoded in its cell instead of being rendered as markup.
        Assert.Contains("<td>&lt;b&gt;x&lt;/b&gt;.txt</td>", page)
        ' The uploads and the replaced files, as the page's script shows them.
        Assert.Contains(".append($('<span/>').text(fileName + ' (' + formatFileSize(data[i].FileSize) + ')'))", page)
        Assert.Contains("strReplacedFiles += '<br>""<b>' + $('<div/>').text(item).html() + '</b>""';", page)
    End Sub

    <Fact>
    Public Sub DownloadGivesTheFile()
        AddFile("c.bin")

        ' Column 0 of the only row is the download button; the answer body is the stored bytes
        ' themselves.
        Dim r = ClickFirstRow(0)

        Assert.Equal("ABC", r.Text)
        Assert.Contains("filename=""c.bin""", r.Header("Content-Disposition"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheFile()
        Dim guid As String = AddFile("d.txt")

        ' Column 1 deletes; the answer to the postback is the page again, now without the row.
        Dim r = ClickFirstRow(1)

        Assert.Equal(0L, CLng(Db.Scalar(pSite.Database, "SELECT COUNT(*) FROM ninja_files WHERE GUID='" & guid & "'")))
        Assert.DoesNotContain("d.txt", r.Text)
    End Sub

    <Fact>
    Public Sub AFileAlreadyOnTheListIsRefused()
        Upload(pBrowser, "a.txt", "hello")

        Dim json As String = Upload(pBrowser, "a.txt", "hello")

        Assert.Contains("""FileAccepted"":false", json)
        ' The refused second upload leaves a single entry.
        Assert.Single(Regex.Matches(Listed(), "a.txt").Cast(Of Match))
    End Sub

    <Fact>
    Public Sub WithoutASessionTheHandlersGiveNoData()
        ' A browser that has never logged in, so it has no session.
        Dim stranger As New Browser(pSite)

        Assert.Equal("[]", Upload(stranger, "a.txt", "hello"))
        Assert.Equal("[]", stranger.Get(Handlers & "getUploadedFiles.ashx").Text)
        Assert.Equal("", stranger.Get(Handlers & "removeUploadedFile.ashx?guid=x").Text)
        ' The batch handler still answers with JSON, carrying an empty list of saved GUIDs.
        Assert.Contains("""SuccessfulyUploadedFileGUIDs"":[]", stranger.Get(Handlers & "uploadFilesBatch.ashx?sid=" & pSid).Text)
    End Sub
End Class
