' Builds a monthly license calculation PDF for one scheme, stores it in the database and answers
' with JSON that points to the stored row. ProcessRequest checks the session and super-admin
' rights, then deserializes the form_data query value. It matches the requested scheme against
' definitions read from an XML file and picks a unit price along the way. It then fetches that
' month's distinct LICIDs. The Rendering helpers turn the header and the masked LICID list into
' HTML tables, which are put into the PDF.Layout settings before the PDF is printed. SavePDF
' stores the result under a new GUID, and the JSON pdf_guid is empty when nothing was saved.
Imports AutoprovConsts
Imports HelpersObnorelPublic
Imports HelpersObnorelPublic.SQL2
Imports HelpersAutoprov
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports HelpersObnorelPublic.PDF
Imports AutoprovLibs.v2.Structures
Imports System.Web.Script.Serialization

Public Class licCalc2023_genPDF
    Implements System.Web.IHttpHandler, Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared field initializers run when the class is first used, so each table name is resolved
    ''' once and reused by later requests.
    ''' </summary>
    Private Class TableNames
        Friend Shared ninja_poll_incoming_month_distinct As String = HelpersAutoprov.DB.GetTableName(dbTables.ninja_poll_incoming_month_distinct)
        Friend Shared license_calculation_cisco_pdf As String = HelpersAutoprov.DB.GetTableName(dbTables.license_calculation_cisco2023_pdf)
    End Class

#Region "read settings from xml"

    ''' <summary>
    ''' Reads the XML from a fixed folder and maps its "extern_schemes" content onto
    ''' ExternSchemesDefinition. Any read error goes into exceptionInfo, and the text returned is
    ''' passed on as it is.
    ''' </summary>
    Private Function GetExternSchemesFromXML() As ExternSchemesDefinition
        Dim exceptionInfo As Exception = Nothing
        Dim xmlFileName As String = "extern_scheme_definitions.xml"
        Dim xmlFilePath As String = IO.Path.Combine("C:\NinjaAutoprovAppData\", xmlFileName)
        Dim xmlText As String = InOut.ReadTextData(xmlFilePath, exceptionInfo)
        Return HelpersObnorelPublic.Data.XMLtoGeneric(Of ExternSchemesDefinition)(xmlText, "extern_schemes", Nothing)
    End Function

    ''' <summary>
    ''' Holds one customer together with one of its schemes, so ProcessRequest can search a single
    ''' flat list.
    ''' </summary>
    Private Class SchemeDefinition
        Friend Property CustomerGUID As String
        Friend Property CustomerDescription As String
        Friend Property SchemeGUID As String
        Friend Property SchemeDescription As String
        Friend Property LicenseLevelOfProduct As String
        Friend Property IsLite As Boolean
    End Class

    Private Function GetCiscoSchemeDefinitions() As List(Of SchemeDefinition)
        Dim schemeDefinitions As New List(Of SchemeDefinition)

        Dim externSchemeDefinitions As ExternSchemesDefinition = GetExternSchemesFromXML()
        For Each customer As ExternSchemesDefinition.Customer In externSchemeDefinitions.Customers
            ' Keeps a scheme when it has a license level or is marked lite. A scheme with an empty
            ' level and IsLite False is dropped.
            For Each externScheme In customer.ExternSchemes.FindAll(Function(x) Not String.IsNullOrEmpty(x.LicenseLevelOfProduct) Or x.IsLite)
                schemeDefinitions.Add(New SchemeDefinition _
                             With {
                                 .CustomerGUID = customer.CustomerGUID,
                                 .CustomerDescription = customer.Description,
                                 .SchemeGUID = externScheme.SchemeGUID,
                                 .SchemeDescription = externScheme.Description,
                                 .LicenseLevelOfProduct = externScheme.LicenseLevelOfProduct,
                                 .IsLite = externScheme.IsLite
                             })
            Next
        Next


        ' The list holds one entry per kept scheme per customer and is not deduplicated. A
        ' SchemeGUID can therefore appear more than once, and the Find in ProcessRequest narrows
        ' it by IsLite or by level.
        Return schemeDefinitions
    End Function

#End Region

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest


        Dim sessionVariables As SessionVars = HttpContext.Current.Session("SessionVariables")
        If sessionVariables Is Nothing OrElse sessionVariables.agent.GUID = "" Then
            'not authenticated
            Exit Sub
        End If

        'check user authorization
        Dim lic As AutoprovLibs.ServerLicense.Lic = Application.GetApplicationGlobalVariable("AppVarName_License")
        If lic Is Nothing Then Exit Sub
        If Not HelpersAutoprov.Common.IsGlobalAldeVanSuperAdmin(lic.customerGUID, sessionVariables.agent.AgentType) Then
            'not allowed
            Exit Sub
        End If

        Dim request As HttpRequest = HttpContext.Current.Request

        '###############################################################################

        Dim formData As String = request.QueryString("form_data")

        ' JavaScriptSerializer maps the JSON keys onto the incoming_data properties by name. For
        ' example,
        ' {"scheme_guid":"S","year":5,"month":3,"license_level_of_product":"L","is_lite":false} is
        ' a valid input.
        Dim p As incoming_data = (New JavaScriptSerializer).Deserialize(Of incoming_data)(formData)

        Dim unitPrice As Double = 0

        If String.IsNullOrEmpty(p.scheme_guid) Then Exit Sub

        Dim schemeDefinitions As List(Of SchemeDefinition) = GetCiscoSchemeDefinitions()
        ' An empty definitions list, such as from XML without customers, ends the request with no
        ' output.
        If schemeDefinitions.Count = 0 Then Exit Sub

        Dim selectedScheme As SchemeDefinition = Nothing
        ' A lite request matches on GUID and IsLite only, ignores the license level and sets the
        ' unit price to 0.3. Any other request needs the GUID and the exact level, and the unit
        ' price is 0.5.
        If p.is_lite Then
            selectedScheme = schemeDefinitions.Find(Function(x) x.SchemeGUID = p.scheme_guid And x.IsLite)
            unitPrice = 0.3
        Else
            selectedScheme = schemeDefinitions.Find(Function(x) x.SchemeGUID = p.scheme_guid And x.LicenseLevelOfProduct = p.license_level_of_product)
            unitPrice = 0.5
        End If
        ' When no definition matches, no PDF is built and no JSON is sent.
        If selectedScheme Is Nothing Then Exit Sub

        '###############################################################################

        Dim saveOK As String = String.Empty

        'get distinct LICIDs for the passed month

        Dim calculationMonth As New DateTime(p.year, p.month, 1)
        ' calculationMonth is pinned to day 1, and only its Year and Month reach the query. A
        ' missing year or month stays 0, and the DateTime constructor above then throws.
        Dim LICIDs As List(Of String) = GetMonthDistinctLICIDs(p.scheme_guid, calculationMonth, p.license_level_of_product, p.is_lite)

        'create a new PDF
        Dim pdfBytes() As Byte = GeneratePDF(calculationMonth, _
                                        LICIDs, _
                                        selectedScheme.CustomerGUID, _
                                        selectedScheme.CustomerDescription, _
                                        selectedScheme.SchemeGUID, _
                                        selectedScheme.SchemeDescription, _
                                        unitPrice)

        'save PDF to the database
        If Not pdfBytes Is Nothing AndAlso pdfBytes.Length > 0 Then
            ' SavePDF returns the new row GUID, or String.Empty when SaveRow fails. If the PDF
            ' came back empty, saveOK keeps its initial String.Empty.
            saveOK = SavePDF(p.scheme_guid, p.license_level_of_product, calculationMonth, pdfBytes)
        End If

        Dim o As New outgoing_data
        o.pdf_guid = saveOK
        o.year = calculationMonth.Year
        o.month = calculationMonth.Month
        ' The client can pass pdf_guid, year, month and scheme_desc on to the download handler as
        ' guid, y, m and desc.
        o.scheme_desc = selectedScheme.SchemeDescription

        json.ResponseJSonObject(o)

    End Sub

    ''' <summary>
    ''' This is the JSON answer. year and month echo calculationMonth, and pdf_guid is empty when no
    ''' row was stored.
    ''' </summary>
    Public Class outgoing_data
        Property pdf_guid As String
        Property year As Integer
        Property month As Integer
        Property scheme_desc As String
    End Class

    ''' <summary>
    ''' Keys missing from form_data keep their defaults: Nothing for the strings, 0 for the numbers
    ''' and False for is_lite.
    ''' </summary>
    Public Class incoming_data
        Property scheme_guid As String
        Property year As Integer
        Property month As Integer
        Property license_level_of_product As String
        Property is_lite As Boolean
    End Class

#Region "render PDF"

    ''' <summary>
    ''' Builds WebControls tables whose rendered HTML, styled by WriteCSS, becomes the PDF header
    ''' and body.
    ''' </summary>
    Private Class Rendering

        ''' <summary>
        ''' These class names are the ones the tables below assign. For example, .comment wraps its
        ''' text in square brackets through the :before and :after content, and the total cell
        ''' combines overheader, right and red.
        ''' </summary>
        Friend Shared Function WriteCSS() As String

            Dim sb As New StringBuilder
            sb.Append(" table          { width:100%; border-collapse:collapse; }")
            sb.Append(" .docheader     { font-size:10pt; font-family:'consolas'; color:gray; }")
            sb.Append(" .docheader td  { padding-right:10pt; }")
            sb.Append(" .docheadervalue { font-weight:bold; color:black; }")
            sb.Append(" .comment       { font-style:italic; font-size:66%; }")
            sb.Append(" .comment:before { content:""[""; }")
            sb.Append(" .comment:after { content:']'; }")
            sb.Append(" .result        { font-size:8pt; font-family:'consolas'; }")
            sb.Append(" .result td     { padding:3pt 6pt; }")
            sb.Append(" .nodata        { font-weight:bold; font-size:125%; color:gray; font-style:italic; }")
            sb.Append(" .overheader    { font-weight:bold; font-size:150%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")
            sb.Append(" .header        { font-weight:bold; font-size:125%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")
            sb.Append(" .right         { text-align:right; }")
            sb.Append(" .red           { color:red; }")

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Starts a new row when newRow is True or the table is still empty, and otherwise appends
        ''' to the last row. The calls True, False, False therefore build one row of three cells.
        ''' The text is assigned as markup, so entities such as &amp;nbsp; render as HTML.
        ''' </summary>
        Friend Shared Sub AddTD(ByVal tbl As Table, ByVal newRow As Boolean, ByVal text As String, Optional ByVal cssClass As String = "", Optional ByVal colspan As Integer = 1)
            Dim tr As TableRow
            If tbl.Rows.Count = 0 Or newRow Then
                tr = New TableRow
                tbl.Rows.Add(tr)
            Else
                tr = tbl.Rows(tbl.Rows.Count - 1)
            End If
            Dim td As New TableCell
            tr.Cells.Add(td)
            td.ColumnSpan = colspan
            td.Attributes.Add("class", cssClass)
            td.Text = text
        End Sub

        ''' <summary>
        ''' Builds five rows of five cells each: a label, a bold value, a bracketed comment or a
        ''' blank, and two more cells. Only the first row uses the last cell, to show today's date.
        ''' </summary>
        Friend Shared Function WriteDocumentHeader( _
                                                    ByVal calculationDate As Date, _
                                                    ByVal customerItemText As String, _
                                                    ByVal customerItemValue As String, _
                                                    ByVal schemeItemText As String, _
                                                    ByVal schemeItemValue As String, _
                                                    ByVal sumLicenseKeys As Integer, _
                                                    ByVal sumLicenses As Integer _
                                                    ) As Table

            Dim tbl As New Table
            tbl.CssClass = "docheader"

            AddTD(tbl, True, "Calculation&nbsp;for:")
            ' The "y" format gives the culture's year-and-month pattern, without a day.
            AddTD(tbl, False, calculationDate.ToString("y"), "docheadervalue")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")
            AddTD(tbl, False, Today.ToString("d"))

            AddTD(tbl, True, "Partner:")
            AddTD(tbl, False, customerItemText, "docheadervalue")
            AddTD(tbl, False, customerItemValue, "comment")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")

            AddTD(tbl, True, "Profile:")
            AddTD(tbl, False, schemeItemText, "docheadervalue")
            AddTD(tbl, False, schemeItemValue, "comment")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")

            AddTD(tbl, True, "Sum License Keys:")
            ' The Integer reaches the String parameter through implicit conversion.
            AddTD(tbl, False, sumLicenseKeys, "docheadervalue")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")

            AddTD(tbl, True, "Sum Licenses:")
            AddTD(tbl, False, sumLicenses, "docheadervalue")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")

            Return tbl
        End Function

        ''' <summary>
        ''' Row 0 is the total row, and its second cell is filled only after the loop. Each LICID
        ''' then adds one row with the masked ID and the unit price. For example, three LICIDs at
        ''' 0.5 give a total of 1.5, shown by FormatCurrency with three decimals in the current
        ''' culture.
        ''' </summary>
        Friend Shared Function WriteLICIDs(ByVal LICIDs As List(Of String), calcMonth As DateTime, unitPrice As Double) As Table

            Dim tbl As New Table
            tbl.CssClass = "result"
            ' With no LICIDs, the table gets only the nodata row. The Rows(0).Cells(1) assignment
            ' below is reached only in the Else branch, where that cell exists.
            If LICIDs Is Nothing OrElse LICIDs.Count = 0 Then
                AddTD(tbl, True, "No data to display", "nodata")
            Else

                AddTD(tbl, True, "Total amount for this month", "overheader")
                AddTD(tbl, False, "", "overheader right red") 'add a value later

                AddTD(tbl, True, "LICID", "header")
                AddTD(tbl, False, "PPU", "header right")

                Dim total As Double = 0
                For Each l As String In LICIDs

                    ' The total equals the number of LICIDs times unitPrice, summed step by step.
                    total += unitPrice

                    'remove trailing zeros
                    l = l.TrimEnd("00000000000000000000000000000000".ToCharArray)


                    'test different part lengths

                    Dim parts As String() = Split(l, "-")

                    ' The loop runs to parts.Length - 1, so a LICID with fewer parts simply skips
                    ' the masking of the parts it lacks.
                    For x As Integer = 0 To parts.Length - 1
                        ' The second and fifth parts are masked completely at their own length.
                        ' For example, "AB-CDE-F" becomes "AB-xxx-F".
                        If x = 1 Or x = 4 Then
                            'replace the 2nd and 5th part with the appropriate "x" array
                            Dim sbMask As New StringBuilder
                            sbMask.Append("x"c, parts(x).Length)
                            parts(x) = sbMask.ToString
                        ElseIf x = 5 Then
                            ' Only the first eight characters of the sixth part are masked. For
                            ' example, "123456789A" becomes "xxxxxxxx9A", while a part of eight or
                            ' fewer characters stays as it is.
                            If parts(x).Length > 8 Then
                                'the 6th part may contain the starting date of the license key which should stay visible
                                Dim sbMask As New StringBuilder
                                sbMask.Append("x"c, 8)
                                parts(x) = sbMask.ToString & parts(x).Substring(8)
                            End If
                        End If
                    Next

                    AddTD(tbl, True, String.Join("-", parts))
                    AddTD(tbl, False, FormatCurrency(unitPrice, 3), "right")
                Next
                ' Fills the empty red cell of the total row created before the loop.
                tbl.Rows(0).Cells(1).Text = FormatCurrency(total, 3)
            End If

            Return tbl
        End Function

    End Class

    ''' <summary>
    ''' Assigns all PDF.Layout values first and then calls PDF.PrintPDF, whose bytes are returned to
    ''' ProcessRequest.
    ''' </summary>
    Private Function GeneratePDF(ByVal calcMonth As DateTime, LICIDs As List(Of String), _
                                 ByVal customerValue As String, ByVal customerText As String, ByVal schemeValue As String, ByVal schemeText As String, ByVal unitPrice As Double
                                 ) As Byte()


        PDF.Layout.CSS.Content = Rendering.WriteCSS

        PDF.Layout.Header.Show = True
        PDF.Layout.Header.ShowOnEveryPage = False
        PDF.Layout.Header.Height = 24
        ' ProcessRequest passes the descriptions as text and the GUIDs as value, so the header
        ' shows the description in bold and the GUID in brackets. LICIDs.Count is passed for both
        ' sums, so both header rows show the same number.
        PDF.Layout.Header.Content = HTML.RenderControl(Rendering.WriteDocumentHeader(calcMonth, _
            customerText, _
            customerValue, _
            schemeText, _
            schemeValue, _
            LICIDs.Count, _
            LICIDs.Count))

        PDF.Layout.Footer.Show = False

        PDF.Layout.Content.AddBlankPageForDuplex = True
        ' WriteLICIDs gets the already masked list, so the PDF body never shows the masked parts
        ' in full.
        PDF.Layout.Content.Content = HTML.RenderControl(Rendering.WriteLICIDs(LICIDs, calcMonth, unitPrice))

        Return PDF.PrintPDF

    End Function

#End Region

    ''' <summary>
    ''' Stores the scheme, level, month and PDF bytes in a row keyed by a GUID from NewGUID(32). It
    ''' returns that GUID when SaveRow reports success and String.Empty otherwise. licCalc2023_dlPDF
    ''' later reads this table by that GUID.
    ''' </summary>
    Private Function SavePDF(ByVal schemeGUID As String, ByVal licenseLevelOfProduct As String, ByVal calcMonth As Date, ByVal pdfData() As Byte) As String

        Dim newGuid As String = HelpersObnorelPublic.Common.NewGUID(32)
        Dim fieldValues As New List(Of FieldValue)
        fieldValues.Add(New FieldValue("SchemeGUID", schemeGUID))
        fieldValues.Add(New FieldValue("LicenseLevelOfProduct", licenseLevelOfProduct))
        fieldValues.Add(New FieldValue("CalculationMonth", calcMonth))
        fieldValues.Add(New FieldValue("PDF", pdfData))

        If SaveRow(TableNames.license_calculation_cisco_pdf, fieldValues, "GUID", newGuid, False) Then
            Return newGuid
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Doubles backslashes and single quotes, and turns Nothing into "". For example, O'B\x becomes
    ''' O''B\\x.
    ''' </summary>
    Private Shared Function SqlEscape(ByVal value As String) As String
        Return If(value, "").Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds one query against the month-distinct poll table, filtered by scheme, year and month,
    ''' and sorted by LICID. A lite request adds IsLite=1, while other requests add no IsLite
    ''' condition. An empty level matches rows whose level is '' or 'NotSet'.
    ''' </summary>
    Private Function GetMonthDistinctLICIDs( _
                                            ByVal schemeGUID As String, _
                                            ByVal calcMonth As Date, _
                                            ByVal licenseLevelOfProduct As String, _
                                            ByVal isLite As Boolean _
                                            ) As List(Of String)
        Dim strSql As New StringBuilder
        With strSql
            .Append("SELECT DISTINCT(LICID) AS LICID")
            .AppendFormat(" FROM {0}", TableNames.ninja_poll_incoming_month_distinct)
            .AppendFormat(" WHERE SchemeGUID='{0}'", SqlEscape(schemeGUID))
            .AppendFormat(" AND CreatedDateYear={0}", calcMonth.Year)
            .AppendFormat(" AND CreatedDateMonth={0}", calcMonth.Month)
            If isLite Then
                .Append("   AND IsLite=1")
            End If
            If String.IsNullOrEmpty(licenseLevelOfProduct) Then
                .Append("   AND LicenseLevelOfProduct IN ('', 'NotSet')")
            Else
                .AppendFormat(" AND LicenseLevelOfProduct='{0}'", SqlEscape(licenseLevelOfProduct))
            End If
            .Append(" ORDER BY LICID ASC;")
        End With

        ' Each value in the ArrayList is cast to String, which gives the ordered list that
        ' rendering and the header count work with.
        Dim a As ArrayList = SQL2.GetArrayList(strSql)
        Return a.Cast(Of String).ToList
    End Function


    ''' <summary>
    ''' False gives each request its own handler instance.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
