Imports System.Text.RegularExpressions
Imports UglyToad.PdfPig

''' <summary>
''' Issue "Licence calculation 2023 and the PDF handlers": monthly statements of the Cisco products,
''' behind a licence (licensing enabled) of the customer whose super admins make them.
''' </summary>
<Collection("site")>
Public Class LicenseCalculation2023Tests
    Implements IDisposable

    ''' <summary>
    ''' The licence's customer GUID, passed to SetLicence by the tests that need licensing enabled.
    ''' </summary>
    Private Const Customer As String = "5724c85885ed4c5b9a0d124ce1c30c4e"
    ''' <summary>
    ''' The Basic product's scheme GUID, used alike in the XML file, the poll rows, the stored PDFs
    ''' and the generation request.
    ''' </summary>
    Private Const Basic As String = "52d6b4a076e845b8b87154542a5de815"
    Private Const BasicLevel As String = "Smartlicensing_SF_NinjaRMM_2023_CiscoHWRegister_Basic"
    Private Const PagePath As String = "/editor/licensing/licenseCalculation2023.aspx"
    ''' <summary>
    ''' PartnerBillingTests writes the same file; the shared "site" collection, whose tests xUnit
    ''' does not run in parallel, keeps the two classes from overwriting each other's file mid-test.
    ''' </summary>
    Private ReadOnly pXml As String = IO.Path.Combine("C:\NinjaAutoprovAppData\", "extern_scheme_definitions.xml")
    Private ReadOnly pSite As Site
    Private ReadOnly pBrowser As Browser

    Public Sub New(site As Site)
        pSite = site
        pBrowser = New Browser(site)
        ' Login happens under the default licence; the tests that need licensing switch it on
        ' afterwards.
        LoginTests.LogIn(pBrowser, "admin", "admin")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pXml))
        ' One partner, p1, with the Basic scheme; these descriptions reappear in the PDF text and
        ' in the download names.
        IO.File.WriteAllText(pXml, "<extern_schemes><customer guid=""p1"" description=""Partner One""><scheme guid=""" & Basic &
                             """ description=""Cisco Basic"" license_level_of_product=""" & BasicLevel & """ /></customer></extern_schemes>")
    End Sub

    ''' <summary>The demo licence again for the tests that follow.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls this after every test, so even a failed test leaves the demo licence set and
        ' the file removed.
        pSite.Host.SetLicence("", False)
        IO.File.Delete(pXml)
    End Sub

    Private Sub AddPoll(year As Integer, month As Integer, licid As String)
        ' One licence key per row, dated the 15th of the given month, with year and month also
        ' stored in columns of their own.
        Db.Execute(pSite.Database, String.Format("INSERT INTO ninja_poll_incoming_month_distinct (LICID, SchemeGUID, LicenseLevelOfProduct, CreatedDate, CreatedDateYear, CreatedDateMonth) VALUES ('{0}', '{1}', '{2}', '{3}-{4}-15', {3}, {4})", licid, Basic, BasicLevel, year, month))
    End Sub

    ''' <summary>The months of the Basic product, as its button lists them.</summary>
    Private Function ListBasic() As String
        ' Posting the button's name with its caption is how a submit button click arrives; the
        ' page is fetched first for its hidden fields.
        Return pBrowser.PostBack(PagePath, pBrowser.Get(PagePath), New Dictionary(Of String, String) From {{"ctl00$cph_01$btn_get_cisco_basic", "Abrechnung CISCO BASIC"}}).Text
    End Function

    ''' <summary>The request the page's script sends for a month without a PDF.</summary>
    Private Function GeneratePdf(year As Integer, month As Integer) As SiteResponse
        ' Year and month travel as strings inside the JSON, which is escaped as a whole into the
        ' form_data query value.
        Dim formData As String = String.Format("{{""scheme_guid"":""{0}"",""year"":""{1}"",""month"":""{2}"",""is_lite"":""false"",""license_level_of_product"":""{3}""}}", Basic, year, month, BasicLevel)
        Return pBrowser.Get("/handlers/licensing/licCalc2023_genPDF.ashx?form_data=" & Uri.EscapeDataString(formData))
    End Function

    <Fact>
    Public Sub TheDemoLicenceRefusesThePageAndTheHandlers()
        AddPoll(2020, 1, "DEMO-0001")

        ' The page answers with nothing but the refusal text.
        Assert.Equal("You are not allowed to see this page!", pBrowser.Get(PagePath).Text)
        ' The handlers answer with an empty body.
        Assert.Empty(GeneratePdf(2020, 1).Body)
        Assert.Empty(pBrowser.Get("/handlers/licensing/licenseCalcHardCopies.ashx?cid=p1&sid=s1").Body)
    End Sub

    <Fact>
    Public Sub TheButtonListsThePastMonthsWithPolls()
        pSite.Host.SetLicence(Customer, True)
        AddPoll(2021, 1, "AAAA-1111")
        AddPoll(2021, 2, "BBBB-2222")
        ' A PDF row already stored for the first month; the listing needs no PDF bytes.
        Db.Execute(pSite.Database, "INSERT INTO ninja_license_calculation_cisco2023_pdf (GUID, SchemeGUID, LicenseLevelOfProduct, CalculationMonth) VALUES ('stored202101', '" & Basic & "', '" & BasicLevel & "', '2021-01-01')")

        Dim html As String = ListBasic()

        ' A month with a stored PDF gets a download link with its GUID, the year, the unpadded
        ' month and the description with its space turned into an underscore; "&amp;" because the
        ' link sits in HTML.
        Assert.Contains("licCalc2023_dlPDF.ashx?guid=stored202101&amp;y=2021&amp;m=1&amp;desc=Cisco_Basic", html)
        ' A past month with polls but no PDF instead gets an element marked for loading, carrying
        ' its year and month.
        Assert.Matches("class=""css_have_to_load""[^>]*data-year=""2021"" data-month=""2""", html)
    End Sub

    <Fact>
    Public Sub GeneratingAMonthStoresItsStatementAsPdf()
        pSite.Host.SetLicence(Customer, True)
        ' Two keys polled in one month, so the statement's sum of keys is 2.
        AddPoll(2022, 3, "ABCD-1234-EFGH-5678-IJKL-MNOPQRSTUV")
        AddPoll(2022, 3, "WXYZ-9876-EFGH-5432-IJKL-ZYXWVUTSRQ")

        Dim answer As String = GeneratePdf(2022, 3).Text

        ' The answer names the GUID under which the generated PDF was stored.
        Dim guid As String = Regex.Match(answer, """pdf_guid"":""(\w+)""").Groups(1).Value
        Assert.Contains("""year"":2022,""month"":3,""scheme_desc"":""Cisco Basic""", answer)
        ' The PDF is read back from the table rather than from the answer, which shows that it was
        ' stored.
        Using pdf = PdfDocument.Open(CType(Db.Scalar(pSite.Database, "SELECT PDF FROM ninja_license_calculation_cisco2023_pdf WHERE GUID='" & guid & "'"), Byte()))
            Dim text As String = String.Join(" ", pdf.GetPages().Select(Function(p) p.Text))
            ' Month name and year are accepted in either order.
            Assert.Matches("March.*2022|2022.*March", text)
            Assert.Contains("Partner:Partner One", text)
            Assert.Contains("Profile:Cisco Basic", text)
            Assert.Contains("Sum License Keys:2", text)
            ' From ABCD-1234-EFGH-5678-IJKL-MNOPQRSTUV the statement keeps the first, third and
            ' fourth groups and the last two characters, and masks the rest with x.
            Assert.Contains("ABCD-xxxx-EFGH-5678-xxxx-xxxxxxxxUV", text)
        End Using
        ' The listing now links the newly stored PDF.
        Assert.Contains("guid=" & guid, ListBasic())
    End Sub

    <Fact>
    Public Sub AStoredMonthDownloadsAsPdf()
        pSite.Host.SetLicence(Customer, True)
        ' A PDF column holding plain text is enough here, because the handler returns the bytes
        ' exactly as stored.
        Db.Execute(pSite.Database, "INSERT INTO ninja_license_calculation_cisco2023_pdf (GUID, CalculationMonth, PDF) VALUES ('stored202306', '2023-06-01', '%PDF stored')")

        Dim r = pBrowser.Get("/handlers/licensing/licCalc2023_dlPDF.ashx?guid=stored202306&y=2023&m=6&desc=Cisco_Basic")

        Assert.Equal("%PDF stored", r.Text)
        Assert.Equal("application/pdf", r.Header("Content-Type"))
        ' The download name is calculation_, then the year, the two-digit month and the
        ' description.
        Assert.Contains("filename=""calculation_2023_06_Cisco_Basic.pdf""", r.Header("Content-Disposition"))
        ' A slash in desc gives the same file name as an underscore.
        Assert.Contains("filename=""calculation_2023_06_Cisco_Basic.pdf""", pBrowser.Get("/handlers/licensing/licCalc2023_dlPDF.ashx?guid=stored202306&y=2023&m=6&desc=Cisco/Basic").Header("Content-Disposition"))
    End Sub

    <Fact>
    Public Sub TheHardCopiesAreListedAndDownloaded()
        pSite.Host.SetLicence(Customer, True)
        Db.Execute(pSite.Database, "INSERT INTO ninja_keys_request_license_calculation_hardcopy (GUID, CustomerGUID, SchemeGUID, CalculationMonth, PDF) VALUES ('hardcopy1', 'p1', 's1', '2020-05-01', 'hard copy')")

        ' DataLength 9 is the length of "hard copy"; Year and Month come from CalculationMonth.
        Assert.Equal("[{""GUID"":""hardcopy1"",""Year"":2020,""Month"":5,""DataLength"":9}]", pBrowser.Get("/handlers/licensing/licenseCalcHardCopies.ashx?cid=p1&sid=s1").Text)
        ' A second handler returns the stored bytes by their GUID.
        Assert.Equal("hard copy", pBrowser.Get("/handlers/licensing/licenseCalcDownloadPDF.ashx?guid=hardcopy1&y=2020&m=5&cus=P&sch=S").Text)
    End Sub
End Class
