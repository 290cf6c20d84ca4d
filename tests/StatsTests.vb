Imports System.Text.RegularExpressions

''' <summary>
''' Issue "Poll statistics": the daily poll counts of a scheme and of all schemes (handlers and
''' chart pages), the polls per time slice of a scheme (handler, page, export), the licence counters
''' shown when the licence enables licensing.
''' </summary>
<Collection("site")>
Public Class StatsTests
    Implements IDisposable

    ''' <summary>
    ''' Kept so that Dispose can reset the licence on the same site after each test.
    ''' </summary>
    Private ReadOnly pSite As Site
    Private ReadOnly pBrowser As Browser
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test inserts its own schemes under fresh
    ''' 32-character hex keys, and the regexes below match only these rows, not rows left by other
    ''' tests.
    ''' </summary>
    Private ReadOnly pA As String = Guid.NewGuid().ToString("N")
    Private ReadOnly pB As String = Guid.NewGuid().ToString("N")

    ''' <summary>Scheme A polled 10, 12 and 15 times on the last three days and by 2 phones today; B 4 and 6, then as lite 3 and 1 today.</summary>
    Public Sub New(site As Site)
        pSite = site
        pBrowser = New Browser(site)
        LoginTests.LogIn(pBrowser, "admin", "admin")
        ' Seeds the counters, incoming polls and licence codes. A's three incoming rows carry two
        ' distinct LICIDs, L1 and L2, which is the 2 the tests expect for today. B's lite rows
        ' give 3 yesterday and 1 today. A's undeleted licence counters sum to 5 + 7 = 12, and the
        ' deleted 100 is left out of that expected 12.
        Db.Execute(site.Database, String.Format("INSERT INTO ninja_schemes (GUID, Description) VALUES ('{0}', 'Alpha {0}'), ('{1}', 'Beta {1}');" &
            "INSERT INTO ninja_poll_counter (GUID, SchemeGUID, IsLite, PollCount, CreatedDate) VALUES " &
            "(REPLACE(UUID(), '-', ''), '{0}', 0, 10, CURDATE() - INTERVAL 3 DAY), (REPLACE(UUID(), '-', ''), '{0}', 0, 12, CURDATE() - INTERVAL 2 DAY), (REPLACE(UUID(), '-', ''), '{0}', 0, 15, CURDATE() - INTERVAL 1 DAY)," &
            "(REPLACE(UUID(), '-', ''), '{1}', 0, 4, CURDATE() - INTERVAL 3 DAY), (REPLACE(UUID(), '-', ''), '{1}', 0, 6, CURDATE() - INTERVAL 2 DAY), (REPLACE(UUID(), '-', ''), '{1}', 1, 3, CURDATE() - INTERVAL 1 DAY);" &
            "INSERT INTO ninja_poll_incoming (SchemeGUID, LICID, IsLite, RoboTimeStamp) VALUES ('{0}', 'L1', 0, UTC_TIMESTAMP() - INTERVAL 20 MINUTE)," &
            "('{0}', 'L2', 0, UTC_TIMESTAMP() - INTERVAL 20 MINUTE), ('{0}', 'L1', 0, UTC_TIMESTAMP() - INTERVAL 20 MINUTE), ('{1}', 'L9', 1, UTC_TIMESTAMP());" &
            "INSERT INTO ninja_keys_licensecodes (GUID, SchemeGUID, LicenseCounter, Deleted) VALUES (REPLACE(UUID(), '-', ''), '{0}', 5, 0), (REPLACE(UUID(), '-', ''), '{0}', 7, 0), (REPLACE(UUID(), '-', ''), '{0}', 100, 1)", pA, pB))
    End Sub

    ''' <summary>The demo licence again for the tests that follow.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Two tests turn licensing on through SetLicence, and xUnit calls Dispose after each test,
        ' so every test starts from the licence with licensing off.
        pSite.Host.SetLicence("", False)
    End Sub

    Private Shared Function Counts(json As String, field As String) As Integer()
        ' Returns each unquoted integer of the field in document order, so
        ' {"PollsCount":10},{"PollsCount":12} gives {10, 12}. The field name goes into the pattern
        ' unescaped.
        Return Regex.Matches(json, """" & field & """:(\d+)").Cast(Of Match).Select(Function(m) CInt(m.Groups(1).Value)).ToArray()
    End Function

    ''' <summary>The counts of the rows of StatsAllDEV.ashx with this SchemeGUID.</summary>
    Private Shared Function Series(json As String, schemeKey As String) As Integer()
        ' The closing quote right after the key keeps pB from also matching pB_LITE rows. [^}]*
        ' stops at the first closing brace, so each row object must be flat.
        Return Counts(String.Concat(Regex.Matches(json, "\{""SchemeGUID"":""" & schemeKey & """[^}]*\}").Cast(Of Match).Select(Function(m) m.Value)), "PollsCount")
    End Function

    <Fact>
    Public Sub StatsDEVGivesTheDailyCountsAndTodaysPhones()
        ' The three daily counts come first, then today's count of distinct phones.
        Assert.Equal({10, 12, 15, 2}, Counts(pBrowser.Get("/handlers/stats/StatsDEV.ashx?sid=" & pA).Text, "PollsCount"))
    End Sub

    <Fact>
    Public Sub StatsAllDEVGivesEverySchemeWithItsLiteSeries()
        Dim json As String = pBrowser.Get("/handlers/stats/StatsAllDEV.ashx").Text

        Assert.Equal({10, 12, 15, 2}, Series(json, pA))
        Assert.Equal({4, 6}, Series(json, pB))
        Assert.Equal({3, 1}, Series(json, pB & "_LITE"))
    End Sub

    <Fact>
    Public Sub PollingGivesEveryFiveMinuteSliceOfThePeriod()
        Dim json As String = pBrowser.Get("/handlers/stats/polling.ashx?sid=" & pA & "&period=1").Text
        ' Slice starts are read from the Date(ms) values in the JSON.
        Dim slices = Regex.Matches(json, "Date\((\d+)\)").Cast(Of Match).Select(Function(m) CLng(m.Groups(1).Value)).ToArray()

        ' The three rows of A share one timestamp and two LICIDs, so the whole sum of 2 must lie
        ' in a single slice.
        Assert.Equal(2, Counts(json, "PollCount").Sum())
        Assert.Contains(2, Counts(json, "PollCount"))
        ' The count may be 12 or 13, depending on where the current time falls on the five-minute
        ' grid. 300000 ms is five minutes.
        Assert.InRange(slices.Length, 12, 13)
        Assert.All(slices, Sub(ms) Assert.Equal(0L, ms Mod 300000L))
    End Sub

    <Fact>
    Public Sub StatsDEVShowsTheChartAndWithLicensingTheLicenceCounters()
        ' Fetched before licensing is turned on, so this is the page without the licence counters.
        Dim demo As String = pBrowser.Get("/editor/stats/statsDEV.aspx?sid=" & pA).Text
        pSite.Host.SetLicence("", True)
        Dim licensing As String = pBrowser.Get("/editor/stats/statsDEV.aspx?sid=" & pA).Text

        Assert.Contains("kendoStockChart", demo)
        Assert.Contains("/handlers/stats/StatsDEV.ashx", demo)
        Assert.DoesNotContain("Lic.Qty", demo)
        ' A's row must show 2 phones and then the licence counter sum of 12.
        Assert.Matches("Alpha " & pA & "</td>\s*<td[^>]*>2</td>\s*<td[^>]*>12</td>", licensing)
    End Sub

    <Fact>
    Public Sub StatsAllDEVShowsTheChartItsOptionsAndWithLicensingTheCounters()
        pSite.Host.SetLicence("", True)
        Dim page As String = pBrowser.Get("/editor/stats/statsAllDEV.aspx").Text

        ' B's lite series is a separate option with the _LITE key and a (LITE) description.
        Assert.Contains("SchemeGUID:'" & pB & "_LITE', SchemeDesc:'Beta " & pB & " (LITE)'", page)
        Assert.Contains("/handlers/stats/StatsAllDEV.ashx", page)
        Assert.Contains("<option value=""column"">column</option>", page)
        Assert.Contains("checked=""checked""", page)
        Assert.Matches("Alpha " & pA & "</td>\s*<td[^>]*>2</td>\s*<td[^>]*>12</td>", page)
    End Sub

    <Fact>
    Public Sub StatsSchemeOpens()
        Dim r = pBrowser.Get("/editor/stats/statsScheme.aspx")

        Assert.Equal(200, r.Status)
        Assert.Contains("div_chart", r.Text)
    End Sub

    <Fact>
    Public Sub StatsPollingSchemeShowsTheMaximumAndExportsThePeriod()
        Dim url As String = "/editor/stats/statsPollingScheme.aspx?sid=" & pA
        Dim page = pBrowser.Get(url)
        ' Image buttons post a click as name.x and name.y, which is how the export button is
        ' pressed here.
        Dim csv = pBrowser.PostBack(url, page, New Dictionary(Of String, String) From {
            {"ctl00$cph_01$uc_polling$rad_period", "1"}, {"ctl00$cph_01$uc_polling$btn_export.x", "1"}, {"ctl00$cph_01$uc_polling$btn_export.y", "1"}})

        Assert.Matches("val_maxLicenses"">2<", page.Text)
        Assert.Contains("/handlers/stats/polling.ashx", page.Text)
        Assert.Equal("text/csv", csv.Header("Content-Type").Split(";"c)(0))
        ' A header line, then 12 or 13 CRLF-ended lines, each with a date and time and a count of
        ' 0 or 2.
        Assert.Matches("^TimeSlice;PollCount\r\n(\S+ \S+;[02]\r\n){12,13}$", csv.Text)
        Assert.Contains(";2" & vbCrLf, csv.Text)
    End Sub

    <Fact>
    Public Sub WithoutASessionTheHandlersGiveNothingAndThePagesGoToTheErrorPage()
        ' Never logged in, so this browser has no session.
        Dim stranger As New Browser(pSite)

        For Each handler In {"StatsDEV.ashx?sid=" & pA, "StatsAllDEV.ashx", "polling.ashx?sid=" & pA}
            Assert.Empty(stranger.Get("/handlers/stats/" & handler).Body)
        Next
        For Each page In {"statsDEV.aspx?sid=" & pA, "statsAllDEV.aspx", "statsPollingScheme.aspx?sid=" & pA}
            ' The pages answer with a redirect, which is read from the Location header.
            Assert.EndsWith("/editor/builder/error.aspx", stranger.Get("/editor/stats/" & page).Header("Location"))
        Next
    End Sub
End Class
