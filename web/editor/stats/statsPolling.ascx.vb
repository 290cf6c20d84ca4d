Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Polls of one scheme (?sid=) per time slice of five minutes over the period chosen: the chart,
''' fed by handlers/stats/polling.ashx, the most licences that polled in one slice, and the export
''' of the slices as a CSV file.
''' </summary>
Partial Public Class editor_stats_statsPolling
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Loads the poll counts of one scheme per five-minute slice over the chosen number of hours,
    ''' shows the highest count and hands the same scheme, period and slice length to a browser
    ''' chart that fetches its own data. Init builds the period choice and keeps the scheme GUID in
    ''' a hidden field. Load copies the period to a second hidden field, queries the slices and
    ''' registers the chart script. The export click writes the slices that Load just queried as a
    ''' semicolon-separated file, so it depends on Load running first.
    ''' </summary>
    Private Const Interval As Integer = 300
    ''' <summary>
    ''' Refilled on every Load, including postbacks, so the export always uses the period currently
    ''' selected.
    ''' </summary>
    Private pPolls As List(Of AutoprovLibs.v2.Structures.DB.poll_counter)

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        Dim vars As SessionVars = CType(Session("SessionVariables"), SessionVars)
        ' Response.Redirect ends the response here, so no later step runs without a session agent.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

        ' Period in hours.
        With rad_period
            ' The items are rebuilt on every request, before posted values are applied, so the
            ' selected period survives postbacks.
            .RepeatDirection = RepeatDirection.Horizontal
            .RepeatLayout = RepeatLayout.Flow
            .AutoPostBack = True
            .Items.Add(New ListItem("1 hour", "1"))
            .Items.Add(New ListItem("6 hours", "6"))
            .Items.Add(New ListItem("24 hours", "24"))
            ' Values are hours, so 7 days is 7 × 24 = 168.
            .Items.Add(New ListItem("7 days", "168"))
        End With
        If Not IsPostBack Then
            ' Read only on the first request; after that the hidden field carries it through
            ' postbacks.
            hid_schemeGUID.Value = Request.QueryString("sid")
            rad_period.SelectedValue = "24"
        End If
        lbl_maxLicenses.Text = "Max. licences: "
        lbl_period.Text = "Period: "
        btn_export.ImageUrl = Consts.URLs.Images.Icons.x48.downloadfile
        btn_export.AlternateText = "Export"
        btn_export.ToolTip = "Export the polls as CSV"

        HelpersObnorelPublic.Scripts.RegisterFileHeader(Page, "~/js/kendo.all.min.js", False)
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The chart script reads the period from this hidden field in the browser.
        hid_period.Value = rad_period.SelectedValue
        pPolls = Queries2.Stats.Polling.GetPollStats(hid_schemeGUID.Value, CInt(hid_period.Value), Interval)
        ' Max throws on an empty list, so an empty result shows 0.
        val_maxLicenses.Text = If(pPolls.Count = 0, 0, pPolls.Max(Function(p) p.PollCount)).ToString
        LoadJS_Chart()
    End Sub

    Private Sub btn_export_Click(sender As Object, e As ImageClickEventArgs) Handles btn_export.Click
        Dim csv As New Text.StringBuilder("TimeSlice;PollCount" & vbCrLf)
        For Each p As AutoprovLibs.v2.Structures.DB.poll_counter In pPolls
            ' One line per slice: the slice time to the second, a semicolon, then the count.
            csv.AppendFormat("{0:yyyy-MM-dd HH:mm:ss};{1}" & vbCrLf, p.TimeSlice, p.PollCount)
        Next
        HelpersObnorelPublic.HTTP.ResponseBYTE(Text.Encoding.UTF8.GetBytes(csv.ToString), "polls.csv", HelpersObnorelPublic.HTTP.ResponseType.Attachment, "text/csv")
    End Sub

    Private Sub LoadJS_Chart()
        Dim sb As New Text.StringBuilder
        sb.AppendLine("$(function(){")
        ' Doubled braces are literal braces in AppendFormat; single ones are placeholders.
        sb.AppendFormat("  $('#{0}').kendoChart({{", div_stats.ClientID).AppendLine()
        sb.AppendLine("    dataSource: new kendo.data.DataSource({")
        sb.AppendFormat("      transport: {{ read: {{ dataType: 'json', cache: false, url: '{0}',", ResolveUrl("~/handlers/stats/polling.ashx")).AppendLine()
        ' The scheme and period are read from the hidden fields when the chart loads, and the
        ' interval is the same constant as the server query, so chart and maximum share slices.
        sb.AppendFormat("        data: {{ sid: $('#{0}').val(), period: $('#{1}').val(), interval: {2} }} }} }}", hid_schemeGUID.ClientID, hid_period.ClientID, Interval).AppendLine()
        sb.AppendLine("    }),")
        sb.AppendLine("    title: { text: 'Licences polling' },")
        sb.AppendLine("    series: [{ field: 'PollCount', type: 'area', name: 'Licences', color: 'lightseagreen' }],")
        sb.AppendLine("    categoryAxis: { field: 'TimeSlice', labels: { rotation: -60 } },")
        sb.AppendLine("    tooltip: { visible: true },")
        sb.AppendLine("    legend: { visible: false }")
        sb.AppendLine("  });")
        sb.AppendLine("});")
        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "js_editor_stats_statsPolling")
    End Sub

End Class
