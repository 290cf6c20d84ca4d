' Renders a licensing page that, for a chosen scheme, lists one link per past month that has data,
' and lets the browser download or generate a PDF for each month. On Init the page loads session
' and license state, checks two rights, tags the three buttons with scheme and product-level data
' attributes, and registers client script. A button click reads those attributes back and matches
' them against scheme definitions read from an XML file. It then queries the distinct months with
' data and the PDFs already stored, and draws one table cell per month. Months with a stored PDF
' link straight to the download handler; for the others, the registered script sends an AJAX call
' to the generate handler and then rewrites the link to point at the download handler.
Imports System.Text
Imports System.Web.UI.WebControls

Imports HelpersAutoprov
Imports HelpersObnorelPublic

Imports Consts.Rights
Imports HelpersObnorelPublic.Common
Imports HelpersObnorelPublic.PageRights
Imports AutoprovConsts
Imports HelpersAutoprov.Common

''' <summary>
''' Session state is required because _initPage reads the SessionVariables entry from Session.
''' </summary>
Public Class editor_licensing_licenseCalculation2023
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected vars As SessionVars


#Region " -Page variables- "
    ''' <summary>
    ''' Guards _initPage so that its work runs at most once for this page instance.
    ''' </summary>
    Private pPageInitialized As Boolean = False

    ''' <summary>
    ''' Each right needs both licensing enabled in the application license and the matching numeric
    ''' right on the agent; both flags are handed to HasPageRights.
    ''' </summary>
    Private pRightShow As Boolean = False
    Private pRightEdit As Boolean = False
    ''' <summary>
    ''' Application-wide license object read in _initPage; it supplies the licensing flag and the
    ''' customer GUID.
    ''' </summary>
    Private xlicense As AutoprovLibs.ServerLicense.Lic
    Private pIsWwwMyProvisioningSuperAdmin As Boolean = False
    Private Const pCss_remove As String = "css_licenseCalculation_remove"
    ''' <summary>
    ''' Marks month links whose PDF is not stored yet. The client click handler matches only links
    ''' carrying this class and removes it after generation, so a later click follows the download
    ''' link.
    ''' </summary>
    Private Const pCss_have_to_load As String = "css_have_to_load"
    Private Const pCss_loading As String = "css_have_loading"
#End Region


#Region " -Page events- "

    Private Sub _initPage()
        If (pPageInitialized) Then Exit Sub
        pPageInitialized = True

        vars = CType(Session.Item("SessionVariables"), SessionVars)
        ' A missing session object or an agent with an empty GUID sends the user to the error
        ' page.
        If IsNothing(vars) OrElse vars.agent.GUID = "" Then
            Response.Redirect("../../editor/builder/error.aspx")
        End If

        xlicense = CType(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)

        With vars.agent
            ' The right is granted only when licensing is enabled and the agent holds right 131;
            ' And evaluates both sides.
            pRightShow = xlicense.Licensing.Enabled And PageRights.HasRight(vars.agent, 131)
            pRightEdit = xlicense.Licensing.Enabled And PageRights.HasRight(vars.agent, 132)

            PageRights.HasPageRights(vars.agent, pRightShow, pRightEdit, "You are not allowed to see this page!", Nothing)
        End With

        pIsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(xlicense.customerGUID, vars.agent.AgentType)

        ' LoadObjects runs on every Init, so the button attributes exist again on postback when
        ' btn_get_Click reads them.
        LoadObjects()
        LoadJS()
    End Sub

    Private Sub editor_licensing_licenseCalculation2023_Init(sender As Object, e As EventArgs) Handles Me.Init
        _initPage()
    End Sub

#End Region


#Region " -Page functions- "

    ''' <summary>
    ''' Returns the enum member's identifier text, which btn_get_Click compares with the
    ''' LicenseLevelOfProduct of each scheme from the XML file.
    ''' </summary>
    Private Function GetLicenseLevelOfProductName(licenseLevelOfProduct As AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct) As String
        Return System.Enum.GetName(GetType(AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct), licenseLevelOfProduct)
    End Function

    ''' <summary>
    ''' The lite button carries only the lite flag and its scheme GUID. The basic and trial buttons
    ''' share one scheme GUID and differ only in their product level.
    ''' </summary>
    Private Sub LoadObjects()
        With btn_get_cisco_lite
            .Attributes.Add("data-is-lite", "True")
            .Attributes.Add("data-scheme-guid", "e9a06be042034f458c57b45e3be4ec9d")
        End With
        With btn_get_cisco_basic
            .Attributes.Add("data-license-level-of-product", GetLicenseLevelOfProductName(AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct.Smartlicensing_SF_NinjaRMM_2023_CiscoHWRegister_Basic))
            .Attributes.Add("data-scheme-guid", "52d6b4a076e845b8b87154542a5de815")
        End With
        With btn_get_cisco_trial
            .Attributes.Add("data-license-level-of-product", GetLicenseLevelOfProductName(AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct.Smartlicensing_SF_NinjaRMM_2023_CiscoHWRegister_Trial))
            .Attributes.Add("data-scheme-guid", "52d6b4a076e845b8b87154542a5de815")
        End With
    End Sub

    ''' <summary>
    ''' Builds and registers the client script: a click handler on the results table for pending
    ''' month links, and callAsync, which sends the link's data attributes to the generate handler.
    ''' </summary>
    Private Sub LoadJS()
        Dim pgGeneratePdfHandler As String = "../../handlers/licensing/licCalc2023_genPDF.ashx"
        Dim strJS As New StringBuilder
        With strJS
            .AppendLine("$(function(){")
            .AppendLine("     ")
            ' Binding on the table covers every month link drawn inside it; because the selector
            ' requires the class, a link stops matching once callAsync removes it.
            .AppendFormat("   $('#{0}').on('click', 'a.{1}', function(e){{", tbl_pdfResults.ClientID, pCss_have_to_load)
            .AppendLine("         e.preventDefault();")
            ' The icon switches to a loading image while the request runs.
            .AppendFormat("       $('img', $(this)).attr('src', '{0}');", Consts.URLs.Images.Icons.x48.loading)
            .AppendLine("         callAsync($(this));")
            .AppendLine("     });")
            .AppendLine("});")

            .AppendLine(" callAsync = function($link){")
            ' These attribute names must match those written by DrawPDFtIcon; a missing attribute
            ' yields undefined, which JSON.stringify drops from the object.
            .AppendLine("     let form_data = JSON.stringify({scheme_guid: $link.attr('data-scheme-guid'), " &
                        "year: $link.attr('data-year'), month: $link.attr('data-month'), " &
                        "is_lite: $link.attr('data-is-lite'), license_level_of_product: $link.attr('data-license-level-of-product')});")
            .AppendLine("     $.ajax({")
            .AppendLine("         cache: false,")
            .AppendLine("         dataType: 'json',")
            .AppendLine("         contentType: 'application/json; charset=utf-8',")
            ' The JSON text travels as a single form_data parameter; with no type set, jQuery
            ' sends a GET, so the parameter goes in the query string.
            .AppendLine("         data: {'form_data': form_data},")
            .AppendFormat("       url: '{0}',", pgGeneratePdfHandler)
            ' Sixty seconds, expressed in milliseconds.
            .AppendFormat("       timeout: {0}*1000,", 60)
            .AppendLine("         success: function(data, status){")
            .AppendLine("             console.info('resp_status', status);")
            .AppendLine("             console.info('resp_data', data);")
            .AppendFormat("           $link.removeClass('{0}');", pCss_have_to_load)
            ' Builds the same download URL shape that DrawPDFtIcon uses for stored PDFs, taking
            ' pdf_guid, year, month and scheme_desc from the response.
            .AppendFormat("           $link.attr('href', '{0}?guid=' + data.pdf_guid + '&y=' + data.year + '&m=' + data.month + '&desc=' + data.scheme_desc);", "../../handlers/licensing/licCalc2023_dlPDF.ashx")
            .AppendFormat("           $('img', $link).attr('src', '{0}')", Consts.URLs.Images.Icons.x48.pdf)
            .AppendLine("         }")
            .AppendLine("     });")
            .AppendLine("}")
        End With
        HelpersObnorelPublic.Scripts.RegisterBlockHeader(strJS.ToString(), "js_editor_licensing_licenseCalculation")
    End Sub

    ''' <summary>
    ''' Table names are resolved through DB.GetTableName when the class is first used; GetHardCopies
    ''' and GetDistinctDates both read them.
    ''' </summary>
    Private Class DBTables
        Friend Shared ninja_poll_incoming_month_distinct As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_incoming_month_distinct)
        Friend Shared license_calculation_cisco_pdf As String = DB.GetTableName(AutoprovConsts.dbTables.license_calculation_cisco_pdf)
    End Class
    ''' <summary>
    ''' Pairs one scheme from the XML file with its customer; GetCiscoSchemeDefinitions builds one
    ''' only for schemes that have a product level or are lite.
    ''' </summary>
    Private Class SchemeDefinition
        Friend Property CustomerGUID As String
        Friend Property CustomerDescription As String
        Friend Property SchemeGUID As String
        Friend Property SchemeDescription As String
        Friend Property LicenseLevelOfProduct As String
        Friend Property IsLite As Boolean
    End Class
    ''' <summary>
    ''' Row shape for DataTableToList; the property names match the selected columns, and DataLength
    ''' takes the LENGTH(PDF) alias instead of the PDF body.
    ''' </summary>
    Friend Class LICENSE_CALCULATION_CISCO_PDF
        Public Property GUID As String
        Public Property SchemeGUID As String
        Public Property LicenseLevelOfProduct As String
        Public Property CalculationMonth As Date
        Public Property DataLength As Integer
    End Class
    Private Class Rendering
        ''' <summary>
        ''' Appends one month cell and starts a new row whenever the year differs from the last
        ''' row's data-year. Ordered input such as 11/2022, 12/2022, 01/2023 therefore gives a 2022
        ''' row with two cells and a 2023 row with one.
        ''' </summary>
        Friend Shared Sub DrawPDFtIcon(tbl_pdfResults As Table, pdfGUID As String, schemeGUID As String, isLite As Boolean,
                                       licenseLevelOfProduct As String, year As Integer, month As Integer,
                                       customerDesc As String, schemeDesc As String)
            tbl_pdfResults.CssClass = "tbl_PdfResults"

            ' Attribute values are strings, so the year is compared as CStr(year).
            If tbl_pdfResults.Rows.Count = 0 OrElse tbl_pdfResults.Rows(tbl_pdfResults.Rows.Count - 1).Attributes("data-year") <> CStr(year) Then
                Dim tr As New TableRow
                tr.Attributes.Add("data-year", year)
                tbl_pdfResults.Rows.Add(tr)
            End If
            Dim td As New TableCell
            tbl_pdfResults.Rows(tbl_pdfResults.Rows.Count - 1).Cells.Add(td)
            td.HorizontalAlign = HorizontalAlign.Center
            Dim d_month As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            td.Controls.Add(d_month)

            d_month.Attributes.Add("class", "div_month")
            Dim l_pdf As New System.Web.UI.WebControls.HyperLink
            d_month.Controls.Add(l_pdf)

            ' A stored PDF gets a direct download link. Otherwise, when a scheme GUID is present,
            ' the link is a '#' placeholder carrying what callAsync sends. With neither, the link
            ' has no URL.
            If Not String.IsNullOrEmpty(pdfGUID) Then
                l_pdf.NavigateUrl = String.Format("{0}?guid={1}&y={2}&m={3}&desc={4}", "../../handlers/licensing/licCalc2023_dlPDF.ashx", pdfGUID, year, month, schemeDesc)
            ElseIf Not String.IsNullOrEmpty(schemeGUID) Then
                l_pdf.NavigateUrl = "#"
                l_pdf.CssClass = pCss_have_to_load
                l_pdf.Attributes.Add("data-scheme-guid", schemeGUID)
                l_pdf.Attributes.Add("data-year", year)
                l_pdf.Attributes.Add("data-month", month)
                ' Written as lowercase text, true or false, and passed through unchanged by the
                ' script.
                l_pdf.Attributes.Add("data-is-lite", isLite.ToString.ToLower)
                l_pdf.Attributes.Add("data-license-level-of-product", licenseLevelOfProduct)
            End If
            ' Spaces in the URL become underscores, so a desc of 'Scheme A' is sent as 'Scheme_A'.
            l_pdf.NavigateUrl = Replace(l_pdf.NavigateUrl, " ", "_")
            l_pdf.Target = "_blank"


            Dim d_img As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            l_pdf.Controls.Add(d_img)
            Dim m_pdf As New System.Web.UI.WebControls.Image
            d_img.Controls.Add(m_pdf)
            If Not String.IsNullOrEmpty(pdfGUID) Then
                m_pdf.ImageUrl = Consts.URLs.Images.Icons.x48.pdf
            ElseIf Not String.IsNullOrEmpty(schemeGUID) Then
                m_pdf.ImageUrl = Consts.URLs.Images.Icons.x48.sync_
            End If

            Dim d_month_text As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            l_pdf.Controls.Add(d_month_text)
            Dim ltr_month As New Literal
            d_month_text.Controls.Add(ltr_month)
            ' Two-digit month and then the year: month 3 of 2023 shows as 03/2023.
            ltr_month.Text = String.Format("{0:00}/{1}", month, year)
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' One handler serves all three buttons; the sender's own attributes select the scheme.
    ''' </summary>
    Private Sub btn_get_Click(sender As Object, e As EventArgs) Handles btn_get_cisco_trial.Click, btn_get_cisco_lite.Click, btn_get_cisco_basic.Click
        Dim btn As Button = CType(sender, Button)
        Dim schemeGUID As String = btn.Attributes.Item("data-scheme-guid")
        ' Lite only when StringsEqual matches the attribute against Boolean.TrueString; the basic
        ' and trial buttons carry no such attribute.
        Dim isLite As Boolean = HelpersObnorelPublic.Common.StringsEqual(btn.Attributes.Item("data-is-lite"), Boolean.TrueString)
        Dim licenseLevelOfProduct As String = btn.Attributes.Item("data-license-level-of-product")

        Dim schemeDefinitions = GetCiscoSchemeDefinitions()
        ' When there are no definitions, or no matching one below, the handler returns without
        ' drawing anything.
        If schemeDefinitions.Count = 0 Then Return


        Dim cs As SchemeDefinition = Nothing
        If isLite Then
            ' Lite schemes match on GUID and the lite flag alone. Other schemes also need the
            ' product level, because basic and trial share one GUID.
            cs = schemeDefinitions.Find(Function(x) (x.SchemeGUID = schemeGUID And x.IsLite))
        Else
            cs = schemeDefinitions.Find(Function(x) (x.SchemeGUID = schemeGUID And x.LicenseLevelOfProduct = licenseLevelOfProduct))
        End If
        If cs Is Nothing Then
            Return
        End If


        ' DrawPDFtIcon groups cells by year, so it depends on these months arriving in order;
        ' CalcDate is passed as the query's sort column.
        Dim dates = GetDistinctDates(schemeGUID, isLite, licenseLevelOfProduct)
        Dim cache_cisco_pdfs = GetHardCopies(schemeGUID, licenseLevelOfProduct)

        For Each d In dates
            Dim PDF_GUID As String = String.Empty
            ' The match uses exact Date equality, so a stored CalculationMonth links only when it
            ' equals the first-of-month date that the query builds.
            Dim cache_cicso_pdf = cache_cisco_pdfs.Find(Function(x) x.CalculationMonth = d)
            If cache_cicso_pdf IsNot Nothing Then PDF_GUID = cache_cicso_pdf.GUID
            Rendering.DrawPDFtIcon(tbl_pdfResults, PDF_GUID, schemeGUID, isLite, licenseLevelOfProduct, d.Year, d.Month, cs.CustomerDescription, cs.SchemeDescription)
        Next
    End Sub

    ''' <summary>
    ''' Reads the scheme XML from a fixed folder and maps it with XMLtoGeneric, using extern_schemes
    ''' as the element name.
    ''' </summary>
    Private Function GetExternSchemesFromXML() As AutoprovLibs.v2.Structures.ExternSchemesDefinition
        Dim ex As Exception = Nothing
        Dim xmlFileName As String = "extern_scheme_definitions.xml"
        Dim xmlFileFullPath = IO.Path.Combine("C:\NinjaAutoprovAppData\", xmlFileName)
        Dim xmlData As String = InOut.ReadTextData(xmlFileFullPath, ex)
        Return HelpersObnorelPublic.Data.XMLtoGeneric(Of AutoprovLibs.v2.Structures.ExternSchemesDefinition)(xmlData, "extern_schemes", Nothing)
    End Function

    ''' <summary>
    ''' Flattens each customer's schemes into one list, keeping a scheme when its product level is
    ''' non-empty or its lite flag is set.
    ''' </summary>
    Private Function GetCiscoSchemeDefinitions() As List(Of SchemeDefinition)
        Dim retVal As New List(Of SchemeDefinition)
        Dim extSch As AutoprovLibs.v2.Structures.ExternSchemesDefinition = GetExternSchemesFromXML()
        For Each cust In extSch.Customers
            For Each scm In cust.ExternSchemes.FindAll(Function(s) Not String.IsNullOrEmpty(s.LicenseLevelOfProduct) Or s.IsLite)
                retVal.Add(New SchemeDefinition With {.CustomerGUID = cust.CustomerGUID, .CustomerDescription = cust.Description,
                                                      .SchemeGUID = scm.SchemeGUID, .SchemeDescription = scm.Description,
                                                      .LicenseLevelOfProduct = scm.LicenseLevelOfProduct, .IsLite = scm.IsLite})
            Next
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Doubles backslashes and then single quotes so the value fits inside a single-quoted SQL
    ''' literal; for example, a'b\c becomes a''b\\c.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        Return Replace(Replace(value, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' Returns the stored PDFs for one scheme and product level, selecting the PDF's length rather
    ''' than its content.
    ''' </summary>
    Friend Shared Function GetHardCopies(schemeGUID As String, licenseLevelOfProduct As String) As List(Of LICENSE_CALCULATION_CISCO_PDF)
        Dim cols As String = "GUID, LicenseLevelOfProduct, CalculationMonth, LENGTH(PDF) AS DataLength"
        Dim where As New ArrayList
        where.Add(String.Format("SchemeGUID='{0}'", SqlText(schemeGUID)))
        where.Add(String.Format("LicenseLevelOfProduct='{0}'", SqlText(licenseLevelOfProduct)))
        Dim dts As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.license_calculation_cisco_pdf, cols, "", SQL2.OrderBY.NoCustom, where, 0)
        Return HelpersObnorelPublic.Data.DataTableToList(Of LICENSE_CALCULATION_CISCO_PDF)(dts)
    End Function

    ''' <summary>
    ''' Returns each distinct year and month with polled data for the scheme, as the first day of
    ''' that month. The current month is excluded: when today falls in month 3, the cutoff is the
    ''' first of month 3, so the latest month returned is month 2.
    ''' </summary>
    Friend Shared Function GetDistinctDates(schemeGUID As String, isLite As Boolean, licenseLevelOfProduct As String) As List(Of Date)
        Dim cols As String = "DISTINCT(CONVERT(CONCAT(CreatedDateYear, '-', CreatedDateMonth, '-1'), DATE)) AS CalcDate"
        Dim where As New ArrayList

        ' Lite filters on IsLite alone. Otherwise a non-empty level filters on the level, and an
        ' empty level leaves only the scheme and cutoff filters.
        If isLite Then
            where.Add("IsLite=1")
        ElseIf (Not String.IsNullOrEmpty(licenseLevelOfProduct)) Then
            where.Add(String.Format("LicenseLevelOfProduct='{0}'", SqlText(licenseLevelOfProduct)))
        End If
        where.Add(String.Format("CreatedDate<'{0}'", MySqlDate(New Date(Today.Year, Today.Month, 1), True)))

        where.Add(String.Format("SchemeGUID='{0}'", SqlText(schemeGUID)))
        Dim dts As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.ninja_poll_incoming_month_distinct, cols, "CalcDate", SQL2.OrderBY.OnCreateDate, where, 0)

        Dim retVal As New List(Of Date)
        For Each dr As DataRow In dts.Rows
            ' Only the first column, the CalcDate alias, is read and cast to Date.
            retVal.Add(CType(dr.Item(0), Date))
        Next
        Return retVal
    End Function

End Class
