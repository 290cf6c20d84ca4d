Imports System.Globalization
Imports System.Text.RegularExpressions
Imports UglyToad.PdfPig

''' <summary>
''' Issue "Partner billing and price tiers": a partner's monthly billing (licenseCalculationTER), its
''' CISCO LITE statements and its price tiers (licensePricing), behind a licence with licensing enabled.
''' Each test has a partner of its own; its months count back from the current one.
''' </summary>
<Collection("site")>
Public Class PartnerBillingTests
    Implements IDisposable

    Private Const PagePath As String = "/editor/licensing/licenseCalculationTER.aspx"
    Private Const PricingPath As String = "/editor/licensing/licensePricing.aspx"
    ''' <summary>
    ''' Every tier and request goes to this one scheme; only the lite test and the profile listing
    ''' use pLite.
    ''' </summary>
    Private Const Scheme As String = "s9"
    ''' <summary>
    ''' A partner GUID unique to each test instance, so rows left by other tests never enter this
    ''' partner's months.
    ''' </summary>
    Private ReadOnly pCustomer As String = "p" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Private ReadOnly pLite As String = "l" & Guid.NewGuid().ToString("N").Substring(0, 12)
    ''' <summary>
    ''' The same file as in LicenseCalculation2023Tests; the shared "site" collection keeps the two
    ''' classes from running at the same time.
    ''' </summary>
    Private ReadOnly pXml As String = IO.Path.Combine("C:\NinjaAutoprovAppData\", "extern_scheme_definitions.xml")
    Private ReadOnly pSite As Site
    Private ReadOnly pBrowser As Browser

    Public Sub New(site As Site)
        pSite = site
        pBrowser = New Browser(site)
        LoginTests.LogIn(pBrowser, "admin", "admin")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pXml))
        ' Partner Nine gets the billed profile and a lite profile; these descriptions become
        ' Partner_Nine, Profile_Nine and Lite_Nine in the statement links.
        IO.File.WriteAllText(pXml, String.Format("<extern_schemes><customer guid=""{0}"" description=""Partner Nine""><scheme guid=""{1}"" description=""Profile Nine"" />" &
                                                 "<scheme guid=""{2}"" description=""Lite Nine"" is_lite=""true"" /></customer></extern_schemes>", pCustomer, Scheme, pLite))
        Sql("INSERT INTO ninja_keys_request_customers (GUID, Company) VALUES ('{0}', 'Partner Nine')", pCustomer)
        ' Licensing is enabled for every test; the demo test turns it off again, and so does
        ' Dispose after each test.
        pSite.Host.SetLicence("c9", True)
    End Sub

    ''' <summary>The demo licence again for the tests that follow.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        pSite.Host.SetLicence("", False)
        IO.File.Delete(pXml)
    End Sub

    Private Sub Sql(text As String, ParamArray args As Object())
        ' InvariantCulture keeps dates as yyyy-MM-dd and prices such as 1.5 with a dot inside the
        ' SQL, whatever the machine's culture.
        Db.Execute(pSite.Database, String.Format(CultureInfo.InvariantCulture, text, args))
    End Sub

    ''' <summary>The first day of the month this many months back.</summary>
    Private Shared Function Month(back As Integer) As Date
        ' Counts from the first of the current month, so Month(0) is this month and Month(1) the
        ' last complete one.
        Return New Date(Today.Year, Today.Month, 1).AddMonths(-back)
    End Function

    Private Sub Tier(start As Date, limit As Integer, price As Double, Optional customer As String = Nothing)
        Sql("INSERT INTO ninja_keys_licensepricing (GUID, CustomerGUID, SchemeGUID, CalculationStart, LowerQuantityLimit, UnitPrice) VALUES ('{0}', '{1}', '{2}', '{3:yyyy-MM-dd}', {4}, {5})",
            Guid.NewGuid().ToString("N"), If(customer, pCustomer), Scheme, start, limit, price)
    End Sub

    ''' <summary>A request of the partner: 0 add, 1 terminate, 2 change quantity.</summary>
    Private Sub Request(type As Integer, key As String, quantity As Integer, day As Date, Optional customer As String = Nothing)
        ' Invoice and customer numbers are derived from the key, so on a statement a key's row
        ' starts with INV-key, CX-key and then the key.
        Sql("INSERT INTO ninja_keys_request_history (CustomerGUID, SchemeGUID, RequestType, InvoiceNumber, CustomerNumber, LicenseKey, Quantity, CreatedDate) VALUES ('{0}', '{1}', {2}, 'INV-{3}', 'CX-{3}', '{3}', {4}, '{5:yyyy-MM-dd}')",
            If(customer, pCustomer), Scheme, type, key, quantity, day)
    End Sub

    ''' <summary>Chooses the partner, then its profile, and runs the billing.</summary>
    Private Function Bill(Optional browser As Browser = Nothing, Optional customer As String = Nothing) As String
        ' The defaults let the parallel test bill a second partner in a browser of its own.
        browser = If(browser, pBrowser) : customer = If(customer, pCustomer)
        ' Choosing the partner is a postback of its own, after which the profile list holds that
        ' partner's schemes.
        Dim page = browser.PostBack(PagePath, browser.Get(PagePath), New Dictionary(Of String, String) From {{"ctl00$cph_01$cmb_customers", customer}})
        ' The second postback builds on the page the first returned, sending both choices again
        ' together with the button.
        Return browser.PostBack(PagePath, page, New Dictionary(Of String, String) From {
            {"ctl00$cph_01$cmb_customers", customer}, {"ctl00$cph_01$cmb_schemes", Scheme}, {"ctl00$cph_01$btn_get", "Abrechnung"}}).Text
    End Function

    ''' <summary>The stored calculation of a month: key quantity x days @ unit price.</summary>
    Private Function Rows(calcMonth As Date) As String
        ' One string for the month, ordered by key, such as "K1 2x30@3"; a month without rows
        ' yields an empty string.
        Return Convert.ToString(Db.Scalar(pSite.Database, String.Format("SELECT GROUP_CONCAT(CONCAT(LicenseKey, ' ', Quantity, 'x', CalculationDays, '@', UnitPrice) ORDER BY LicenseKey SEPARATOR ', ') FROM ninja_keys_request_license_calculation WHERE CustomerGUID='{0}' AND CalculationMonth='{1:yyyy-MM-dd}'", pCustomer, calcMonth)))
    End Function

    Private Shared Function PdfText(pdf As Object) As String
        ' Page texts are joined with spaces, but within a page the cells run together, hence
        ' expected strings like "Sum License Keys:3Sum Licenses:15".
        Using doc = PdfDocument.Open(CType(pdf, Byte()))
            Return String.Join(" ", doc.GetPages().Select(Function(p) p.Text))
        End Using
    End Function

    ''' <summary>The pricing page with the partner's profile chosen, as a click on its row does.</summary>
    Private Function ChoosePair() As SiteResponse
        Return pBrowser.PostBack(PricingPath, pBrowser.Get(PricingPath), New Dictionary(Of String, String) From {
            {"ctl00$cph_01$hid_customerGUID", pCustomer}, {"ctl00$cph_01$hid_schemeGUID", Scheme}, {"ctl00$cph_01$btn_dummy", ""}})
    End Function

    ''' <summary>Clicks the image button whose name the pattern's group finds, posting the fields given too.</summary>
    Private Function ClickImage(page As SiteResponse, namePattern As String, Optional fields As Dictionary(Of String, String) = Nothing) As SiteResponse
        ' The pattern's first group is the control name; with no match the name is empty and only
        ' ".x" and ".y" are posted.
        Dim name As String = Regex.Match(page.Text, namePattern).Groups(1).Value
        fields = If(fields, New Dictionary(Of String, String))
        ' The coordinates are how an image button click reaches the server.
        fields(name & ".x") = "1" : fields(name & ".y") = "1"
        Return pBrowser.PostBack(PricingPath, page, fields)
    End Function

    ''' <summary>Fills the grid's edit row (month, lower limit, unit price) and clicks its Insert or Update.</summary>
    Private Function SaveTier(page As SiteResponse, button As String, start As Date, limit As String, price As String) As SiteResponse
        ' The first two text boxes on the page are taken as lower limit and unit price, so the
        ' edit row's boxes have to come first among the page's text inputs.
        Dim boxes = Regex.Matches(page.Text, "<input type=""text""[^>]* name=""([^""]+)""")
        ' The month box is found by its name ending in $CalculationStart and gets a yyyy-MM value.
        Return ClickImage(page, "name=""([^""]+)"" title=""" & button & """", New Dictionary(Of String, String) From {
            {Regex.Match(page.Text, "name=""([^""]+\$CalculationStart)""").Groups(1).Value, start.ToString("yyyy-MM")},
            {boxes(0).Groups(1).Value, limit}, {boxes(1).Groups(1).Value, price}})
    End Function

    <Fact>
    Public Sub TheDemoLicenceRefusesTheBillingThePricingAndTheRemoval()
        ' The constructor enabled licensing, so this test turns it off first.
        pSite.Host.SetLicence("", False)

        Assert.Equal("You are not allowed to see this page!", pBrowser.Get(PagePath).Text)
        Assert.Equal("You are not allowed to see this page!", pBrowser.Get(PricingPath).Text)
        ' The removal handler answers with an empty body.
        Assert.Empty(pBrowser.Get("/handlers/removeCalculation.ashx?guid=x").Body)
    End Sub

    <Fact>
    Public Sub ChoosingAPartnerListsItsProfiles()
        Request(0, "K1", 1, Month(1))
        ' Two more history rows, one for the lite scheme and one for a scheme that the XML file
        ' does not define.
        Sql("INSERT INTO ninja_keys_request_history (CustomerGUID, SchemeGUID) VALUES ('{0}', '{1}'), ('{0}', 'unknown9')", pCustomer, pLite)

        Dim page = pBrowser.PostBack(PagePath, pBrowser.Get(PagePath), New Dictionary(Of String, String) From {{"ctl00$cph_01$cmb_customers", pCustomer}})

        Dim profiles As String = Regex.Match(page.Text, "<select name=""ctl00\$cph_01\$cmb_schemes""((?!</select>).)*", RegexOptions.Singleline).Value
        ' Two options are expected in all, one of them the billed profile.
        Assert.Equal(2, Regex.Matches(profiles, "<option").Count)
        Assert.Contains("<option value=""s9"">Profile Nine</option>", profiles)
    End Sub

    ''' <summary>
    ''' Three months: K1 and K2 added on the 1st of the first, K1 terminated and K2 raised to 12 in the
    ''' second, K3 added on the 10th of the last. Tiers: from 1 at 3.00, from 10 at 1.50.
    ''' </summary>
    <Fact>
    Public Sub ABillingRunStoresEachMonthsCalculationAndStatement()
        ' Both tiers start with the first month; as K2 at quantity 12 shows later, each key is
        ' priced by its own quantity, 10 or more getting 1.50.
        Tier(Month(3), 1, 3) : Tier(Month(3), 10, 1.5)
        Sql("INSERT INTO ninja_keys_licensecodes (GUID, CustomerGUID, SchemeGUID, InvoiceNumber, CustomerNumber, LicenseKey, LicenseDate, DeletedDate, Billing) VALUES " &
            "('{0}1', '{0}', '{1}', 'INV-K1', 'CX-K1', 'K1', '{2:yyyy-MM-dd}', '{3:yyyy-MM-dd}', 1), ('{0}2', '{0}', '{1}', 'INV-K2', 'CX-K2', 'K2', '{2:yyyy-MM-dd}', '1899-12-31', 1)",
            pCustomer, Scheme, Month(3), Month(2).AddDays(4))
        Request(0, "K1", 2, Month(3)) : Request(0, "K2", 3, Month(3))
        ' K1 is terminated on day 5 of the second month and K2 raised to 12 on day 20.
        Request(1, "K1", 2, Month(2).AddDays(4)) : Request(2, "K2", 12, Month(2).AddDays(19))
        ' K3 is added on day 10 of the last month.
        Request(0, "K3", 1, Month(1).AddDays(9))

        ' One run bills all three past months.
        Dim html As String = Bill()

        ' The first month counts at most 30 days: a 28-day month gives 28, a 31-day month gives
        ' 30.
        Dim firstDays As Integer = Math.Min(Date.DaysInMonth(Month(3).Year, Month(3).Month), 30)
        ' Day 10 to the month's end inclusive: 22 days in a 31-day month, 21 in a 30-day one.
        Dim k3Days As Integer = Date.DaysInMonth(Month(1).Year, Month(1).Month) - 9
        Assert.Equal(String.Format("K1 2x{0}@3, K2 3x{0}@3", firstDays), Rows(Month(3)))
        ' The second month still bills K1 and K2 at their old quantities; the termination and the
        ' raise show only in the month after.
        Assert.Equal("K1 2x30@3, K2 3x30@3", Rows(Month(2)))
        ' One statement link per billed month, three in all, none of them lite.
        Assert.Equal(3, Regex.Matches(html, "lite=0").Count)
        Dim text As String = PdfText(Db.Scalar(pSite.Database, String.Format("SELECT PDF FROM ninja_keys_request_license_calculation_hardcopy WHERE CustomerGUID='{0}' AND CalculationMonth='{1:yyyy-MM-dd}'", pCustomer, Month(1))))
        Assert.Contains("Partner:Partner Nine", text)
        ' The last month still lists K1 (2), K2 (12) and K3 (1): 3 keys and 15 licences.
        Assert.Contains("Sum License Keys:3Sum Licenses:15", text)
        ' quantity x days x unit price / 30
        Assert.Contains("INV-K1CX-K1K102" & FormatCurrency(3, 3) & Month(3).ToString("dd.MM.yyyy") & Month(2).AddDays(4).ToString("dd.MM.yyyy") &
                        Month(0).AddDays(-1).ToString("dd.MM.yyyy") & "30" & FormatCurrency(6, 3), text)
        ' K1 runs to the last day of the last month, 2 x 30 x 3.00 / 30 = 6.00; K2 at 12 reaches
        ' the limit of 10, so 12 x 30 x 1.50 / 30 = 18.00.
        Assert.Contains("INV-K2CX-K2K212" & FormatCurrency(1.5, 3) & Month(3).ToString("dd.MM.yyyy") & "30" & FormatCurrency(18, 3), text)
        ' K3 is billed for its days only: 1 x 22 x 3.00 / 30 = 2.20 in a 31-day month, which is
        ' k3Days / 10.
        Assert.Contains("INV-K3CX-K3K301" & FormatCurrency(3, 3) & Month(1).AddDays(9).ToString("dd.MM.yyyy") & k3Days.ToString("00") & FormatCurrency(k3Days / 10, 3), text)
        ' 6 + 18 + k3Days / 10, for example 26.20 in a 31-day month.
        Assert.Contains("Total amount for this month" & FormatCurrency(24 + k3Days / 10, 3), text)

        ' A stored month keeps its statement.
        Assert.Equal(ParseGuids(html), ParseGuids(Bill()))
    End Sub

    Private Shared Function ParseGuids(html As String) As String
        ' The statement GUIDs in page order; a second run returning the same list shows that
        ' stored months keep their statements.
        Return String.Join(",", Regex.Matches(html, "\?pdf=(\w+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub ALicenceTerminatedTwoMonthsBackIsNoLongerBilled()
        Tier(Month(3), 1, 3)
        ' K1 is terminated on day 20 of the first month.
        Request(0, "K1", 2, Month(3)) : Request(1, "K1", 2, Month(3).AddDays(19))

        Bill()

        ' The month after the termination is still billed in full, at 30 days.
        Assert.Equal("K1 2x30@3", Rows(Month(2)))
        ' Two months after the termination nothing is stored.
        Assert.Equal("", Rows(Month(1)))
    End Sub

    <Fact>
    Public Sub EachMonthIsPricedWithTheTiersOfItsPricingPeriod()
        ' The second tier starts a month later, so each month takes the tier whose period covers
        ' it: 3 first, then 2.
        Tier(Month(2), 1, 3) : Tier(Month(1), 1, 2)
        Request(0, "K1", 1, Month(2))

        Bill()

        Assert.EndsWith("@3", Rows(Month(2)))
        Assert.Equal("K1 1x30@2", Rows(Month(1)))
    End Sub

    <Fact>
    Public Sub TwoPartnersBilledAtTheSameTimeGetStatementsOfTheirOwn()
        Dim other As String = "q" & Guid.NewGuid().ToString("N").Substring(0, 12)
        ' Both partners share the scheme but differ in their descriptions, so each statement can
        ' be checked for the other partner's word.
        IO.File.WriteAllText(pXml, String.Format("<extern_schemes><customer guid=""{0}"" description=""Partner Nine""><scheme guid=""{2}"" description=""Profile Nine"" /></customer>" &
                                                 "<customer guid=""{1}"" description=""Partner Ten""><scheme guid=""{2}"" description=""Profile Ten"" /></customer></extern_schemes>", pCustomer, other, Scheme))
        Sql("INSERT INTO ninja_keys_request_customers (GUID, Company) VALUES ('{0}', 'Partner Ten')", other)
        ' A second logged-in browser has a session cookie of its own, so the two runs share no
        ' session.
        Dim otherBrowser As New Browser(pSite)
        LoginTests.LogIn(otherBrowser, "admin", "admin")
        For Each customer In {pCustomer, other}
            Tier(Month(3), 1, 3, customer) : Request(0, "K1", 1, Month(3), customer)
        Next

        ' Both billings run at the same time.
        Threading.Tasks.Parallel.Invoke(Sub() Bill(), Sub() Bill(otherBrowser, other))

        For back As Integer = 1 To 3
            For Each partner In {Tuple.Create(pCustomer, "Partner Nine", "Ten"), Tuple.Create(other, "Partner Ten", "Nine")}
                Dim text As String = PdfText(Db.Scalar(pSite.Database, String.Format("SELECT PDF FROM ninja_keys_request_license_calculation_hardcopy WHERE CustomerGUID='{0}' AND CalculationMonth='{1:yyyy-MM-dd}'", partner.Item1, Month(back))))
                Assert.Contains("Partner:" & partner.Item2, text)
                ' Item3 is a word found only in the other partner's descriptions.
                Assert.DoesNotContain(partner.Item3, text)
            Next
        Next
    End Sub

    <Fact>
    Public Sub AStoredStatementDownloads()
        Dim guid As String = pCustomer & "hc"
        Sql("INSERT INTO ninja_keys_request_license_calculation_hardcopy (GUID, CustomerGUID, SchemeGUID, CalculationMonth, PDF) VALUES ('{0}', '{1}', '{2}', '2025-04-01', '%PDF nine')", guid, pCustomer, Scheme)

        ' Given pdf, the billing page answers with the stored statement's bytes.
        Dim r = pBrowser.Get(PagePath & "?pdf=" & guid & "&y=2025&m=4&cus=Partner_Nine&sch=Profile_Nine&lite=0")

        Assert.Equal("%PDF nine", r.Text)
        ' The name is built from the year, the unpadded month, the partner and the profile.
        Assert.Contains("filename=""2025_4_Partner_Nine_Profile_Nine.pdf""", r.Header("Content-Disposition"))
    End Sub

    <Fact>
    Public Sub RemovingAStatementRemovesItsMonthsCalculation()
        Dim guid As String = pCustomer & "hc"
        Sql("INSERT INTO ninja_keys_request_license_calculation_hardcopy (GUID, CustomerGUID, SchemeGUID, CalculationMonth) VALUES ('{0}', '{1}', '{2}', '2025-04-01')", guid, pCustomer, Scheme)
        Sql("INSERT INTO ninja_keys_request_license_calculation (GUID, CustomerGUID, SchemeGUID, LicenseKey, CalculationMonth) VALUES ('{0}1', '{0}', '{1}', 'K1', '2025-04-01'), ('{0}2', '{0}', '{1}', 'K2', '2025-04-01'), ('{0}3', '{0}', '{1}', 'K1', '2025-03-01')", pCustomer, Scheme)

        ' "1" for a removed statement.
        Assert.Equal("1", pBrowser.Get("/handlers/removeCalculation.ashx?guid=" & guid).Text)

        Assert.Equal(0L, Db.Scalar(pSite.Database, "SELECT COUNT(*) FROM ninja_keys_request_license_calculation_hardcopy WHERE GUID='" & guid & "'"))
        ' The calculation rows of the same partner and month go with the statement, while the
        ' other month's row stays.
        Assert.Equal("", Rows(New Date(2025, 4, 1)))
        Assert.StartsWith("K1 ", Rows(New Date(2025, 3, 1)))
        ' "0" once there is nothing left to remove.
        Assert.Equal("0", pBrowser.Get("/handlers/removeCalculation.ashx?guid=" & guid).Text)
    End Sub

    <Fact>
    Public Sub TheLiteButtonMakesTheStatementsOfThePastMonths()
        For Each licid As String In {"ABCD-1234-EFGH-5678-IJKL-MNOPQRSTUV", "WXYZ-9876-EFGH-5432-IJKL-ZYXWVUTSRQ"}
            ' Two lite keys polled in the middle of the last month, each with IsLite 1.
            Sql("INSERT INTO ninja_poll_incoming_month_distinct (LICID, SchemeGUID, IsLite, CreatedDate, CreatedDateYear, CreatedDateMonth) VALUES ('{0}', '{1}', 1, '{2:yyyy-MM-dd}', {3}, {4})",
                licid, pLite, Month(1).AddDays(14), Month(1).Year, Month(1).Month)
        Next

        ' The lite button needs no partner or profile to be chosen first.
        Dim html As String = pBrowser.PostBack(PagePath, pBrowser.Get(PagePath), New Dictionary(Of String, String) From {{"ctl00$cph_01$btn_get_lite", "Abrechnung CISCO LITE"}}).Text

        ' One statement link per lite scheme and month, marked lite=1.
        Assert.Contains(String.Format("&amp;y={0}&amp;m={1}&amp;cus=Partner_Nine&amp;sch=Lite_Nine&amp;lite=1", Month(1).Year, Month(1).Month), html)
        Dim text As String = PdfText(Db.Scalar(pSite.Database, "SELECT PDF FROM ninja_poll_incoming_calculation_lite_pdf WHERE SchemeGUID='" & pLite & "'"))
        ' Each lite key costs 0.30 and is masked as in the other statements.
        Assert.Contains("ABCD-xxxx-EFGH-5678-xxxx-xxxxxxxxUV" & FormatCurrency(0.3, 3), text)
        ' 2 keys x 0.30 = 0.60.
        Assert.Contains("Total amount for this month" & FormatCurrency(0.6, 3), text)
    End Sub

    <Fact>
    Public Sub ChoosingAPairShowsItsTiers()
        ' The pair has a request, and the pricing list is expected to show it.
        Request(0, "K1", 1, Month(1))
        Tier(New Date(2025, 3, 1), 10, 2.5)

        Dim list As String = pBrowser.Get(PricingPath).Text
        Dim grid As String = ChoosePair().Text

        Assert.Matches("<tr customerGUID=""" & pCustomer & """ schemeGUID=""s9"">\s*<td[^>]*>Partner Nine</td><td[^>]*>Profile Nine</td>", list)
        ' Months are shown as MM/yyyy and prices with three decimals.
        Assert.Contains("Calculation start: 03/2025", grid)
        Assert.Contains("<td>03/2025</td><td>10</td><td>2.500</td>", grid)
    End Sub

    <Fact>
    Public Sub ATierIsAdded()
        ' Setting __EVENTTARGET to a grid control's name raises that control's postback event as a
        ' link click would; the returned page holds the insert row used next.
        Dim page = pBrowser.PostBack(PricingPath, ChoosePair(), New Dictionary(Of String, String) From {{"__EVENTTARGET", "ctl00$cph_01$rGrid$ctl00$ctl00$ctl00"}})

        ' The price is typed with a decimal comma here.
        Dim grid As String = SaveTier(page, "Insert", New Date(2025, 5, 1), "20", "1,75").Text

        Assert.Contains("<td>05/2025</td><td>20</td><td>1.750</td>", grid)
        ' The price is stored with a dot, whichever separator was typed.
        Assert.Equal("2025-05-01 20 1.75", Db.Scalar(pSite.Database, "SELECT CONCAT(DATE(CalculationStart), ' ', LowerQuantityLimit, ' ', UnitPrice) FROM ninja_keys_licensepricing WHERE CustomerGUID='" & pCustomer & "' AND SchemeGUID='s9'"))
    End Sub

    <Fact>
    Public Sub ATierIsEdited()
        Tier(New Date(2025, 3, 1), 10, 2.5)
        ' The edit icon of the tier's row puts that row into edit mode.
        Dim page = ClickImage(ChoosePair(), "name=""([^""]+)"" src=""[^""]*ico16_edit.png""")

        ' This time the price is typed with a dot.
        Dim grid As String = SaveTier(page, "Update", New Date(2025, 6, 1), "5", "4.25").Text

        Assert.Contains("<td>06/2025</td><td>5</td><td>4.250</td>", grid)
        ' The old price no longer appears.
        Assert.DoesNotContain("2.500", grid)
    End Sub

    <Fact>
    Public Sub ATierIsDeleted()
        Tier(New Date(2025, 3, 1), 10, 2.5)

        ' The delete button of the tier's row.
        Dim grid As String = ClickImage(ChoosePair(), "name=""([^""]+)"" title=""Delete""").Text

        ' The grid shows its empty text once no tier is left.
        Assert.Contains("No records to display.", grid)
        Assert.Equal(0L, Db.Scalar(pSite.Database, "SELECT COUNT(*) FROM ninja_keys_licensepricing WHERE CustomerGUID='" & pCustomer & "'"))
    End Sub
End Class
