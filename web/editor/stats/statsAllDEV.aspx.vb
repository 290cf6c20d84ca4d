' Shows license and poll statistics for an editor session. It checks the session, reads the server
' license, fills a Telerik grid with license counters and emits a Kendo stock chart script. The
' page Init and the grid's Init both call _initPage, which does its work once per request behind a
' flag and then builds the controls and the client script. The grid gets its rows from
' GetLicenseCounters on NeedDataSource. The chart reads JSON from the StatsAllDEV handler in the
' browser, grouped by scheme, and names each series from a scheme lookup array built by a
' server-side query.
Imports HelpersObnorelTelerik.RadGrid
Imports HelpersObnorelPublic
Imports System.Web.UI.WebControls

Partial Class editor_stats_statsAllDEV
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Protected objects"
    ''' <summary>
    ''' Session state loaded by _initPage before any other handler reads it.
    ''' </summary>
    Protected vars As SessionVars
#End Region

#Region "Private objects"
    ''' <summary>
    ''' Lets _initPage do its work only once, although both the page Init and the grid Init call it.
    ''' </summary>
    Private pPageInitialized As Boolean = False
    Private pServerlicense As AutoprovLibs.ServerLicense.Lic
    Private pLicensingEnabled As Boolean
    ''' <summary>
    ''' Filled in rGrid_Init and passed to RenderTableView, and rebuilt for each page instance.
    ''' </summary>
    Private pGridCols As New List(Of HelpersObnorelTelerik.RadGrid.GridColumn)

    ''' <summary>
    ''' Column keys used to build the license grid columns.
    ''' </summary>
    Private Class pGridColums
        Friend Const SchemeGUID As String = "SchemeGUID"
        Friend Const SchemeDescription As String = "SchemeDescription"
        Friend Const LicensesQty As String = "LicensesQty"
        Friend Const LicensesSum As String = "LicensesSum"
    End Class
#End Region

#Region "Page events handlers"
    ''' <summary>
    ''' In ASP.NET a control's Init fires before the page's own Init, so rGrid_Init normally runs
    ''' _initPage first and this call then returns at once.
    ''' </summary>
    Private Sub editor_stats_statsAllDEV_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub
#End Region

#Region "Page methods and functions"
    Private Sub _initPage()
        If pPageInitialized Then Exit Sub
        ' The flag is set before any work, so a nested or repeated call exits at the first line.
        pPageInitialized = True

        ' SESSION VALIDATION
        vars = Session("SessionVariables")
        ' Response.Redirect ends the response, so the code below does not run when the session
        ' check fails.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")
        With vars.agent

        End With

        ' SERVER LICENSE CHECK AND CLEANUP
        pServerlicense = HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License")
        ' This flag decides whether the grid is shown and bound.
        pLicensingEnabled = pServerlicense.Licensing.Enabled

        ' Kendo and its themes are registered here, ahead of the chart script from LoadJS_Chart2
        ' that calls kendoStockChart.
        Scripts.RegisterFileHeader(Me.Page, "~/js/kendo.all.min.js", False)
        Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoCommon, False)
        Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoSilver, False)    ' PAGE INIT

        _initPage()
        LoadObjects()
        LoadJS_Chart2()
    End Sub
#End Region

#Region "Objects event handlers"
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        _initPage()
        ' With licensing off, the grid is hidden and no columns are defined.
        If Not pLicensingEnabled Then
            rGrid.Visible = False
            Exit Sub
        End If
        rGrid.SetGeneralSettings(True, "Default", 440, 680)
        HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()
        pGridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pGridColums.SchemeDescription, True, "Scheme", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pGridColums.LicensesQty, True, "Lic.Qty", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pGridColums.LicensesSum, True, "Lic.Sum", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        ' Renders the columns in the order they were added: scheme, quantity, sum.
        rGrid.MasterTableView.RenderTableView(pGridCols)
    End Sub

    Protected Sub rGrid_NeedDataSource(source As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' Repeats the license test from rGrid_Init, so a disabled grid never queries the counters.
        If Not pLicensingEnabled Then
            rGrid.Visible = False
            Exit Sub
        End If
        Dim data As List(Of AutoprovLibs.v2017.Structures.StatsLicensesCounters)
        data = AutoprovLibs.v2017.Queries.Stats.GetLicenseCounters(True, Nothing)
        rGrid.DataSource = data
    End Sub

    Private Sub LoadObjects()
        btn_close.ImageUrl = Consts.URLs.Images.Icons.x16.[false]
        btn_toggleGrid.ImageUrl = Consts.URLs.Images.Icons.x32.info
        cbox_series_stack.Text = "Stack"
        ' Checked by default to match stack: true in the chart's seriesDefaults.
        cbox_series_stack.Checked = True
        dd_series_type.Text = "Type"
        With dd_series_type
            ' Each item is a Kendo series type that refresh() copies into every series.
            .Items.Add("line")
            .Items.Add("area")
            .Items.Add("bar")
            .Items.Add("bubble")
            .Items.Add("column")
            .Items.Add("verticalLine")
        End With
    End Sub

    Private Sub LoadJS_Chart2()
        Dim sb As New Text.StringBuilder
        Dim sql As New System.Text.StringBuilder

        '- DEFINE SCHEMES LIST -'
        Dim dt As DataTable
        ' The join with ninja_poll_counter keeps only schemes that have poll rows. DISTINCT
        ' collapses the duplicates that come from several polls per scheme.
        sql.Append("SELECT DISTINCT(SCH.GUID), SCH.Description")
        sql.Append(" FROM `ninja_schemes` As SCH, `ninja_poll_counter` As POL")
        sql.Append(" WHERE SCH.GUID = POL.SchemeGUID;")
        dt = SQL2.GetDataTable(sql)
        sb.AppendLine("var schemeDescs = [];")
        For Each drow As DataRow In dt.Rows
            ' Each scheme gives two lookup entries, its GUID and GUID_LITE labelled "(LITE)", so
            ' both grouped series get a name. For example, a scheme described as Alpha yields
            ' Alpha and Alpha (LITE). Descriptions are escaped for the single-quoted JavaScript
            ' literal.
            sb.AppendFormat("schemeDescs.push({{ SchemeGUID:'{0}', SchemeDesc:'{1}' }});", drow(0), System.Web.HttpUtility.JavaScriptStringEncode(drow(1).ToString()))
            sb.AppendFormat("schemeDescs.push({{ SchemeGUID:'{0}_LITE', SchemeDesc:'{1} (LITE)' }});", drow(0), System.Web.HttpUtility.JavaScriptStringEncode(drow(1).ToString()))
        Next

        ' Series take these colors in order, in both the main chart and the navigator.
        sb.AppendLine("var availColors = ['crimson', 'steelblue', 'hotpink', 'dodgerblue', 'coral', 'skyblue', 'indianred', 'cadetblue', 'mediumvioletred', 'orangered', 'darkmagenta', 'forestgreen', 'indigo', 'brown', 'rosybrown'];")

        '- DEFINE DATASOURCE -'
        sb.AppendLine("var dataSource = new kendo.data.DataSource({")
        sb.AppendLine("    transport: {")
        sb.AppendLine("        read: {")
        sb.AppendLine("            dataType: 'json',")
        ' cache: false stops the browser from reusing an earlier handler response.
        sb.AppendLine("            cache: false,")
        sb.AppendFormat("      url: '{0}'", ResolveUrl("~/handlers/stats/StatsAllDEV.ashx"))
        sb.AppendLine("        }")
        sb.AppendLine("    },")
        ' Grouping by SchemeGUID makes the chart draw one series per scheme from the single series
        ' definition below.
        sb.AppendLine("    group: { field: 'SchemeGUID' },")
        sb.AppendLine("    schema: {")
        sb.AppendLine("        model: {")
        sb.AppendLine("            fields: {")
        ' Typing PollsDate as a date lets the stock chart place the points on its date axis.
        sb.AppendLine("                PollsDate: { type: 'date' }")
        sb.AppendLine("            }")
        sb.AppendLine("        }")
        sb.AppendLine("    }")
        sb.AppendLine("});")

        '- DEFINE REDCORDS -'
        sb.AppendLine("var chartData;")

        '- DEFINE FUNCTIONS -'
        sb.AppendLine("function dataBound(e) {")
        sb.AppendLine("    ")
        sb.AppendLine("}")
        sb.AppendLine("function createChart(){")
        sb.AppendFormat("  $('#{0}').kendoStockChart({{", div_chart.ClientID)
        sb.AppendLine("            dateField: 'PollsDate',")
        sb.AppendLine("            dataSource: dataSource,")
        sb.AppendLine("            dataBound: dataBound,")
        sb.AppendLine("            title: { text: 'Polls counter' },")
        sb.AppendLine("            seriesDefaults: {")
        sb.AppendLine("                type: 'line',")
        sb.AppendLine("                stack: true,")
        sb.AppendLine("                missingValues: 'gap'")
        sb.AppendLine("            },")
        sb.AppendLine("            valueAxis: {")
        ' The '00' format pads axis labels to two digits, for example 5 shows as 05.
        sb.AppendLine("                labels: { template: '#= kendo.toString(value, \'00\') #' }")
        sb.AppendLine("            },")
        sb.AppendLine("            categoryAxis: {")
        sb.AppendLine("                labels: { ")
        sb.AppendLine("                    dateFormats: { ")
        sb.AppendLine("                        days: 'dd.MMM',")
        sb.AppendLine("                        months: 'MMM',")
        sb.AppendLine("                        years: 'yyyy'")
        sb.AppendLine("                    }, step:1")
        sb.AppendLine("                }")
        sb.AppendLine("            },")
        sb.AppendLine("            series: [")
        ' group.value holds each group's SchemeGUID, which getSchemeDesc turns into the legend
        ' name.
        sb.AppendLine("                { field: 'PollsCount', name: '#= getSchemeDesc(group.value) #' }")
        sb.AppendLine("            ],")
        sb.AppendLine("            seriesColors: availColors,")
        sb.AppendLine("            tooltip: {")
        sb.AppendLine("                visible: true,")
        sb.AppendLine("                shared: false,")
        sb.AppendLine("                template: '#= series.name #: #= value #'")
        sb.AppendLine("            },")
        sb.AppendLine("            legend: { visible: true, position: 'left' },")
        sb.AppendLine("            navigator: {")
        sb.AppendLine("                dateField: 'PollsDate',")
        sb.AppendLine("                pane: { height: 120 },")
        ' The navigator names its series by the raw group value, without the description lookup.
        sb.AppendLine("                series: [{ field: 'PollsCount', type:'column', name: '#= group.value #' }],")
        sb.AppendLine("                seriesColors: availColors,")
        sb.AppendLine("                categoryAxis: {")
        sb.AppendLine("                    labels: { ")
        sb.AppendLine("                        dateFormats: { days: 'dd.MMM', months: 'MMM', years: 'yyyy' }")
        sb.AppendLine("                    }")
        sb.AppendLine("                },")
        sb.AppendLine("                select: {")
        ' The initial navigator selection covers the seven days up to today, written as
        ' yyyy-MM-dd.
        sb.AppendFormat("              from:'{0}',", Format(Today.AddDays(-7), "yyyy-MM-dd"))
        sb.AppendFormat("              to:'{0}'", Format(Today, "yyyy-MM-dd"))
        sb.AppendLine("                }")
        sb.AppendLine("            }")
        sb.AppendLine("        });")
        sb.AppendLine("}")
        sb.AppendLine("function getSchemeDesc(schemeGUID) {")
        sb.AppendLine("    var schemeDescription = '???';")
        ' find returns undefined for an unknown GUID, so reading SchemeDesc throws and the catch
        ' returns '*???*'.
        sb.AppendLine("    var schemeDescObj = schemeDescs.find( obj => obj.SchemeGUID === schemeGUID );")
        sb.AppendLine("    try {")
        sb.AppendLine("        schemeDescription = schemeDescObj.SchemeDesc;")
        sb.AppendLine("    } catch(e) {")
        sb.AppendLine("        schemeDescription = '*???*'")
        sb.AppendLine("    }")
        sb.AppendLine("    return schemeDescription;")
        sb.AppendLine("}")

        '- CHART LOADED ACTIONS -'
        sb.AppendLine("$(function(){")
        sb.AppendLine("     createChart();")
        sb.AppendLine("     window.setTimeout(function(){")
        ' Binding on div_options catches change events that bubble up from the controls inside it.
        sb.AppendFormat("   $('#{0}').bind('change', refresh);", div_options.ClientID)
        sb.AppendLine("     }, 3000);")    ' prevents immediate refresh that causes data stripping in kendo chart
        sb.AppendLine("});")

        sb.AppendLine("function refresh() {")
        sb.AppendFormat("   var chart = $('#{0}').data('kendoStockChart');", div_chart.ClientID)
        sb.AppendFormat("   var isStack = $('#{0}').prop('checked');", cbox_series_stack.ClientID)
        sb.AppendFormat("   var seriesType = $('#{0}').val();", dd_series_type.ClientID)
        ' The new stack and type values are written into the chart's own options, then
        ' chart.refresh() redraws the chart with them.
        sb.AppendLine("     var series = chart.options.series;")
        sb.AppendLine("     for (var i=0; i<series.length; i++) {")
        sb.AppendLine("         series[i].stack = isStack;")
        sb.AppendLine("         series[i].type = seriesType;")
        sb.AppendLine("     }")
        sb.AppendLine("     chart.refresh();")
        sb.AppendLine("}")

        '- ACTION LAYER -'
        sb.AppendLine("$(function(){")
        ' Both buttons toggle the same two divs, so one click shows or hides the grid and the
        ' close panel together.
        sb.AppendFormat("  $('#{0}, #{1}').click(function(){{", btn_toggleGrid.ClientID, btn_close.ClientID)
        sb.AppendFormat("      $('#{0}').toggle();", div_grid.ClientID)
        sb.AppendFormat("      $('#{0}').toggle();", div_close.ClientID)
        sb.AppendLine("     });")
        sb.AppendLine("});")

        ' The whole script is registered as one block, built from the ClientIDs resolved above.
        Scripts.RegisterBlockHeader(sb.ToString, "js_editor_stats_statsDEV")
    End Sub
#End Region


End Class
