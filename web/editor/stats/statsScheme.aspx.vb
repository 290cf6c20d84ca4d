''' <summary>
''' Builds a client-side script that draws a stacked column chart of net paid and net open amounts
''' per invoice day, and attaches it to the div_chart element. LoadJS_KendoChart assembles the
''' JavaScript line by line in a StringBuilder. It uses the control's rendered client ID as the
''' jQuery selector, then hands the text to a shared helper that registers it as a header script
''' block. Profile and ApplicationInstance expose typed views of the current request context.
''' </summary>
Public Class editor_stats_statsScheme
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents div_schemes As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Its ClientID, not its server ID, is put into the chart selector, because the rendered id can
    ''' differ from the server ID.
    ''' </summary>
    Protected WithEvents div_chart As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' CType throws InvalidCastException if the context profile is not a DefaultProfile.
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Private Sub LoadJS_KendoChart()
        Dim sb As New System.Text.StringBuilder
        Dim nl As String = System.Environment.NewLine

        ' InvoiceDay is declared as a date so the category axis can group the points by day with
        ' baseUnit 'days'.
        sb.Append(nl & "var dataSource = new kendo.data.DataSource({")
        sb.Append(nl & "    transport: {")
        sb.Append(nl & "    },")
        sb.Append(nl & "    schema: {")
        sb.Append(nl & "        model: {")
        sb.Append(nl & "            fields: {")
        sb.Append(nl & "                InvoiceDay: {")
        sb.Append(nl & "                    type: 'date'")
        sb.Append(nl & "                }")
        sb.Append(nl & "            }")
        sb.Append(nl & "        }")
        sb.Append(nl & "    }")
        sb.Append(nl & "});")

        sb.Append(nl & "function dataBound(e) {")
        sb.Append(nl & "}")

        sb.Append(nl & "$(function(){")
        ' The doubled braces are String.Format escapes and emit a single '{', while {0} becomes
        ' the client ID.
        sb.Append(String.Format(nl & "  $('#{0}').kendoChart({{", div_chart.ClientID))
        sb.Append(nl & "            seriesDefaults: {")
        sb.Append(nl & "                type: 'column',")
        ' Stacking puts the open amount on top of the paid amount, so each column's height is the
        ' day's total net.
        sb.Append(nl & "                stack: true,")
        sb.Append(nl & "                style: 'smooth'")
        sb.Append(nl & "            },")
        sb.Append(nl & "            series: [")
        sb.Append(nl & "                {field: 'TotalNetPaid',         name: 'Total net paid',     color:'limegreen'},")
        sb.Append(nl & "                {field: 'TotalNetOpen',         name: 'Total net open',     color:'crimson'}")
        sb.Append(nl & "            ],")
        sb.Append(nl & "            valueAxis: {")
        ' This line is appended without String.Format, so '{0}' reaches the browser unchanged as
        ' the chart's label placeholder.
        sb.Append(nl & "                labels: { format:'€{0}' }")
        sb.Append(nl & "            },")
        sb.Append(nl & "            categoryAxis: {")
        sb.Append(nl & "                field: 'InvoiceDay',")
        sb.Append(nl & "                baseUnit: 'days',")
        sb.Append(nl & "                labels: { format: 'dd.MM.yyyy', rotation:-60 },")
        sb.Append(nl & "                crosshair: { visible:true }")
        sb.Append(nl & "            },")
        sb.Append(nl & "            tooltip: {")
        sb.Append(nl & "                visible: true,")
        ' N0 shows tooltip values as whole numbers with group separators.
        sb.Append(nl & "                format: 'N0',")
        sb.Append(nl & "                shared: true")
        sb.Append(nl & "            },")
        sb.Append(nl & "            title: { text: 'Sales and turnovers' },")
        sb.Append(nl & "            legend: { position: 'bottom' },")
        sb.Append(nl & "            dataSource: dataSource,")
        sb.Append(nl & "            dataBound: dataBound")
        sb.Append(nl & "        });")
        sb.Append(nl & "});")

        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "js_pages_builder_welcome")
    End Sub

End Class
