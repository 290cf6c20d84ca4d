Public Class editor_stats_statsScheme
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents div_schemes As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_chart As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Builds the client script for the paid/open column chart in div_chart and registers it on the
    ''' page.
    ''' </summary>
    Private Sub LoadJS_KendoChart()
        Dim sb As New System.Text.StringBuilder
        Dim p1 As String = System.Environment.NewLine

        sb.Append(p1 & "var dataSource = new kendo.data.DataSource({")
        sb.Append(p1 & "    transport: {")
        sb.Append(p1 & "    },")
        sb.Append(p1 & "    schema: {")
        sb.Append(p1 & "        model: {")
        sb.Append(p1 & "            fields: {")
        sb.Append(p1 & "                InvoiceDay: {")
        sb.Append(p1 & "                    type: 'date'")
        sb.Append(p1 & "                }")
        sb.Append(p1 & "            }")
        sb.Append(p1 & "        }")
        sb.Append(p1 & "    }")
        sb.Append(p1 & "});")

        sb.Append(p1 & "function dataBound(e) {")
        sb.Append(p1 & "}")

        ' The chart is created only once the DOM is ready, so div_chart exists when it is looked
        ' up.
        sb.Append(p1 & "$(function(){")
        ' ClientID is used because div_chart sits inside the master page's content placeholder, so
        ' its rendered id differs from the server ID. The doubled braces give one literal brace in
        ' the String.Format output.
        sb.Append(String.Format(p1 & "  $('#{0}').kendoChart({{", div_chart.ClientID))
        sb.Append(p1 & "            seriesDefaults: {")
        sb.Append(p1 & "                type: 'column',")
        ' Stacking puts open on top of paid, so a day with 300 paid and 200 open shows one column
        ' of 500.
        sb.Append(p1 & "                stack: true,")
        sb.Append(p1 & "                style: 'smooth'")
        sb.Append(p1 & "            },")
        sb.Append(p1 & "            series: [")
        sb.Append(p1 & "                {field: 'TotalNetPaid',         name: 'Total net paid',     color:'limegreen'},")
        sb.Append(p1 & "                {field: 'TotalNetOpen',         name: 'Total net open',     color:'crimson'}")
        sb.Append(p1 & "            ],")
        sb.Append(p1 & "            valueAxis: {")
        ' The {0} here is written without String.Format, so it reaches Kendo unchanged. Moving
        ' this line into String.Format would need the braces doubled.
        sb.Append(p1 & "                labels: { format:'€{0}' }")
        sb.Append(p1 & "            },")
        sb.Append(p1 & "            categoryAxis: {")
        sb.Append(p1 & "                field: 'InvoiceDay',")
        sb.Append(p1 & "                baseUnit: 'days',")
        sb.Append(p1 & "                labels: { format: 'dd.MM.yyyy', rotation:-60 },")
        sb.Append(p1 & "                crosshair: { visible:true }")
        sb.Append(p1 & "            },")
        sb.Append(p1 & "            tooltip: {")
        sb.Append(p1 & "                visible: true,")
        sb.Append(p1 & "                format: 'N0',")
        sb.Append(p1 & "                shared: true")
        sb.Append(p1 & "            },")
        sb.Append(p1 & "            title: { text: 'Sales and turnovers' },")
        sb.Append(p1 & "            legend: { position: 'bottom' },")
        sb.Append(p1 & "            dataSource: dataSource,")
        sb.Append(p1 & "            dataBound: dataBound")
        sb.Append(p1 & "        });")
        sb.Append(p1 & "});")

        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "js_pages_builder_welcome")
    End Sub

End Class
