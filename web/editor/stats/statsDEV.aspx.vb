' Shows license and polling statistics for the scheme whose id arrives in the "sid" query string.
' _initPage runs its body once per request, guarded by pPageInitialized. It loads the session
' agent, redirecting when none is present, and reads the licensing flag from the application
' license. It also copies sid into a hidden field, registers the Kendo script and styles, and
' emits the chart script. The RadGrid hides itself when licensing is disabled; otherwise it
' defines its columns at Init and fetches counters in NeedDataSource. The chart loads its data in
' the browser from StatsDEV.ashx, sending the hidden field's value as sid.
Imports HelpersAutoprov.Application
Imports HelpersObnorelPublic
Imports HelpersObnorelTelerik
Imports Telerik.Web.UI

Public Class editor_stats_statsDEV
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region " M E M B E R S "

    ''' <summary>
    ''' Names of the data fields the grid columns bind to; SchemeGUID is declared here but is not
    ''' added as a column.
    ''' </summary>
    Private Class pGridColums
        Friend Const SchemeGUID As String = "SchemeGUID"
        Friend Const SchemeDescription As String = "SchemeDescription"
        Friend Const LicensesQty As String = "LicensesQty"
        Friend Const LicensesSum As String = "LicensesSum"
    End Class

    Protected WithEvents hid_schemeGUID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents rGrid As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents div_chart As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected vars As SessionVars
    ''' <summary>
    ''' Guard that makes _initPage idempotent, because both the page's Init and the grid's Init call
    ''' it.
    ''' </summary>
    Private pPageInitialized As Boolean = False
    Private pServerlicense As AutoprovLibs.ServerLicense.Lic
    Private pLicensingEnabled As Boolean
    ''' <summary>
    ''' Initialized per page instance, so the columns added in rGrid_Init are not duplicated across
    ''' requests.
    ''' </summary>
    Private pGridCols As New List(Of HelpersObnorelTelerik.RadGrid.GridColumn)

#End Region

#Region " P R O P E R T I E S "

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' CType throws InvalidCastException if the running application instance is not
    ''' ASP.global_asax.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

#Region " M E T H O D S "

    Private Sub editor_stats_statsDEV_Init(sender As Object, e As EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Private Sub _initPage()
        If Not pPageInitialized Then
            pPageInitialized = True


            vars = CType(Session("SessionVariables"), SessionVars)
            ' Response.Redirect ends the response by default, so the lines below run only with a
            ' session agent whose GUID is non-empty.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

            'USUARIO
            Dim _agent As HelpersObnorelPublic.Structures.Agent = vars.agent

            'LICENCIA
            pServerlicense = CType(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)
            ' Cached here because both rGrid_Init and rGrid_NeedDataSource decide on grid
            ' visibility from this flag.
            pLicensingEnabled = pServerlicense.Licensing.Enabled

            ' The chart script reads this hidden field in the browser, so the handler request
            ' receives the same sid the page was opened with.
            hid_schemeGUID.Value = Request.QueryString("sid")
            HelpersObnorelPublic.Scripts.RegisterFileHeader(Page, "~/js/kendo.all.min.js", False)
            HelpersObnorelPublic.Styles.RegisterStyleFile(Page, Consts.URLs.CSS.kendoCommon, False)
            HelpersObnorelPublic.Styles.RegisterStyleFile(Page, Consts.URLs.CSS.kendoSilver, False)
            '-oo-
            _initPage()

            LoadJS_Chart2()

        End If
    End Sub

    ''' <summary>
    ''' Child controls raise Init before the page does, so this handler calls _initPage to set
    ''' pLicensingEnabled before reading it; the page's later Init call then returns at once.
    ''' </summary>
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        _initPage()

        If Not pLicensingEnabled Then
            rGrid.Visible = False
        Else

            HelpersObnorelTelerik.RadGrid.SetGeneralSettings(rGrid, True, "Default", 250, 0)
            HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()
            With pGridCols
                .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pGridColums.SchemeDescription, True, "Scheme", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
                .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pGridColums.LicensesQty, True, "Lic.Qty", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
                .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pGridColums.LicensesSum, True, "Lic.Sum", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            End With

            ' Builds the MasterTableView columns from pGridCols; each column's first argument is a
            ' field name from pGridColums, and it must match a property of the bound data.
            HelpersObnorelTelerik.RadGrid.RenderTableView(rGrid.MasterTableView, pGridCols)

        End If

    End Sub

    ''' <summary>
    ''' RadGrid raises this whenever it needs data, for example on first load or a rebind, so the
    ''' licensing check is repeated here.
    ''' </summary>
    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource

        If Not pLicensingEnabled Then
            rGrid.Visible = False
        Else

            ' Read straight from the query string rather than from the hidden field. When sid is
            ' absent, the one-element list holds Nothing.
            Dim pSchemeGUID As String = Request.QueryString("sid")

            Dim pArr As New ArrayList
            pArr.Add(pSchemeGUID)

            Dim pData As List(Of AutoprovLibs.v2017.Structures.StatsLicensesCounters) = AutoprovLibs.v2017.Queries.Stats.GetLicenseCounters(False, pArr)

            rGrid.DataSource = pData

        End If


    End Sub

    ''' <summary>
    ''' Emits the client script for the stock chart. A Kendo DataSource reads JSON from the stats
    ''' handler, and the schema parses PollsDate as a date so the chart can group by date.
    ''' createChart binds the chart to div_chart and runs once the DOM is ready.
    ''' </summary>
    Private Sub LoadJS_Chart2()
        Dim _nl As String = Environment.NewLine
        Dim _js As New Text.StringBuilder

        _js.Append(_nl & "var dataSource = new kendo.data.DataSource({")
        _js.Append(_nl & "    transport: {")
        _js.Append(_nl & "        read: {")
        _js.Append(_nl & "            dataType: 'json',")
        ' With cache false, each read adds a no-cache parameter, so repeated reads are not served
        ' from the browser cache.
        _js.Append(_nl & "            cache: false,")
        ' ResolveUrl turns the ~ path into an app-rooted URL, so the handler is found from any
        ' page depth.
        _js.AppendFormat(_nl & "      url: '{0}',", ResolveUrl("~/handlers/stats/StatsDEV.ashx"))
        _js.Append(_nl & "            data: {")
        ' The doubled braces are AppendFormat escapes that emit literal { }. The ClientID is used
        ' because the rendered id can differ from the server ID. sid is a function, so it is read
        ' again on every request.
        _js.AppendFormat(_nl & "          sid: function(){{ return $('#{0}').val() }}", hid_schemeGUID.ClientID)
        _js.Append(_nl & "            }")
        _js.Append(_nl & "        }")
        _js.Append(_nl & "    },")
        _js.Append(_nl & "    schema: {")
        _js.Append(_nl & "        model: {")
        _js.Append(_nl & "            fields: {")
        _js.Append(_nl & "                PollsDate: { type: 'date' }")
        _js.Append(_nl & "            }")
        _js.Append(_nl & "        }")
        _js.Append(_nl & "    }")
        _js.Append(_nl & "});")


        _js.Append(_nl & "function dataBound(e) {")
        _js.Append(_nl & "    console.log(e);")
        _js.Append(_nl & "}")


        _js.Append(_nl & "function createChart(){")
        _js.AppendFormat(_nl & "  $('#{0}').kendoStockChart({{", div_chart.ClientID)
        _js.Append(_nl & "            dataSource: dataSource,")
        _js.Append(_nl & "            dataBound: dataBound,")
        _js.Append(_nl & "            dateField: 'PollsDate',")
        _js.Append(_nl & "            title: { text: 'Polls counter' },")
        _js.Append(_nl & "            valueAxis: {")
        ' The '00' format pads values to two digits; for example, 7 renders as "07" and 123 stays
        ' "123".
        _js.Append(_nl & "                labels: { template: '#= kendo.toString(value, \'00\') #' }")
        _js.Append(_nl & "            },")
        _js.Append(_nl & "            categoryAxis: {")
        _js.Append(_nl & "                labels: { ")
        _js.Append(_nl & "                    dateFormats: { ")
        ' Label formats chosen by the axis base unit; for example, a day-based axis shows a date
        ' as dd.MMM.
        _js.Append(_nl & "                        days: 'dd.MMM',")
        _js.Append(_nl & "                        months: 'MMM',")
        _js.Append(_nl & "                        years: 'yyyy'")
        _js.Append(_nl & "                    }, step:1")
        _js.Append(_nl & "                }")
        _js.Append(_nl & "            },")
        _js.Append(_nl & "            series: [")
        ' PollsCount is the main area series, and the navigator below draws the same field as a
        ' line over the same PollsDate axis.
        _js.Append(_nl & "                { field: 'PollsCount', type: 'area', color:'lightseagreen' }")
        _js.Append(_nl & "            ],")
        _js.Append(_nl & "            navigator: {")
        _js.Append(_nl & "                dateField: 'PollsDate',")
        _js.Append(_nl & "                pane: { height: 120 },")
        _js.Append(_nl & "                series: [{ field: 'PollsCount', type:'line', style:'normal', color:'dodgerblue' }],")
        _js.Append(_nl & "                categoryAxis: {")
        _js.Append(_nl & "                    labels: { ")
        _js.Append(_nl & "                        dateFormats: { days: 'dd.MMM', months: 'MMM', years: 'yyyy' }")
        _js.Append(_nl & "                    }")
        _js.Append(_nl & "                }")
        _js.Append(_nl & "            }")
        _js.Append(_nl & "        });")
        _js.Append(_nl & "}")

        ' Runs after DOM ready, so the div_chart element exists when kendoStockChart looks it up.
        _js.Append(_nl & "$(function(){")
        _js.Append(_nl & "    createChart();")
        _js.Append(_nl & "});")

        HelpersObnorelPublic.Scripts.RegisterBlockHeader(_js.ToString, "js_editor_stats_statsDEV")
    End Sub

#End Region

End Class
