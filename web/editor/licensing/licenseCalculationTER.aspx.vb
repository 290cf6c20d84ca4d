' Builds monthly license billing statements as PDF files for a chosen partner and profile, and
' lists them as download tiles. Choosing a customer fills the profile list from that customer's
' request history, filtered by an external scheme definition file. The get button walks the months
' from the first pricing period to the last finished month. Each month without a stored statement
' is calculated from the rows saved for the month before, and its rows and a rendered PDF are
' saved; every month gets a tile. A lite path does the same for lite schemes, billing each
' distinct LICID seen in a month at a fixed price. Page_Init returns a stored PDF as an attachment
' when the request carries a pdf query value, and _initPage loads session, license and rights once
' per request before any handler uses them.
Imports System.Math
Partial Class editor_licensing_licenseCalculationTER
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "-- P A G E ---------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Session variables of the signed-in agent, read in _initPage; a missing value or an empty
    ''' agent GUID sends the request to the error page.
    ''' </summary>
    Protected vars As SessionVars
    ''' <summary>
    ''' Makes _initPage run its work once per request, although both combo boxes' Init handlers and
    ''' Page_Init call it; ASP.NET raises a control's Init before the page's, so the first caller is
    ''' a combo box.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' Show and edit rights; each is true only when the server license has licensing enabled and
    ''' the agent holds the matching page right.
    ''' </summary>
    Private pRightShow As Boolean = False
    Private pRightEdit As Boolean = False
    ''' <summary>
    ''' Server license read from an application-wide variable in _initPage.
    ''' </summary>
    Private _license As AutoprovLibs.ServerLicense.Lic
    Private _IsWwwMyProvisioningSuperAdmin As Boolean = False

    ''' <summary>
    ''' Resolved table names; as shared fields they are computed when the class is first used and
    ''' then reused by every request.
    ''' </summary>
    Private Class DBTables
        Friend Shared licenseCodes As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.cust2tel_licenseCodes)
        Friend Shared requestCustomers As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestCustomers)
        Friend Shared requestHistory As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestHistory)
        Friend Shared requestCalculation As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestCalculation)
        Friend Shared requestCalculationHardcopy As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestCalculationHardcopy)
        Friend Shared requestCalculationUpdates As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestCalculationUpdates)
        Friend Shared requestCalculationCancellations As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestCalculationCancellations)
        Friend Shared ninja_poll_incoming_month_distinct As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_incoming_month_distinct)
        Friend Shared poll_incoming_calculation_lite_pdf As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.poll_incoming_calculation_lite_pdf)
    End Class
    ''' <summary>
    ''' Writes calculation rows and PDF statements, and renders statement PDFs; both GeneratePDF
    ''' overloads set the shared PDF layout and then print it.
    ''' </summary>
    Private Class DBSaves


        ''' <summary>
        ''' Inserts one row per calculation in a single multi-row call. Each row starts with
        ''' customerGUID and schemeGUID, then gets one column per public property of Calculation,
        ''' named after the property. Adding a property to Calculation therefore adds a column that
        ''' the table must have. An empty list passes an empty row set.
        ''' </summary>
        Friend Shared Sub SaveCalculations(customerGUID As String,
                                           schemeGUID As String,
                                           calculations As List(Of DBGenerics.Calculation))
            Dim mRows As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))
            For Each calc As DBGenerics.Calculation In calculations
                Dim mRow As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                mRow.Add(New HelpersObnorelPublic.SQL2.FieldValue("customerGUID", customerGUID))
                mRow.Add(New HelpersObnorelPublic.SQL2.FieldValue("schemeGUID", schemeGUID))
                ' Reflection reads the properties of the declared Calculation type, not of the
                ' runtime type of calc.
                For Each prop As Reflection.PropertyInfo In GetType(DBGenerics.Calculation).GetProperties.ToList
                    mRow.Add(New HelpersObnorelPublic.SQL2.FieldValue(prop.Name, prop.GetValue(calc)))
                Next
                mRows.Add(mRow)
            Next
            HelpersObnorelPublic.SQL2.SaveMultiRows(DBTables.requestCalculation, mRows, "GUID", GetType(String), True, 0)
        End Sub
        ''' <summary>
        ''' Saves a statement row under hardCopy.GUID in the hardcopy table, with the row's fields
        ''' taken from hardCopy itself. The returned flag decides in DoCalculation whether the month
        ''' gets a tile.
        ''' </summary>
        Friend Shared Function SaveHardCopy(customerGUID As String,
                                           schemeGUID As String,
                                           hardCopy As DBGenerics.HardCopy_DATA) As Boolean
            Return HelpersObnorelPublic.SQL2.SaveRow(DBTables.requestCalculationHardcopy, hardCopy, "GUID", hardCopy.GUID, True)
        End Function
        ''' <summary>
        ''' Renders the statement for one month. sumLicenseKeys counts the rows whose
        ''' CalculationMonth equals calMonth, and sumLicenses adds their Quantity. Rows from
        ''' MonthCalculation all carry calMonth, so three rows with quantities 2, 1 and 5 give a
        ''' header of 3 keys and 8 licenses.
        ''' </summary>
        Friend Shared Function GeneratePDF(calMonth As Date, calculations As List(Of DBGenerics.Calculation), customerItem As Telerik.Web.UI.RadComboBoxItem, schemeItem As Telerik.Web.UI.RadComboBoxItem) As Byte()
            Dim sumLicenseKeys As Integer = calculations.FindAll(Function(x As DBGenerics.Calculation) Date.Compare(x.CalculationMonth, calMonth) = 0).Count
            Dim sumLicenses As Integer = calculations.FindAll(Function(x As DBGenerics.Calculation) Date.Compare(x.CalculationMonth, calMonth) = 0).Sum(Function(x As DBGenerics.Calculation) x.Quantity)

            ' The PDF layout is the request thread's own. Every field used is assigned anew here
            ' before PrintPDF, so the order of these assignments relative to PrintPDF matters.
            HelpersObnorelPublic.PDF.Layout.CSS.Content = Rendering.WriteCSS
            ' The header appears on the first page only.
            HelpersObnorelPublic.PDF.Layout.Header.Show = True
            HelpersObnorelPublic.PDF.Layout.Header.ShowOnEveryPage = False
            HelpersObnorelPublic.PDF.Layout.Header.Height = 24
            ' The header table is rendered to HTML before it goes into the layout, because Content
            ' takes markup rather than controls.
            HelpersObnorelPublic.PDF.Layout.Header.Content = HelpersObnorelPublic.HTML.RenderControl(Rendering.WriteDocumentHeader(calMonth, customerItem, schemeItem, sumLicenseKeys, sumLicenses))
            HelpersObnorelPublic.PDF.Layout.Footer.Show = False
            HelpersObnorelPublic.PDF.Layout.Content.AddBlankPageForDuplex = True
            ' The body is the detail table with per-row totals and the month total in its first
            ' row.
            HelpersObnorelPublic.PDF.Layout.Content.Content = HelpersObnorelPublic.HTML.RenderControl(Rendering.WriteCalculation(calculations, calMonth))
            ' PrintPDF works from the layout fields set above, so every field it uses must be set
            ' before this call.
            Return HelpersObnorelPublic.PDF.PrintPDF

        End Function
        ''' <summary>
        ''' Lite counterpart: stores the statement under hardCopy.GUID in the lite PDF table, which
        ''' has no customer column.
        ''' </summary>
        Friend Shared Function SaveHardCopy(schemeGUID As String,
                                            hardCopy As DBGenerics.HardCopy_DATA_INCOMING_POLL_LITE) As Boolean
            Return HelpersObnorelPublic.SQL2.SaveRow(DBTables.poll_incoming_calculation_lite_pdf, hardCopy, "GUID", hardCopy.GUID, True)
        End Function
        ''' <summary>
        ''' Lite statement: every LICID is one license, so LICIDs.Count is passed as both the key
        ''' sum and the license sum, and WriteLICIDs bills each LICID at unitPrice.
        ''' </summary>
        Friend Shared Function GeneratePDF(calMonth As Date, LICIDs As List(Of String), customerValue As String, customerText As String, schemeValue As String, schemeText As String, unitPrice As Double) As Byte()
            HelpersObnorelPublic.PDF.Layout.CSS.Content = Rendering.WriteCSS
            HelpersObnorelPublic.PDF.Layout.Header.Show = True
            HelpersObnorelPublic.PDF.Layout.Header.ShowOnEveryPage = False
            HelpersObnorelPublic.PDF.Layout.Header.Height = 24
            ' Uses the string overload of WriteDocumentHeader, because the lite path has
            ' descriptions and GUIDs from the XML definition rather than combo box items.
            HelpersObnorelPublic.PDF.Layout.Header.Content = HelpersObnorelPublic.HTML.RenderControl(Rendering.WriteDocumentHeader(calMonth,
                                                                                                                                   customerText, customerValue,
                                                                                                                                   schemeText, schemeValue,
                                                                                                                                   LICIDs.Count, LICIDs.Count))
            HelpersObnorelPublic.PDF.Layout.Footer.Show = False
            HelpersObnorelPublic.PDF.Layout.Content.AddBlankPageForDuplex = True
            HelpersObnorelPublic.PDF.Layout.Content.Content = HelpersObnorelPublic.HTML.RenderControl(Rendering.WriteLICIDs(LICIDs, calMonth, unitPrice))
            Return HelpersObnorelPublic.PDF.PrintPDF
        End Function
    End Class
    ''' <summary>
    ''' Read queries for the non-lite path. Each filters by customer and scheme, and each value
    ''' passes through SqlText before it goes into a quoted condition.
    ''' </summary>
    Private Class DBData
        ''' <summary>
        ''' Loads every license key of the partner and profile, deleted ones included, since no
        ''' condition on DeletedDate is added. MonthCalculation looks up license date, deleted date
        ''' and billing flag in this list.
        ''' </summary>
        Friend Shared Function GetLicenseKeys(customerGUID As String, schemeGUID As String) As List(Of DBGenerics.LicenseKey)
            Dim arP As New ArrayList
            arP.Add(String.Format("CustomerGUID='{0}'", SqlText(customerGUID)))
            arP.Add(String.Format("SchemeGUID='{0}'", SqlText(schemeGUID)))
            Dim fields As String = "InvoiceNumber, CustomerNumber, LicenseKey, LicenseDate, DeletedDate, Billing"
            Dim licenseKeys As Data.DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.licenseCodes, fields, "", HelpersObnorelPublic.SQL2.OrderBY.None, arP, 0)

            Return HelpersObnorelPublic.Data.DataTableToList(Of DBGenerics.LicenseKey)(licenseKeys)
        End Function
        ''' <summary>
        ''' Loads the requests created within calcMonth, oldest first; MonthCalculation relies on
        ''' this order when FindLast picks the latest quantity change.
        ''' </summary>
        Friend Shared Function GetHistory(customerGUID As String,
                                          schemeGUID As String,
                                          calcMonth As Date) As List(Of DBGenerics.History)
            Dim strtDate As String = HelpersObnorelPublic.Common.MySqlDate(calcMonth, True)
            ' The end bound is one second before the first of the next month, so with the
            ' inclusive BETWEEN a request at midnight on the next month's first day falls into the
            ' next month only.
            Dim endDate As String = HelpersObnorelPublic.Common.MySqlDate(CDate(HelpersObnorelPublic.Common.MySqlDate(calcMonth.AddMonths(1).AddSeconds(-1), True)), True)

            Dim arP As New ArrayList
            arP.Add(String.Format("CustomerGUID='{0}'", SqlText(customerGUID)))
            arP.Add(String.Format("SchemeGUID='{0}'", SqlText(schemeGUID)))
            arP.Add(String.Format("CreatedDate BETWEEN '{0}' AND '{1}'", strtDate, endDate))
            Dim dtHistory As Data.DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestHistory, "*", "CreatedDate", HelpersObnorelPublic.SQL2.OrderBY.Ascending, arP, 0)
            Return HelpersObnorelPublic.Data.DataTableToList(Of DBGenerics.History)(dtHistory)


        End Function
        ''' <summary>
        ''' Loads the stored calculation rows whose CalculationMonth equals calcMonth exactly. Rows
        ''' are saved with the first of the month, so callers pass a month start. MonthCalculation
        ''' calls this with the previous month, which makes each month depend on the rows saved for
        ''' the month before.
        ''' </summary>
        Friend Shared Function GetCalculation(customerGUID As String,
                                              schemeGUID As String,
                                              calcMonth As Date) As List(Of DBGenerics.Calculation)

            Dim arP As New ArrayList
            arP.Add(String.Format("CustomerGUID='{0}'", SqlText(customerGUID)))
            arP.Add(String.Format("SchemeGUID='{0}'", SqlText(schemeGUID)))
            arP.Add(String.Format("CalculationMonth='{0}'", HelpersObnorelPublic.Common.MySqlDate(calcMonth, False)))
            Dim dtCalculation As Data.DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestCalculation, arP, "")
            Return HelpersObnorelPublic.Data.DataTableToList(Of DBGenerics.Calculation)(dtCalculation)
        End Function
        ''' <summary>
        ''' Lists stored statements without their PDF data: LENGTH(PDF) comes back as DataLength, so
        ''' listing months doesn't load the documents.
        ''' </summary>
        Friend Shared Function GetHardCopies(customerGUID As String, schemeGUID As String) As List(Of DBGenerics.HardCopy_NODATA)
            Dim fields As String = "GUID, CalculationMonth, LENGTH(PDF) AS DataLength"
            Dim arP As New ArrayList
            arP.Add(String.Format("CustomerGUID='{0}'", SqlText(customerGUID)))
            arP.Add(String.Format("SchemeGUID='{0}'", SqlText(schemeGUID)))
            Dim dtHardCopies As Data.DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationHardcopy, fields, "", HelpersObnorelPublic.SQL2.OrderBY.None, arP, 0)

            Return HelpersObnorelPublic.Data.DataTableToList(Of DBGenerics.HardCopy_NODATA)(dtHardCopies)
        End Function
    End Class
    ''' <summary>
    ''' Read queries for the lite path, keyed by scheme only.
    ''' </summary>
    Private Class DBData_Lite


        ''' <summary>
        ''' Same as DBData.GetHardCopies, but for the lite PDF table and with no customer condition.
        ''' </summary>
        Friend Shared Function GetHardCopies(schemeGUID As String) As List(Of DBGenerics.HardCopy_DATA_INCOMING_POLL_LITE__NODATA)
            Dim fields As String = "GUID, CalculationMonth, LENGTH(PDF) AS DataLength"
            Dim arP As New ArrayList
            arP.Add(String.Format("SchemeGUID='{0}'", schemeGUID))
            Dim dtHardCopies As Data.DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.poll_incoming_calculation_lite_pdf, fields, "", HelpersObnorelPublic.SQL2.OrderBY.None, arP, 0)

            Return HelpersObnorelPublic.Data.DataTableToList(Of DBGenerics.HardCopy_DATA_INCOMING_POLL_LITE__NODATA)(dtHardCopies)
        End Function
        ''' <summary>
        ''' Returns each month that has lite poll rows for the scheme, as its first day, in
        ''' ascending order. Only rows created before the current month count, so the running month
        ''' never gets a statement. Rows with CreatedDateYear Y and CreatedDateMonth 3 become the
        ''' date Y-3-1, and DISTINCT collapses all rows of that month into one.
        ''' </summary>
        Friend Shared Function GetDistinctDates(schemeGUID As String) As List(Of Date)
            Dim fields As String = "DISTINCT(CONVERT(CONCAT(CreatedDateYear, '-', CreatedDateMonth, '-1'), DATE)) AS CalcDate"
            Dim arP As New ArrayList
            arP.Add("IsLite=1")
            ' The cutoff is the first of the current month; rows on or after it are left out.
            arP.Add(String.Format("CreatedDate<'{0}'", HelpersObnorelPublic.Common.MySqlDate(New Date(Today.Year, Today.Month, 1), True)))
            arP.Add(String.Format("SchemeGUID='{0}'", schemeGUID))
            Dim table As Data.DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.ninja_poll_incoming_month_distinct, fields, "CalcDate", HelpersObnorelPublic.SQL2.OrderBY.Ascending, arP, 0)
            Dim rtrnValue As New List(Of Date)
            ' Column 0 is CalcDate, the only selected column.
            For Each rw As Data.DataRow In table.Rows
                rtrnValue.Add(CDate(rw(0)))
            Next
            Return rtrnValue
        End Function
        ''' <summary>
        ''' Returns the distinct LICIDs of lite rows in the given year and month, sorted ascending;
        ''' each becomes one billed line in WriteLICIDs. The whole statement is built as SQL text
        ''' and run through GetArrayList.
        ''' </summary>
        Friend Shared Function GetMonthDistinctLICIDs(schemeGUID As String, calcMont As Date, limit As Integer) As List(Of String)
            Dim strSQL As New Text.StringBuilder
            With strSQL
                .Append("SELECT DISTINCT(LICID) AS LICID")
                .AppendFormat(" FROM {0}", DBTables.ninja_poll_incoming_month_distinct)
                .Append(" WHERE IsLite=1")
                .AppendFormat(" AND SchemeGUID='{0}'", schemeGUID)
                .AppendFormat(" AND CreatedDateYear={0}", calcMont.Year)
                .AppendFormat(" AND CreatedDateMonth={0}", calcMont.Month)
                .Append(" ORDER BY LICID ASC;")
            End With
            Dim asList As ArrayList = HelpersObnorelPublic.SQL2.GetArrayList(strSQL)

            ' Cast(Of String) throws on any element that isn't a String, such as a database null.
            Return asList.Cast(Of String).ToList
        End Function
    End Class
    ''' <summary>
    ''' Row shapes for the list conversion and the save helpers; property names match the column
    ''' names or aliases used in the queries above.
    ''' </summary>
    Private Class DBGenerics
        ''' <summary>
        ''' One row of the license codes table, with the six columns selected in GetLicenseKeys.
        ''' </summary>
        Friend Class LicenseKey
            Public Property InvoiceNumber As String
            Public Property CustomerNumber As String
            Public Property LicenseKey As String
            ''' <summary>
            ''' MonthCalculation copies LicenseDate and DeletedDate into each calculation line;
            ''' WriteCalculation treats a DeletedDate year of 1899 or earlier as no cancellation.
            ''' </summary>
            Public Property LicenseDate As Date
            Public Property DeletedDate As Date
            ''' <summary>
            ''' False makes WriteCalculation price the line at zero and show "not billed".
            ''' </summary>
            Public Property Billing As Boolean
        End Class
        ''' <summary>
        ''' One request from the history table. RequestType decides in MonthCalculation whether the
        ''' request adds a line (AddLicense), ends one (TerminateLicense) or changes its quantity
        ''' (ChangeQuantity).
        ''' </summary>
        Friend Class History
            Public Property CustomerGUID As String
            Public Property SchemeGUID As String
            Public Property RequestType As HelpersAutoprov.Enums.ServiceRequestType
            Public Property InvoiceNumber As String
            Public Property CustomerNumber As String
            Public Property LicenseKey As String
            ''' <summary>
            ''' On a ChangeQuantity request this is the new total, which MonthCalculation bills as
            ''' the line's quantity.
            ''' </summary>
            Public Property Quantity As Integer
            Public Property DateOfTermination As Date
            Public Property CreatedDate As Date
        End Class
        ''' <summary>
        ''' One billed line of a month. SaveCalculations stores every property as a column, and
        ''' GetCalculation reads them back as the next month's carried rows, so these names must
        ''' match the calculation table's columns.
        ''' </summary>
        Friend Class Calculation

            Public Property InvoiceNumber As String
            Public Property CustomerNumber As String
            Public Property LicenseKey As String
            ''' <summary>
            ''' Price per unit for a whole month; the line total is Quantity × CalculationDays ×
            ''' UnitPrice / 30.
            ''' </summary>
            Public Property UnitPrice As Double
            Public Property Quantity As Integer
            ''' <summary>
            ''' Days billed out of a 30-day month: 30 for carried lines, fewer for keys added during
            ''' the month.
            ''' </summary>
            Public Property CalculationDays As Integer
            ''' <summary>
            ''' First day of the billed month; GetCalculation matches on it exactly.
            ''' </summary>
            Public Property CalculationMonth As Date
            ''' <summary>
            ''' Spelled LicenceDate here, unlike LicenseKey.LicenseDate; the stored column takes
            ''' this spelling because SaveCalculations names columns after properties.
            ''' </summary>
            Public Property LicenceDate As Date
            Public Property DeletedDate As Date
            Public Property Billing As Boolean

        End Class
        ''' <summary>
        ''' Statement listing entry without the PDF; DataLength is filled from the LENGTH(PDF)
        ''' alias.
        ''' </summary>
        Friend Class HardCopy_NODATA
            Public Property GUID As String
            Public Property CustomerGUID As String
            Public Property SchemeGUID As String
            Public Property CalculationMonth As Date
            Public Property DataLength As Integer
        End Class
        ''' <summary>
        ''' Statement with its PDF bytes, as saved by DBSaves.SaveHardCopy.
        ''' </summary>
        Friend Class HardCopy_DATA
            Public Property GUID As String
            Public Property CustomerGUID As String
            Public Property SchemeGUID As String
            Public Property CalculationMonth As Date
            Public Property PDF As Byte()
        End Class
        ''' <summary>
        ''' Lite listing entry; it has no customer field.
        ''' </summary>
        Friend Class HardCopy_DATA_INCOMING_POLL_LITE__NODATA
            Public Property GUID As String
            Public Property SchemeGUID As String
            Public Property CalculationMonth As Date
            Public Property DataLength As Integer
        End Class
        ''' <summary>
        ''' Lite statement with its PDF bytes.
        ''' </summary>
        Friend Class HardCopy_DATA_INCOMING_POLL_LITE
            Public Property GUID As String
            Public Property SchemeGUID As String
            Public Property CalculationMonth As Date
            Public Property PDF As Byte()

        End Class
    End Class
    ''' <summary>
    ''' Field-based shapes used by CalculateThisMonth, GetData, Queries.HardcopySave and the first
    ''' WriteCalculation overload.
    ''' </summary>
    <Obsolete>
    Private Class Objects
        ''' <summary>
        ''' Year and Month are copied out of CalculationMonth in the constructor, so a later change
        ''' to CalculationMonth doesn't update them.
        ''' </summary>
        Friend Class objLicenseRequestCalculationHardcopy
            Public GUID As String
            Public CalculationMonth As Date
            Public DataLength As Integer
            Public Month As Integer
            Public Year As Integer
            ''' <summary>
            ''' _dataLength is converted to Integer on assignment; a non-numeric string throws.
            ''' </summary>
            Public Sub New(_guid As String,
                           _calculationMonth As Date,
                           _dataLength As String)
                GUID = _guid
                CalculationMonth = _calculationMonth
                DataLength = _dataLength
                Year = CalculationMonth.Year
                Month = CalculationMonth.Month
            End Sub
        End Class
        ''' <summary>
        ''' One history row for CalculateThisMonth, built by GetData from table columns.
        ''' </summary>
        Friend Class objLicenseRequestHistory
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public CreatedDate As Date

            Public Quantity As Integer
            Public RequestType As HelpersAutoprov.Enums.ServiceRequestType
            Public Sub New(_invoiceNumber As String,
                           _customerNumber As String,
                           _licenseKey As String,
                           _createdDate As Date,
                           _quantity As Integer,
                           _requestType As Integer)
                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                CreatedDate = _createdDate
                Quantity = _quantity
                ' The integer request type from the database is cast to the enum; a value with no
                ' named member is kept as it is rather than failing.
                RequestType = CType(_requestType, HelpersAutoprov.Enums.ServiceRequestType)
            End Sub
        End Class
        ''' <summary>
        ''' Calculation row with its stored GUID, so that CalculateThisMonth can update or delete
        ''' it.
        ''' </summary>
        Friend Class objLicenseRequestCalculation
            Public GUID As String
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public UnitPrice As Double
            Public Quantity As Integer
            Public CalculationDays As Integer
            Public CalculationMonth As Date
            Public Sub New(_guid As String,
                           _invoiceNumber As String,
                           _customerNumber As String,
                           _licenseKey As String,
                           _unitPrice As Double,
                           _quantity As Integer,
                           _calculationDays As Integer,
                           _calculationMonth As Date)
                GUID = _guid
                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                UnitPrice = _unitPrice
                Quantity = _quantity
                CalculationDays = _calculationDays
                CalculationMonth = _calculationMonth
            End Sub
        End Class
        ''' <summary>
        ''' A quantity change stored for a later month, which GetData reads when that month is
        ''' calculated.
        ''' </summary>
        Friend Class objLicenseRequestCalculationUpdates
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public Quantity As Integer
            Public CalculationMonth As Date
            Public Sub New(_invoiceNumber As String,
                           _customerNumber As String,
                           _licenseKey As String,
                           _quantity As Integer,
                           _calculationMonth As Date)
                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                Quantity = _quantity
                CalculationMonth = _calculationMonth
            End Sub
        End Class
        ''' <summary>
        ''' A cancellation stored for a later month; when CalculateThisMonth meets one, it deletes
        ''' the matching calculation row.
        ''' </summary>
        Friend Class objLicenseRequestCalculationCancellations
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public CalculationMonth As Date
            Public Sub New(_invoiceNumber As String,
                           _customerNumber As String,
                           _licenseKey As String,
                           _calculationMonth As Date)
                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                CalculationMonth = _calculationMonth
            End Sub
        End Class
    End Class
    ''' <summary>
    ''' Builds web controls for the page and HTML tables for the PDFs; every PDF table is filled
    ''' through AddTD.
    ''' </summary>
    Private Class Rendering

        ''' <summary>
        ''' Adds one month tile to the results table. Tiles of one year share a row: a new row
        ''' starts when the table is empty or when the last row's data-year differs. With calls in
        ''' ascending month order, months 11 and 12 of one year sit on one row and month 1 of the
        ''' next year starts a new row.
        ''' </summary>
        Friend Shared Sub DrawPDFtIcon(tbl_pdfResults As Web.UI.WebControls.Table,
                               hardcopyGUID As String, year As Integer, month As Integer,
                               customerDesc As String, schemeDesc As String,
                               renderForLite As Boolean)
            tbl_pdfResults.CssClass = "tbl_PdfResults"
            Dim tblRow As Web.UI.WebControls.TableRow
            ' The comparison is on strings, because attribute values are strings.
            If tbl_pdfResults.Rows.Count = 0 OrElse tbl_pdfResults.Rows(tbl_pdfResults.Rows.Count - 1).Attributes("data-year") <> CStr(year) Then
                tblRow = New Web.UI.WebControls.TableRow
                tblRow.Attributes.Add("data-year", year)
                tbl_pdfResults.Rows.Add(tblRow)
            End If

            Dim tblCell As New Web.UI.WebControls.TableCell
            tbl_pdfResults.Rows(tbl_pdfResults.Rows.Count - 1).Cells.Add(tblCell)
            tblCell.HorizontalAlign = Web.UI.WebControls.HorizontalAlign.Center
            Dim div_month As Web.UI.HtmlControls.HtmlGenericControl
            div_month = New Web.UI.HtmlControls.HtmlGenericControl("div")
            tblCell.Controls.Add(div_month)
            div_month.Attributes.Add("class", "div_month")
            Dim div_remove As Web.UI.HtmlControls.HtmlGenericControl
            div_remove = New Web.UI.HtmlControls.HtmlGenericControl("div")
            div_month.Controls.Add(div_remove)
            ' The class, guid, month and year attributes are what the delete click handler in
            ' LoadJS reads; month is zero-padded here, so 3 becomes "03".
            div_remove.Attributes.Add("class", pCss_remove)
            div_remove.Attributes.Add("guid", hardcopyGUID)
            div_remove.Attributes.Add("month", Format(month, "00"))
            div_remove.Attributes.Add("year", year)

            Dim ico_delete As New Web.UI.WebControls.Image
            div_remove.Controls.Add(ico_delete)
            ico_delete.ImageUrl = Consts.URLs.Images.Icons.x16.delete

            Dim hlLink As New Web.UI.WebControls.HyperLink
            div_month.Controls.Add(hlLink)
            ' The query keys match what Page_Init reads: pdf selects the row, lite=1 selects the
            ' lite table, and y, m, cus and sch only build the download file name. Spaces in the
            ' descriptions become underscores before escaping, so "Big Co" becomes Big_Co. m is
            ' not padded, so month 3 gives m=3.
            hlLink.NavigateUrl = String.Format("?pdf={0}&y={1}&m={2}&cus={3}&sch={4}&lite={5}",
                                               hardcopyGUID, year, month, Uri.EscapeDataString(Replace(customerDesc, " ", "_")), Uri.EscapeDataString(Replace(schemeDesc, " ", "_")), If(renderForLite, 1, 0))
            ' Replaces any space still left in the whole URL.
            hlLink.NavigateUrl = Replace(hlLink.NavigateUrl, " ", "_")
            ' Opens the PDF in a new window so the tile list stays open.
            hlLink.Target = "_blank"
            Dim divImage As Web.UI.HtmlControls.HtmlGenericControl
            divImage = New Web.UI.HtmlControls.HtmlGenericControl("div")
            hlLink.Controls.Add(divImage)
            Dim ico_pdf As New Web.UI.WebControls.Image
            divImage.Controls.Add(ico_pdf)
            ico_pdf.ImageUrl = Consts.URLs.Images.Icons.x48.pdf
            Dim divText As Web.UI.HtmlControls.HtmlGenericControl
            divText = New Web.UI.HtmlControls.HtmlGenericControl("div")
            hlLink.Controls.Add(divText)
            Dim lit As New Web.UI.WebControls.Literal
            divText.Controls.Add(lit)
            ' Label with a padded month, so month 3 of year Y reads "03/Y".
            lit.Text = String.Format("{0:00}/{1}", month, year)
        End Sub
        ''' <summary>
        ''' Style sheet for the PDF; its class names match those passed to AddTD in the Write
        ''' methods.
        ''' </summary>
        Friend Shared Function WriteCSS() As String
            Dim strCSS As New Text.StringBuilder
            strCSS.Append(" table          { width:100%; border-collapse:collapse; }")
            strCSS.Append(" .docheader     { font-size:10pt; font-family:'consolas'; color:gray; }")
            strCSS.Append(" .docheader td  { padding-right:10pt; }")
            strCSS.Append(" .docheadervalue { font-weight:bold; color:black; }")
            strCSS.Append(" .comment       { font-style:italic; font-size:66%; }")
            ' The doubled quote in the VB literal yields a plain quote in the CSS, so comment
            ' cells render as [value].
            strCSS.Append(" .comment:before { content:""[""; }")
            strCSS.Append(" .comment:after { content:']'; }")
            strCSS.Append(" .result        { font-size:8pt; font-family:'consolas'; }")
            strCSS.Append(" .result td     { padding:3pt 6pt; }")
            strCSS.Append(" .nodata        { font-weight:bold; font-size:125%; color:gray; font-style:italic; }")
            strCSS.Append(" .overheader    { font-weight:bold; font-size:150%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")
            strCSS.Append(" .header        { font-weight:bold; font-size:125%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")
            strCSS.Append(" .right         { text-align:right; }")
            strCSS.Append(" .red           { color:red; }")
            Return strCSS.ToString
        End Function

        ''' <summary>
        ''' Appends a cell to the last row, or to a new row when newRow is true or the table has no
        ''' rows yet. text is set without HTML encoding, so it may carry markup such as &amp;nbsp;.
        ''' An empty cssClass still writes an empty class attribute.
        ''' </summary>
        Friend Shared Sub AddTD(tbl As Web.UI.WebControls.Table,
                                       newRow As Boolean,
                                       text As String, Optional cssClass As String = "", Optional colspan As Integer = 1)
            Dim row As Web.UI.WebControls.TableRow
            If tbl.Rows.Count = 0 Or newRow Then
                row = New Web.UI.WebControls.TableRow
                tbl.Rows.Add(row)
            Else
                row = tbl.Rows(tbl.Rows.Count - 1)
            End If
            Dim td As New Web.UI.WebControls.TableCell
            row.Cells.Add(td)
            td.ColumnSpan = colspan
            td.Attributes.Add("class", cssClass)
            td.Text = text
        End Sub
        ''' <summary>
        ''' Combo box overload: passes each item's Text as the description and its Value as the
        ''' GUID.
        ''' </summary>
        Friend Shared Function WriteDocumentHeader(calculationDate As Date,
                                                   customerItem As Telerik.Web.UI.RadComboBoxItem,
                                                   schemeItem As Telerik.Web.UI.RadComboBoxItem,
                                                   sumLicenseKeys As Integer,
                                                   sumLicenses As Integer) As Web.UI.WebControls.Table
            Return WriteDocumentHeader(calculationDate, customerItem.Text, customerItem.Value, schemeItem.Text, schemeItem.Value, sumLicenseKeys, sumLicenses)


        End Function
        ''' <summary>
        ''' Builds a five-column header grid. Each row has a label, a bold value and three more
        ''' cells, so every row has the same count. The fifth cell of the first row shows today's
        ''' date in short format, which is the print date, not the billed month.
        ''' </summary>
        Friend Shared Function WriteDocumentHeader(calculationDate As Date,
                                                   customerItemText As String,
                                                   customerItemValue As String,
                                                   schemeItemText As String,
                                                   schemeItemValue As String,
                                                   sumLicenseKeys As Integer,
                                                   sumLicenses As Integer) As Web.UI.WebControls.Table
            Dim tbl As New Web.UI.WebControls.Table
            tbl.CssClass = "docheader"
            AddTD(tbl, True, "Calculation&nbsp;for:")
            ' The "y" format gives month and year in the current culture.
            AddTD(tbl, False, calculationDate.ToString("y"), "docheadervalue")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")
            AddTD(tbl, False, Today.ToString("d"))

            AddTD(tbl, True, "Partner:")
            AddTD(tbl, False, customerItemText, "docheadervalue")
            ' The GUID shows as [value] in smaller italic text through the comment style.
            AddTD(tbl, False, customerItemValue, "comment")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")

            AddTD(tbl, True, "Profile:")
            AddTD(tbl, False, schemeItemText, "docheadervalue")
            AddTD(tbl, False, schemeItemValue, "comment")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")

            AddTD(tbl, True, "Sum License Keys:")
            ' The integer becomes text through the String parameter.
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
        ''' Six-column table for CalculateThisMonth rows. Each line total is quantity × days × price
        ''' / 30, with no billing flag.
        ''' </summary>
        <Obsolete>
        Friend Shared Function WriteCalculation(licenseRequestCalculation As List(Of Objects.objLicenseRequestCalculation)) As Web.UI.WebControls.Table
            Dim tbl As New Web.UI.WebControls.Table
            tbl.CssClass = "result"
            ' Nothing or an empty list gives a single "No data to display" cell.
            If licenseRequestCalculation Is Nothing OrElse licenseRequestCalculation.Count = 0 Then
                AddTD(tbl, True, "No data to display", "nodata")
            Else
                ' The first row holds a caption spanning four columns and an empty total cell
                ' spanning two, six in all like the header row; the loop fills in the total
                ' afterwards through Rows(0).Cells(1).
                AddTD(tbl, True, "Total amount for this month", "overheader", 4)
                AddTD(tbl, False, "", "overheader right red", 2)
                AddTD(tbl, True, "Invoice number", "header")
                AddTD(tbl, False, "License key", "header")
                AddTD(tbl, False, "Quantity", "header right")
                AddTD(tbl, False, "Unit price", "header right")
                AddTD(tbl, False, "Calculation days", "header right")
                AddTD(tbl, False, "Total amount", "header right")

                Dim sumTotalAmount As Double = 0
                For Each calculation As Objects.objLicenseRequestCalculation In licenseRequestCalculation
                    Dim totalAmount As Double = (calculation.Quantity * calculation.CalculationDays) * calculation.UnitPrice / 30
                    sumTotalAmount += totalAmount
                    AddTD(tbl, True, calculation.InvoiceNumber)
                    AddTD(tbl, False, calculation.LicenseKey)
                    AddTD(tbl, False, Format(calculation.Quantity, "00"), "right")
                    AddTD(tbl, False, FormatCurrency(calculation.UnitPrice, 3), "right")
                    AddTD(tbl, False, Format(calculation.CalculationDays, "00"), "right")
                    AddTD(tbl, False, FormatCurrency(totalAmount, 3), "right")
                Next

                tbl.Rows(0).Cells(1).Text = FormatCurrency(sumTotalAmount, 3)
            End If
            Return tbl
        End Function
        ''' <summary>
        ''' Ten-column detail table for MonthCalculation lines. Row 0 has a caption cell spanning 7
        ''' and a total cell spanning 3, matching the ten headers. The month total is written into
        ''' Rows(0).Cells(1) after all lines are summed.
        ''' </summary>
        Friend Shared Function WriteCalculation(calculations As List(Of DBGenerics.Calculation), calcMonth As Date) As Web.UI.WebControls.Table
            Dim tbl As New Web.UI.WebControls.Table
            tbl.CssClass = "result"
            If calculations Is Nothing OrElse calculations.Count = 0 Then
                AddTD(tbl, True, "No data to display", "nodata")
            Else
                AddTD(tbl, True, "Total amount for this month", "overheader", 7)
                AddTD(tbl, False, "", "overheader right red", 3)
                AddTD(tbl, True, "INV", "header")
                AddTD(tbl, False, "Cx", "header")
                AddTD(tbl, False, "Lic", "header")
                AddTD(tbl, False, "QTY", "header right")
                AddTD(tbl, False, "PPU", "header right")
                AddTD(tbl, False, "Lic Date", "header right")
                AddTD(tbl, False, "Canceled", "header right red")
                AddTD(tbl, False, "Billing until", "header right red")
                AddTD(tbl, False, "Days", "header right")
                AddTD(tbl, False, "Total", "header right")

                Dim sumTotalAmount As Double = 0
                For Each calculation As DBGenerics.Calculation In calculations
                    Dim totalAmount As Double = 0
                    If calculation.Billing Then
                        ' Pro-rated on a 30-day month: 2 licenses for 15 days at a unit price of 4
                        ' gives 2 × 15 × 4 / 30 = 4. Unbilled lines stay at 0 but are still
                        ' listed.
                        totalAmount = (calculation.Quantity * calculation.CalculationDays) * calculation.UnitPrice / 30
                    End If
                    sumTotalAmount += totalAmount

                    ' A year of 1899 or earlier, such as the placeholder MonthCalculation uses
                    ' when no key row is found, means not cancelled.
                    Dim cancelledDate As Date = calculation.DeletedDate
                    Dim billUntil As String = ""
                    Dim cancelledDateStr As String = ""

                    ' Three cases fill the red columns. A line that isn't billed shows only "not
                    ' billed". A cancellation shows its date and the last day of the month after
                    ' it, once the billed month has reached the cancellation month. Otherwise both
                    ' columns stay empty.
                    If Not calculation.Billing Then
                        billUntil = "not billed"
                    ElseIf cancelledDate.Year > 1899 Then
                        Dim billingMonth As Date = New Date(calculation.DeletedDate.Year, calculation.DeletedDate.Month, 1)
                        If calcMonth >= billingMonth Then
                            cancelledDateStr = Format(calculation.DeletedDate, "dd.MM.yyyy")
                            ' For a cancellation in month 3, billingMonth is the first of month 3;
                            ' two months on is the first of month 5, and one day less is the last
                            ' day of month 4. For a billed month of 2 both columns stay empty,
                            ' because calcMonth is before billingMonth.
                            billUntil = Format(billingMonth.AddMonths(2).AddDays(-1), "dd.MM.yyyy")
                        End If
                    End If

                    AddTD(tbl, True, calculation.InvoiceNumber)
                    AddTD(tbl, False, calculation.CustomerNumber)
                    AddTD(tbl, False, calculation.LicenseKey)
                    AddTD(tbl, False, Format(calculation.Quantity, "00"), "right")
                    AddTD(tbl, False, FormatCurrency(calculation.UnitPrice, 3), "right")
                    AddTD(tbl, False, Format(calculation.LicenceDate, "dd.MM.yyyy"), "right")
                    AddTD(tbl, False, cancelledDateStr, "right red")
                    AddTD(tbl, False, billUntil, "right red")
                    AddTD(tbl, False, Format(calculation.CalculationDays, "00"), "right")
                    AddTD(tbl, False, FormatCurrency(totalAmount, 3), "right")
                Next

                tbl.Rows(0).Cells(1).Text = FormatCurrency(sumTotalAmount, 3)
            End If
            Return tbl
        End Function
        ''' <summary>
        ''' Two-column lite table with one line per LICID, each priced at unitPrice, so the total is
        ''' count × unitPrice: 4 LICIDs at 0.3 give 1.2. Each LICID is shown partly masked.
        ''' </summary>
        Friend Shared Function WriteLICIDs(LICIDs As List(Of String), calcMonth As Date, unitPrice As Double) As Web.UI.WebControls.Table
            Dim tbl As New Web.UI.WebControls.Table
            tbl.CssClass = "result"
            If LICIDs Is Nothing OrElse LICIDs.Count = 0 Then
                AddTD(tbl, True, "No data to display", "nodata")
            Else
                AddTD(tbl, True, "Total amount for this month", "overheader", 1)
                AddTD(tbl, False, "", "overheader right red", 1)
                AddTD(tbl, True, "LICID", "header")
                AddTD(tbl, False, "PPU", "header right")

                Dim sumTotalAmount As Double = 0
                For Each LICID As String In LICIDs
                    ' The sum is added before masking, so masking never changes the total.
                    sumTotalAmount += unitPrice
                    ' TrimEnd strips every trailing '0', because the character set is just '0'
                    ' however long the string is: "a-b-c0100" becomes "a-b-c01".
                    LICID = LICID.TrimEnd("00000000000000000000000000000000".ToCharArray)
                    ' Segments are split on "-". Segments 1 and 4 are replaced by as many x as
                    ' they have characters, and segment 5 has its first 8 characters replaced when
                    ' it is longer than 8. "p-qrs-t-u-vw-123456789" becomes
                    ' "p-xxx-t-u-xx-xxxxxxxx9". A LICID with fewer dashes skips the segments it
                    ' lacks.
                    Dim SplitChain() As String = Split(LICID, "-")
                    For h As Integer = 0 To SplitChain.Length - 1
                        If h = 1 Or h = 4 Then
                            Dim strOnes As New Text.StringBuilder
                            strOnes.Append("x"c, SplitChain(h).Length)
                            SplitChain(h) = strOnes.ToString
                        ElseIf h = 5 Then
                            ' A segment 5 of 8 characters or fewer stays unmasked.
                            If SplitChain(h).Length > 8 Then
                                Dim strOnes As New Text.StringBuilder
                                strOnes.Append("x"c, 8)
                                SplitChain(h) = strOnes.ToString & SplitChain(h).Substring(8)
                            End If
                        End If
                    Next
                    AddTD(tbl, True, String.Join("-", SplitChain))
                    AddTD(tbl, False, FormatCurrency(unitPrice, 3), "right")
                Next

                tbl.Rows(0).Cells(1).Text = FormatCurrency(sumTotalAmount, 3)
            End If
            Return tbl
        End Function
    End Class
    ''' <summary>
    ''' Write queries used by CalculateThisMonth and GetData; each builds a field list and hands it
    ''' to the SQL helper.
    ''' </summary>
    Private Class Queries
        ''' <summary>
        ''' Renders a statement from field-based rows, stores it under a new 32-character GUID
        ''' returned through theGUID, and returns the save result. The header counts use only rows
        ''' of calculationMonth.
        ''' </summary>
        Friend Shared Function HardcopySave(ByRef theGUID As String,
                                            customerGUID As String,
                                            schemeGUID As String,
                                            calculationMonth As Date,
                                            licenseRequestCalculation As List(Of Objects.objLicenseRequestCalculation),
                                            customerItem As Telerik.Web.UI.RadComboBoxItem,
                                            schemeItem As Telerik.Web.UI.RadComboBoxItem) As Boolean


            Dim sumLicenseKeys As Integer = licenseRequestCalculation.FindAll(Function(x As Objects.objLicenseRequestCalculation) Date.Compare(x.CalculationMonth, calculationMonth) = 0).Count
            Dim sumLicenses As Integer = licenseRequestCalculation.FindAll(Function(x As Objects.objLicenseRequestCalculation) Date.Compare(x.CalculationMonth, calculationMonth) = 0).Sum(Function(x As Objects.objLicenseRequestCalculation) x.Quantity)

            HelpersObnorelPublic.PDF.Layout.CSS.Content = Rendering.WriteCSS
            HelpersObnorelPublic.PDF.Layout.Header.Show = True
            HelpersObnorelPublic.PDF.Layout.Header.ShowOnEveryPage = False
            HelpersObnorelPublic.PDF.Layout.Header.Height = 24
            HelpersObnorelPublic.PDF.Layout.Header.Content = HelpersObnorelPublic.HTML.RenderControl(Rendering.WriteDocumentHeader(calculationMonth, customerItem, schemeItem, sumLicenseKeys, sumLicenses))
            HelpersObnorelPublic.PDF.Layout.Footer.Show = False
            HelpersObnorelPublic.PDF.Layout.Content.AddBlankPageForDuplex = True
            HelpersObnorelPublic.PDF.Layout.Content.Content = HelpersObnorelPublic.HTML.RenderControl(Rendering.WriteCalculation(licenseRequestCalculation))
            Dim PDF() As Byte = HelpersObnorelPublic.PDF.PrintPDF

            ' The GUID is created after printing, so theGUID is set even when the save fails.
            theGUID = HelpersObnorelPublic.Common.NewGUID(32)
            Dim mFields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CustomerGUID", customerGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CalculationMonth", calculationMonth))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("PDF", PDF))
            Return HelpersObnorelPublic.SQL2.SaveRow(DBTables.requestCalculationHardcopy, mFields, "GUID", theGUID, False)
        End Function
        ''' <summary>
        ''' Writes one calculation row through SaveRow with an empty key value.
        ''' </summary>
        Friend Shared Function SaveCalculation(customerGUID As String,
                                               schemeGUID As String,
                                               invoiceNumber As String,
                                               customerNumber As String,
                                               licenseKey As String,
                                               unitPrice As Double,
                                               quantity As Integer,
                                               calculationDays As Integer,
                                               calculationMonth As Date) As Boolean
            Dim mFields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CustomerGUID", customerGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("InvoiceNumber", invoiceNumber))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CustomerNumber", customerNumber))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("LicenseKey", licenseKey))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("UnitPrice", unitPrice))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("Quantity", quantity))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CalculationDays", calculationDays))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CalculationMonth", calculationMonth))
            Return HelpersObnorelPublic.SQL2.SaveRow(DBTables.requestCalculation, mFields, "GUID", "", True)
        End Function
        ''' <summary>
        ''' Overwrites price, quantity, days and month of the row with GUID theGUID, so a carried
        ''' row moves forward to the new month instead of being copied.
        ''' </summary>
        Friend Shared Function UpdateCalculation(theGUID As String,
                                                 unitPrice As Double,
                                                 quantity As Integer,
                                                 calculationDays As Integer,
                                                 calculationMonth As Date) As Boolean
            Dim mFields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("UnitPrice", unitPrice))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("Quantity", quantity))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CalculationDays", calculationDays))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CalculationMonth", calculationMonth))
            Return HelpersObnorelPublic.SQL2.SaveRow(DBTables.requestCalculation, mFields, "GUID", theGUID, False)
        End Function
        ''' <summary>
        ''' Deletes the calculation row with that GUID.
        ''' </summary>
        Friend Shared Function RemoveCalculation(theGUID As String) As Boolean
            Return HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE(DBTables.requestCalculation,
                                                               theGUID, "GUID")
        End Function
        ''' <summary>
        ''' Stores a quantity change due in calculationMonth; CalculateThisMonth passes one or two
        ''' months ahead.
        ''' </summary>
        Friend Shared Function SaveCalculationUpdate(customerGUID As String,
                                                     schemeGUID As String,
                                                     invoiceNumber As String,
                                                     customerNumber As String,
                                                     licenseKey As String,
                                                     quantity As Integer,
                                                     calculationMonth As Date) As Boolean
            Dim mFields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CustomerGUID", customerGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("InvoiceNumber", invoiceNumber))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CustomerNumber", customerNumber))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("LicenseKey", licenseKey))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("Quantity", quantity))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CalculationMonth", calculationMonth))
            Return HelpersObnorelPublic.SQL2.SaveRow(DBTables.requestCalculationUpdates, mFields, "GUID", "", True)
        End Function
        ''' <summary>
        ''' Stores a cancellation due in calculationMonth; CalculateThisMonth passes two months
        ''' ahead.
        ''' </summary>
        Friend Shared Function SaveCalculationCancellation(customerGUID As String,
                                                           schemeGUID As String,
                                                           invoiceNumber As String,
                                                           customerNumber As String,
                                                           licenseKey As String,
                                                           calculationMonth As Date) As Boolean
            Dim mFields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CustomerGUID", customerGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("InvoiceNumber", invoiceNumber))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CustomerNumber", customerNumber))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("LicenseKey", licenseKey))
            mFields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CalculationMonth", calculationMonth))
            Return HelpersObnorelPublic.SQL2.SaveRow(DBTables.requestCalculationCancellations, mFields, "GUID", "", True)
        End Function
        ''' <summary>
        ''' Deletes the partner's and profile's pending updates and cancellations for months before
        ''' calculationMonth, using the same condition for both tables. Returns True whatever the
        ''' deletes report.
        ''' </summary>
        Friend Shared Function RemoveCalculationUpdatesAndCancellations(customerGUID As String,
                                                                        schemeGUID As String,
                                                                        calculationMonth As Date) As Boolean

            Dim whereClause As New Text.StringBuilder
            whereClause.AppendFormat("CustomerGUID='{0}'", SqlText(customerGUID))
            whereClause.AppendFormat(" AND SchemeGUID='{0}'", SqlText(schemeGUID))
            ' The strict less-than keeps the rows due in calculationMonth itself, which GetData
            ' reads right after.
            whereClause.AppendFormat(" AND CalculationMonth<'{0}'", HelpersObnorelPublic.Common.MySqlDate(calculationMonth, True))
            HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE(DBTables.requestCalculationUpdates, whereClause)
            HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE(DBTables.requestCalculationCancellations, whereClause)
            Return True
        End Function
    End Class
#End Region
#Region "-- P R I V A T E   M E T H O D S --------------------------------------------------------------------------"

    ''' <summary>
    ''' Reads the external scheme definition XML from a fixed directory and converts it with
    ''' "extern_schemes" as the root element. A read failure is reported into mException instead of
    ''' being thrown.
    ''' </summary>
    Private Function GetExternSchemesFromXML() As AutoprovLibs.v2.Structures.ExternSchemesDefinition
        Dim mException As Exception = Nothing
        Dim strFILE As String = "extern_scheme_definitions.xml"
        Dim strFILEpath As String = IO.Path.Combine("C:\NinjaAutoprovAppData\", strFILE)
        Dim XMLdata As String = HelpersObnorelPublic.InOut.ReadTextData(strFILEpath, mException)
        Return HelpersObnorelPublic.Data.XMLtoGeneric(Of AutoprovLibs.v2.Structures.ExternSchemesDefinition)(XMLdata, "extern_schemes", Nothing)
    End Function

#End Region


#Region "-- E V E N T S -------------------------------------------------------------------------------------------"


    ''' <summary>
    ''' Runs before Page_Init, because control Init events come first, so it calls _initPage itself.
    ''' Fills the customer list from the request customers table, with GUID as value and Company as
    ''' text. An empty first item leaves no customer selected, which is the empty value checkInputs
    ''' rejects.
    ''' </summary>
    Protected Sub cmb_customers_Init(sender As Object, e As EventArgs) Handles cmb_customers.Init
        _initPage()
        Dim licenseKeyHolders As Data.DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestCustomers, "", "")
        With cmb_customers
            .Width = Web.UI.WebControls.Unit.Pixel(220)
            .DataSource = licenseKeyHolders
            .DataValueField = "GUID"
            .DataTextField = "Company"
            .DataBind()
            .Items.Insert(0, New Telerik.Web.UI.RadComboBoxItem)
            ' Posting back on selection raises SelectedIndexChanged.
            .AutoPostBack = True
        End With
    End Sub

    ''' <summary>
    ''' Refills the profile list for the chosen customer. It takes the distinct schemes in that
    ''' customer's request history and keeps those the XML lists for this customer as non-lite,
    ''' shown with the definition's description. A scheme that is missing from the XML isn't
    ''' offered.
    ''' </summary>
    Protected Sub cmb_customers_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles cmb_customers.SelectedIndexChanged
        Dim customerGUID As String = cmb_customers.SelectedItem.Value

        ' GET distinct Products by LicenseKeys of Customer
        Dim sqlb As New Text.StringBuilder
        sqlb.AppendFormat("SELECT DISTINCT(SchemeGUID) FROM {0} WHERE CustomerGUID='{1}'", DBTables.requestHistory, SqlText(customerGUID))

        Dim schemes As ArrayList = HelpersObnorelPublic.SQL2.GetArrayList(sqlb)
        Dim externDefinition As AutoprovLibs.v2.Structures.ExternSchemesDefinition = GetExternSchemesFromXML()


        cmb_schemes.Items.Clear()
        For Each schmGUID As String In schemes
            ' The customer lookup runs again for each scheme; if the XML lists the customer twice,
            ' a scheme found under both entries is added twice.
            For Each customer As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer In externDefinition.Customers.FindAll(Function(x As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer) x.CustomerGUID = customerGUID)
                Dim findScheme As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer.ExternScheme = customer.ExternSchemes.Find(Function(x As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer.ExternScheme) x.SchemeGUID = schmGUID And x.IsLite = False)
                If findScheme IsNot Nothing Then
                    cmb_schemes.Items.Add(New Telerik.Web.UI.RadComboBoxItem(findScheme.Description, schmGUID))
                End If
            Next
        Next

        ' The empty first item again leaves nothing selected until the user picks a profile.
        cmb_schemes.Items.Insert(0, New Telerik.Web.UI.RadComboBoxItem)
    End Sub

    ''' <summary>
    ''' An empty first item lets checkInputs reject a missing profile; the real items are added by
    ''' cmb_customers_SelectedIndexChanged.
    ''' </summary>
    Protected Sub cmb_schemes_Init(sender As Object, e As EventArgs) Handles cmb_schemes.Init
        _initPage()
        With cmb_schemes
            .Width = Web.UI.WebControls.Unit.Pixel(400)
            .Items.Insert(0, New Telerik.Web.UI.RadComboBoxItem)
        End With
    End Sub
    ''' <summary>
    ''' Lite path: clears both selections and the tiles, then takes the first customer in the XML
    ''' that has any lite scheme, and that scheme. For each finished month with lite data, it reuses
    ''' the stored PDF or builds and saves a new one, then draws the month's tile. With no lite
    ''' scheme in the XML, nothing is drawn.
    ''' </summary>
    Private Sub btn_get_lite_Click(sender As Object, e As EventArgs) Handles btn_get_lite.Click
        HelpersObnorelTelerik.RadComboBox.SetSelectedItemList(cmb_customers, "")
        HelpersObnorelTelerik.RadComboBox.SetSelectedItemList(cmb_schemes, "")
        tbl_pdfResults.Rows.Clear()
        Dim externDefinition As AutoprovLibs.v2.Structures.ExternSchemesDefinition = GetExternSchemesFromXML()
        Dim customer As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer = Nothing
        Dim scheme As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer.ExternScheme = Nothing
        For Each ccr As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer In externDefinition.Customers
            ' Only the first lite scheme of the first such customer is used.
            Dim fndscheme As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer.ExternScheme = ccr.ExternSchemes.Find(Function(x As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer.ExternScheme) x.IsLite = True)
            If fndscheme IsNot Nothing Then
                customer = ccr
                scheme = fndscheme
                Exit For
            End If
        Next
        If scheme Is Nothing Then
            'skipping ...
        Else
            Dim monthDateGrouped As List(Of Date) = DBData_Lite.GetDistinctDates(scheme.SchemeGUID)
            Dim hardCopies As List(Of DBGenerics.HardCopy_DATA_INCOMING_POLL_LITE__NODATA) = DBData_Lite.GetHardCopies(scheme.SchemeGUID)
            For Each calcMonth As Date In monthDateGrouped
                Dim hcGUID As String = String.Empty
                ' Exact date comparison; both sides are first-of-month dates.
                Dim hardCopy As DBGenerics.HardCopy_DATA_INCOMING_POLL_LITE__NODATA = hardCopies.Find(Function(x As DBGenerics.HardCopy_DATA_INCOMING_POLL_LITE__NODATA) Date.Compare(x.CalculationMonth, calcMonth) = 0)
                If hardCopy Is Nothing Then

                    Dim monthLicenseKeys As List(Of String) = DBData_Lite.GetMonthDistinctLICIDs(scheme.SchemeGUID, calcMonth, 0)

                    Dim hardCopy2 = New DBGenerics.HardCopy_DATA_INCOMING_POLL_LITE With {
                        .GUID = HelpersObnorelPublic.Common.NewGUID(32),
                        .SchemeGUID = scheme.SchemeGUID,
                        .CalculationMonth = calcMonth,
                        .PDF = DBSaves.GeneratePDF(calcMonth, monthLicenseKeys, customer.CustomerGUID, customer.Description, scheme.SchemeGUID, scheme.Description, 0.3)
                    }
                    ' A failed save leaves hcGUID empty, so that month gets no tile.
                    If DBSaves.SaveHardCopy(scheme.SchemeGUID, hardCopy2) Then
                        hcGUID = hardCopy2.GUID
                    End If
                Else
                    hcGUID = hardCopy.GUID
                End If
                If Not String.IsNullOrEmpty(hcGUID) Then
                    Rendering.DrawPDFtIcon(tbl_pdfResults, hcGUID, calcMonth.Year, calcMonth.Month,
                                           customer.Description, scheme.Description, True)
                End If
            Next
        End If

    End Sub

    Protected Sub btn_get_Click(sender As Object, e As EventArgs) Handles btn_get.Click
        DoCalculation()
    End Sub

    ''' <summary>
    ''' Bills the chosen partner and profile month by month, from the month of its first pricing
    ''' to the last finished month. A month with a stored statement keeps it. Any other month is
    ''' calculated from the month before with the tiers of its pricing period, and its calculation
    ''' and statement are stored. Every month gets its icon.
    ''' </summary>
    Private Sub DoCalculation()
        Dim customerItem As Telerik.Web.UI.RadComboBoxItem = cmb_customers.SelectedItem
        Dim schemeItem As Telerik.Web.UI.RadComboBoxItem = cmb_schemes.SelectedItem
        tbl_pdfResults.Rows.Clear()
        ' pricing(0) must be the earliest period, because its month is where billing starts.
        Dim pricing As List(Of AutoprovLibs.v2.Structures.LicensePricing) = Queries2.Licensing.GetLicensePricing(customerItem.Value, schemeItem.Value)
        ' No pricing means no months and no tiles.
        If pricing.Count = 0 Then Return
        ' Keys and stored statements are loaded once and reused for every month of the loop.
        Dim licenseKeys As List(Of DBGenerics.LicenseKey) = DBData.GetLicenseKeys(customerItem.Value, schemeItem.Value)
        Dim hardCopies As List(Of DBGenerics.HardCopy_NODATA) = DBData.GetHardCopies(customerItem.Value, schemeItem.Value)

        ' Starts at the first of the first pricing month and stops before the first of the current
        ' month, so the running month is never billed. Pricing that starts mid-month 5, with today
        ' in month 8 of the same year, gives months 5, 6 and 7.
        Dim calcMonth As New Date(pricing(0).CalculationStart.Year, pricing(0).CalculationStart.Month, 1)
        Do While calcMonth < New Date(Today.Year, Today.Month, 1)
            Dim hcGUID As String = String.Empty
            Dim nextMonth As Date = calcMonth.AddMonths(1)
            ' A month with a stored statement is not recalculated, and its saved rows remain what
            ' the next month reads.
            Dim hardCopy As DBGenerics.HardCopy_NODATA = hardCopies.Find(Function(x As DBGenerics.HardCopy_NODATA) Date.Compare(x.CalculationMonth, calcMonth) = 0)
            If hardCopy Is Nothing Then
                ' The pricing is sorted by start, then limit: the last period begun by this month.
                Dim periodStart As Date = pricing.FindLast(Function(x As AutoprovLibs.v2.Structures.LicensePricing) x.CalculationStart < nextMonth).CalculationStart
                ' All tiers that share that start form the month's price table for GetUnitPrice.
                Dim thisMonthPricing As List(Of AutoprovLibs.v2.Structures.LicensePricing) = pricing.FindAll(Function(x As AutoprovLibs.v2.Structures.LicensePricing) x.CalculationStart = periodStart)
                ' MonthCalculation reads last month's rows from the database, so this month's rows
                ' must be saved before the next pass of the loop.
                Dim calculations As List(Of DBGenerics.Calculation) = MonthCalculation(customerItem.Value, schemeItem.Value, calcMonth, thisMonthPricing, licenseKeys)
                DBSaves.SaveCalculations(customerItem.Value, schemeItem.Value, calculations)
                Dim hardCopy2 As New DBGenerics.HardCopy_DATA With {
                    .GUID = HelpersObnorelPublic.Common.NewGUID(32),
                    .CustomerGUID = customerItem.Value,
                    .SchemeGUID = schemeItem.Value,
                    .CalculationMonth = calcMonth,
                    .PDF = DBSaves.GeneratePDF(calcMonth, calculations, customerItem, schemeItem)
                }
                ' On a failed save the rows stay saved but the month gets no tile.
                If DBSaves.SaveHardCopy(customerItem.Value, schemeItem.Value, hardCopy2) Then
                    hcGUID = hardCopy2.GUID
                End If
            Else
                hcGUID = hardCopy.GUID
            End If
            If Not String.IsNullOrEmpty(hcGUID) Then
                ' Tiles arrive in ascending month order, which DrawPDFtIcon needs to group them
                ' into one row per year.
                Rendering.DrawPDFtIcon(tbl_pdfResults, hcGUID, calcMonth.Year, calcMonth.Month,
                                       customerItem.Text, schemeItem.Text, False)
            End If
            calcMonth = nextMonth
        Loop
    End Sub

    ''' <summary>
    ''' Calculates a month from field-based rows with a single unit price, writing changes straight
    ''' to the database as it goes. Carried rows are updated in place or deleted, this month's
    ''' requests insert rows or schedule changes for later months, and the lines for the statement
    ''' are returned.
    ''' </summary>
    <Obsolete>
    Private Function CalculateThisMonth(customerGUID As String,
                                        schemeGUID As String,
                                        thisMonth As Date,
                                        unitPrice As Double) As List(Of Objects.objLicenseRequestCalculation)
        Dim resultLicenseRequestCalculations As New List(Of Objects.objLicenseRequestCalculation)
        Dim thisMonthCalculationsFromLastMonth As New List(Of Objects.objLicenseRequestCalculation)
        Dim thisMonthCalculationUpdates As New List(Of Objects.objLicenseRequestCalculationUpdates)
        Dim thisMonthCalculationCancellations As New List(Of Objects.objLicenseRequestCalculationCancellations)
        Dim thisMonthHistory As New List(Of Objects.objLicenseRequestHistory)

        ' GetData first deletes pending changes due in earlier months, then fills the four lists.
        GetData(customerGUID, schemeGUID, thisMonth, unitPrice, thisMonthCalculationsFromLastMonth, thisMonthCalculationUpdates, thisMonthCalculationCancellations, thisMonthHistory)

        ' For each row carried from last month: a pending cancellation deletes it, a pending
        ' update rewrites it with the new quantity, and otherwise it moves to thisMonth unchanged.
        ' Kept rows bill 30 days.
        For Each calculation As Objects.objLicenseRequestCalculation In thisMonthCalculationsFromLastMonth
            Dim thisMonthCalculationCancellation As Objects.objLicenseRequestCalculationCancellations = thisMonthCalculationCancellations.Find(Function(x As Objects.objLicenseRequestCalculationCancellations) x.InvoiceNumber = calculation.InvoiceNumber And x.CustomerNumber = calculation.CustomerNumber And x.LicenseKey = calculation.LicenseKey)
            Dim thisMonthCalculationUpdate As Objects.objLicenseRequestCalculationUpdates = thisMonthCalculationUpdates.Find(Function(x As Objects.objLicenseRequestCalculationUpdates) x.InvoiceNumber = calculation.InvoiceNumber And x.CustomerNumber = calculation.CustomerNumber And x.LicenseKey = calculation.LicenseKey)
            Dim theGUID As String = calculation.GUID
            Dim invoiceNumber As String = calculation.InvoiceNumber
            Dim customerNumber As String = calculation.CustomerNumber
            Dim licenseKey As String = calculation.LicenseKey
            Dim quantity As Integer = calculation.Quantity
            Dim calculationDays As Integer = 30
            If thisMonthCalculationCancellation IsNot Nothing Then
                Queries.RemoveCalculation(theGUID)
            ElseIf thisMonthCalculationUpdate IsNot Nothing Then
                Queries.UpdateCalculation(theGUID,
                                      unitPrice,
                                      thisMonthCalculationUpdate.Quantity,
                                      calculationDays,
                                      thisMonth)
                resultLicenseRequestCalculations.Add(New Objects.objLicenseRequestCalculation("",
                                                                                              invoiceNumber,
                                                                                              customerNumber,
                                                                                              licenseKey,
                                                                                              unitPrice,
                                                                                              thisMonthCalculationUpdate.Quantity,
                                                                                              calculationDays,
                                                                                              thisMonth))
            Else
                Queries.UpdateCalculation(theGUID,
                                      unitPrice,
                                      quantity,
                                      calculationDays,
                                      thisMonth)
                resultLicenseRequestCalculations.Add(New Objects.objLicenseRequestCalculation("",
                                                                                              invoiceNumber,
                                                                                              customerNumber,
                                                                                              licenseKey,
                                                                                              unitPrice,
                                                                                              quantity,
                                                                                              calculationDays,
                                                                                              thisMonth))
            End If
        Next

        ' This month's requests: AddLicense inserts a pro-rated row, TerminateLicense schedules a
        ' cancellation two months ahead, and ChangeQuantity schedules a decrease two months ahead
        ' or an increase for next month plus a pro-rated row for the added licenses.
        For Each requestHistory As Objects.objLicenseRequestHistory In thisMonthHistory
            Dim thisMonthCalculationCancellation As Objects.objLicenseRequestCalculationCancellations = thisMonthCalculationCancellations.Find(Function(x As Objects.objLicenseRequestCalculationCancellations) x.InvoiceNumber = requestHistory.InvoiceNumber And x.CustomerNumber = requestHistory.CustomerNumber And x.LicenseKey = requestHistory.LicenseKey)
            Dim thisMonthCalculationUpdate As Objects.objLicenseRequestCalculationUpdates = thisMonthCalculationUpdates.Find(Function(x As Objects.objLicenseRequestCalculationUpdates) x.InvoiceNumber = requestHistory.InvoiceNumber And x.CustomerNumber = requestHistory.CustomerNumber And x.LicenseKey = requestHistory.LicenseKey)
            Dim invoiceNumber As String = requestHistory.InvoiceNumber
            Dim customerNumber As String = requestHistory.CustomerNumber
            Dim licenseKey As String = requestHistory.LicenseKey
            Dim quantity As String = requestHistory.Quantity
            If requestHistory.RequestType = HelpersAutoprov.Enums.ServiceRequestType.AddLicense Then
                ' Days from the request day to the end of the month, inclusive: added on day 21 of
                ' a 30-day month gives 30 − 21 + 1 = 10.
                Dim calculationDays As Integer = DateTime.DaysInMonth(requestHistory.CreatedDate.Year,
                                                                      requestHistory.CreatedDate.Month) - requestHistory.CreatedDate.Day + 1
                Queries.SaveCalculation(customerGUID,
                                schemeGUID,
                                invoiceNumber,
                                customerNumber,
                                licenseKey,
                                unitPrice,
                                quantity,
                                calculationDays,
                                thisMonth)
                resultLicenseRequestCalculations.Add(New Objects.objLicenseRequestCalculation("",
                                                                                              invoiceNumber,
                                                                                              customerNumber,
                                                                                              licenseKey,
                                                                                              unitPrice,
                                                                                              quantity,
                                                                                              calculationDays,
                                                                                              thisMonth))

            ElseIf requestHistory.RequestType = HelpersAutoprov.Enums.ServiceRequestType.TerminateLicense Then
                ' Stored under thisMonth plus two; GetData for that month loads it, and the
                ' carried row is then deleted.
                Queries.SaveCalculationCancellation(customerGUID,
                                            schemeGUID,
                                            invoiceNumber,
                                            customerNumber,
                                            licenseKey,
                                            thisMonth.AddMonths(2))
            ElseIf requestHistory.RequestType = HelpersAutoprov.Enums.ServiceRequestType.ChangeQuantity Then
                Dim thisMonthCalculationUpdateFromLastMonthCalculation As Objects.objLicenseRequestCalculation = thisMonthCalculationsFromLastMonth.Find(Function(x As Objects.objLicenseRequestCalculation) x.InvoiceNumber = invoiceNumber And x.CustomerNumber = customerNumber And x.LicenseKey = licenseKey)
                ' Compares with last month's row for the same key: a decrease waits two months, an
                ' increase applies next month.
                If quantity < thisMonthCalculationUpdateFromLastMonthCalculation.Quantity Then
                    Queries.SaveCalculationUpdate(customerGUID,
                                          schemeGUID,
                                          invoiceNumber,
                                          customerNumber,
                                          licenseKey,
                                          requestHistory.Quantity,
                                          thisMonth.AddMonths(2))

                Else
                    Queries.SaveCalculationUpdate(customerGUID,
                                          schemeGUID,
                                          invoiceNumber,
                                          customerNumber,
                                          licenseKey,
                                          requestHistory.Quantity,
                                          thisMonth.AddMonths(1))
                    Dim calculationDays As Integer = DateTime.DaysInMonth(requestHistory.CreatedDate.Year,
                                                                          requestHistory.CreatedDate.Month) - requestHistory.CreatedDate.Day + 1
                    ' Only the added licenses are billed this month: going from 5 to 8 on day 21
                    ' of a 30-day month adds a line of 3 for 10 days.
                    quantity -= thisMonthCalculationUpdateFromLastMonthCalculation.Quantity
                    ' The trailing "*" marks this extra line in the statement.
                    resultLicenseRequestCalculations.Add(New Objects.objLicenseRequestCalculation("",
                                                                                                  invoiceNumber & "*",
                                                                                                  customerNumber & "*",
                                                                                                  licenseKey & "*",
                                                                                                  unitPrice,
                                                                                                  quantity,
                                                                                                  calculationDays,
                                                                                                  thisMonth))
                End If
            End If
        Next
        Return resultLicenseRequestCalculations
    End Function
    ''' <summary>
    ''' Returns the price of the highest tier whose LowerQuantityLimit the quantity reaches,
    ''' stopping at the first tier it doesn't reach, so tiers must be ascending by limit. With tiers
    ''' 1→5, 10→4 and 50→3, quantity 12 gives 4 and 50 gives 3. Quantity 0 stops at once and returns
    ''' the 999999999.99 fallback, as does an empty list.
    ''' </summary>
    Private Function GetUnitPrice(quantity As Integer, thisMonthPricing As List(Of AutoprovLibs.v2.Structures.LicensePricing)) As Double
        Dim rtrnValue As Double = 999999999.99
        For Each pr As AutoprovLibs.v2.Structures.LicensePricing In thisMonthPricing
            If quantity >= pr.LowerQuantityLimit Then
                rtrnValue = pr.UnitPrice
            Else
                Exit For
            End If
        Next
        Return rtrnValue
    End Function
    ''' <summary>
    ''' Builds a month's lines from last month's stored rows and this month's added keys. Carried
    ''' lines take the tier price of their quantity under thisMonthPricing, so a new pricing period
    ''' reprices them. Requests of the two previous months decide whether a carried line ends,
    ''' continues or changes quantity. Terminations and quantity changes made this month leave this
    ''' month's lines alone; they act in later months through this same lookback.
    ''' </summary>
    Private Function MonthCalculation(customerGUID As String,
                                      schemeGUID As String,
                                      calcMonth As Date,
                                      thisMonthPricing As List(Of AutoprovLibs.v2.Structures.LicensePricing),
                                      LicenseKeys As List(Of DBGenerics.LicenseKey)) As List(Of DBGenerics.Calculation)
        Dim rtrnValue As New List(Of DBGenerics.Calculation)
        ' Last month's rows are the only carried-over source; a key with no row last month appears
        ' only if it was added this month.
        Dim calculationsFromLastMonth As List(Of DBGenerics.Calculation) = DBData.GetCalculation(customerGUID, schemeGUID, calcMonth.AddMonths(-1))
        Dim historyThisMonth As List(Of DBGenerics.History) = DBData.GetHistory(customerGUID, schemeGUID, calcMonth)
        ' Lookback windows: month −1 for terminations and quantity changes, month −2 for
        ' terminations only.
        Dim historyMonth_1 As List(Of DBGenerics.History) = DBData.GetHistory(customerGUID, schemeGUID, calcMonth.AddMonths(-1))
        Dim historyMonth_2 As List(Of DBGenerics.History) = DBData.GetHistory(customerGUID, schemeGUID, calcMonth.AddMonths(-2))


        For Each clcFromLstMnth As DBGenerics.Calculation In calculationsFromLastMonth

            ' The history is already filtered by customer and scheme; matching on LicenseKey alone
            ' means a termination under any invoice with that key counts.
            Dim historyTerminateMonth_2 As DBGenerics.History = historyMonth_2.Find(Function(x As DBGenerics.History) x.CustomerGUID = customerGUID And
                                                                                                                  x.SchemeGUID = schemeGUID And
                                                                                                                  x.LicenseKey = clcFromLstMnth.LicenseKey And
                                                                                                                  x.RequestType = HelpersAutoprov.Enums.ServiceRequestType.TerminateLicense)
            Dim historyTerminateMonth_1 As DBGenerics.History = historyMonth_1.Find(Function(x As DBGenerics.History) x.CustomerGUID = customerGUID And
                                                                                                                  x.SchemeGUID = schemeGUID And
                                                                                                                  x.LicenseKey = clcFromLstMnth.LicenseKey And
                                                                                                                  x.RequestType = HelpersAutoprov.Enums.ServiceRequestType.TerminateLicense)
            ' FindLast picks the latest quantity change, because GetHistory returns requests in
            ' order of creation.
            Dim historyRenewalMonth_1 As DBGenerics.History = historyMonth_1.FindLast(Function(x As DBGenerics.History) x.CustomerGUID = customerGUID And
                                                                                                                  x.SchemeGUID = schemeGUID And
                                                                                                                  x.LicenseKey = clcFromLstMnth.LicenseKey And
                                                                                                                  x.RequestType = HelpersAutoprov.Enums.ServiceRequestType.ChangeQuantity)
            ' Looks up the key by key, invoice number and customer number; if none matches, it
            ' falls back to the first row with the same key.
            Dim licenseKey As DBGenerics.LicenseKey = LicenseKeys.Find(Function(x As DBGenerics.LicenseKey) x.LicenseKey = clcFromLstMnth.LicenseKey And x.InvoiceNumber = clcFromLstMnth.InvoiceNumber And x.CustomerNumber = clcFromLstMnth.CustomerNumber)
            If licenseKey Is Nothing Then licenseKey = LicenseKeys.Find(Function(x As DBGenerics.LicenseKey) x.LicenseKey = clcFromLstMnth.LicenseKey)
            ' Year-1899 placeholders, shown as not cancelled by WriteCalculation; billing defaults
            ' to true when no key row is found.
            Dim dteLicensed As Date = New Date(1899, 12, 31)
            Dim dteDeleted As Date = New Date(1899, 12, 31)
            Dim billing As Boolean = True
            If licenseKey IsNot Nothing Then
                dteLicensed = licenseKey.LicenseDate
                dteDeleted = licenseKey.DeletedDate
                billing = licenseKey.Billing
            End If
            ' Tier price of the carried quantity, used by the terminated and unchanged branches.
            Dim unitPrice As Double = GetUnitPrice(clcFromLstMnth.Quantity, thisMonthPricing)
            ' Decision order per carried-over row. A termination two months back drops the row. A
            ' termination last month still bills the full month. A quantity change last month
            ' bills the new quantity from the last such request. Otherwise the row repeats
            ' unchanged. The termination checks come first, so a key that was both terminated and
            ' changed is handled as terminated.
            If historyTerminateMonth_2 IsNot Nothing Then
            ElseIf historyTerminateMonth_1 IsNot Nothing Then
                ' For a termination during month 3, this branch bills the key in full for month 4,
                ' and the empty branch above drops it for month 5, which matches the "billing
                ' until" date of WriteCalculation.
                rtrnValue.Add(New DBGenerics.Calculation With {
                              .InvoiceNumber = clcFromLstMnth.InvoiceNumber,
                              .CustomerNumber = clcFromLstMnth.CustomerNumber,
                              .LicenseKey = clcFromLstMnth.LicenseKey,
                              .UnitPrice = unitPrice,
                              .Quantity = clcFromLstMnth.Quantity,
                              .CalculationDays = 30,
                              .CalculationMonth = calcMonth,
                              .LicenceDate = dteLicensed,
                              .DeletedDate = dteDeleted,
                              .Billing = billing
                              })
            ElseIf historyRenewalMonth_1 IsNot Nothing Then
                ' The new quantity and its tier price apply for the whole month after the change:
                ' going from 5 to 12 during month 3 bills 12 from month 4 at the tier for 12.
                rtrnValue.Add(New DBGenerics.Calculation With {
                    .InvoiceNumber = clcFromLstMnth.InvoiceNumber,
                    .CustomerNumber = clcFromLstMnth.CustomerNumber,
                    .LicenseKey = clcFromLstMnth.LicenseKey,
                    .UnitPrice = GetUnitPrice(historyRenewalMonth_1.Quantity, thisMonthPricing),
                    .Quantity = historyRenewalMonth_1.Quantity,
                    .CalculationDays = 30,
                    .CalculationMonth = calcMonth,
                    .LicenceDate = dteLicensed,
                    .DeletedDate = dteDeleted,
                    .Billing = billing
                              })
            Else
                rtrnValue.Add(New DBGenerics.Calculation With {
                                            .InvoiceNumber = clcFromLstMnth.InvoiceNumber,
                                              .CustomerNumber = clcFromLstMnth.CustomerNumber,
                                              .LicenseKey = clcFromLstMnth.LicenseKey,
                                              .UnitPrice = unitPrice,
                                              .Quantity = clcFromLstMnth.Quantity,
                                              .CalculationDays = 30,
                                              .CalculationMonth = calcMonth,
                                              .LicenceDate = dteLicensed,
                                              .DeletedDate = dteDeleted,
                                              .Billing = billing
                                              })
            End If
        Next

        ' Only AddLicense requests of this month create lines here; other request types are
        ' skipped.
        For Each hst As DBGenerics.History In historyThisMonth
            Dim lickey As DBGenerics.LicenseKey = LicenseKeys.Find(Function(x As DBGenerics.LicenseKey) x.LicenseKey = hst.LicenseKey And x.InvoiceNumber = hst.InvoiceNumber And x.CustomerNumber = hst.CustomerNumber)
            If lickey Is Nothing Then lickey = LicenseKeys.Find(Function(x As DBGenerics.LicenseKey) x.LicenseKey = hst.LicenseKey)
            ' Without a key row, the request date stands in as the license date.
            Dim dteLicensed As Date = hst.CreatedDate
            Dim dteDeleted As Date = New Date(1899, 12, 31)
            Dim billing As Boolean = True
            If lickey IsNot Nothing Then
                dteLicensed = lickey.LicenseDate
                dteDeleted = lickey.DeletedDate
                billing = lickey.Billing
            End If

            ' Tier price of the requested quantity.
            Dim unitPrice As Double = GetUnitPrice(hst.Quantity, thisMonthPricing)
            If hst.RequestType = HelpersAutoprov.Enums.ServiceRequestType.AddLicense Then
                Dim calcFromDate As Date = hst.CreatedDate
                ' Days from the request day to the end of the month, inclusive, capped at 30.
                ' Added on day 10 of a 31-day month gives 22; added on day 1 of a 31-day month
                ' gives 31, capped to 30.
                Dim calcDays As Integer = DateTime.DaysInMonth(calcFromDate.Year,
                                                               hst.CreatedDate.Month) - hst.CreatedDate.Day + 1
                calcDays = Math.Min(calcDays, 30)
                rtrnValue.Add(New DBGenerics.Calculation With {
                              .InvoiceNumber = hst.InvoiceNumber,
                              .CustomerNumber = hst.CustomerNumber,
                              .LicenseKey = hst.LicenseKey,
                              .UnitPrice = unitPrice,
                              .Quantity = hst.Quantity,
                              .CalculationDays = calcDays,
                              .CalculationMonth = calcMonth,
                              .LicenceDate = dteLicensed,
                              .DeletedDate = dteDeleted,
                              .Billing = billing
                              })
            End If
        Next
        Return rtrnValue
    End Function

    ''' <summary>
    ''' Loader for CalculateThisMonth. The ByRef lists must already exist, since rows are added to
    ''' them rather than assigned.
    ''' </summary>
    <Obsolete>
    Private Sub GetData(customerGUID As String,
                        schemeGUID As String,
                        thisMonth As Date,
                        unitPrice As Double,
                        ByRef lastMonthCalculations As List(Of Objects.objLicenseRequestCalculation),
                        ByRef calculationUpdates As List(Of Objects.objLicenseRequestCalculationUpdates),
                        ByRef calculationCancellations As List(Of Objects.objLicenseRequestCalculationCancellations),
                        ByRef thisMonthHistory As List(Of Objects.objLicenseRequestHistory))
        ' The purge runs first, so pending rows of earlier months are gone before this month's are
        ' read.
        Queries.RemoveCalculationUpdatesAndCancellations(customerGUID, schemeGUID, thisMonth)
        ' whereClause selects last month's calculation rows; whereClause2 selects the updates and
        ' cancellations due in thisMonth.
        Dim whereClause As String = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'",
                                      SqlText(customerGUID), SqlText(schemeGUID), HelpersObnorelPublic.Common.MySqlDate(thisMonth.AddMonths(-1), False))


        Dim whereClause2 As String = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'",
                                      SqlText(customerGUID), SqlText(schemeGUID), HelpersObnorelPublic.Common.MySqlDate(thisMonth, False))
        Dim tblCalculation As DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestCalculation, whereClause, "")
        Dim tblCalculationUpdates As DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationUpdates, whereClause2, "")
        Dim tblCalculationCancellations As DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationCancellations, whereClause2, "")
        ' Construct the calculation object
        For Each calculationRow As DataRow In tblCalculation.Rows
            ' Column values go through implicit conversions into the constructor's typed
            ' parameters.
            lastMonthCalculations.Add(New Objects.objLicenseRequestCalculation(calculationRow.Item("GUID"),
                                                                               calculationRow.Item("InvoiceNumber"),
                                                                               calculationRow.Item("CustomerNumber"),
                                                                               calculationRow.Item("LicenseKey"),
                                                                               calculationRow.Item("UnitPrice"),
                                                                               calculationRow.Item("Quantity"),
                                                                               calculationRow.Item("CalculationDays"),
                                                                               calculationRow.Item("CalculationMonth")))
        Next
        For Each calculationRow As DataRow In tblCalculationUpdates.Rows
            calculationUpdates.Add(New Objects.objLicenseRequestCalculationUpdates(calculationRow.Item("InvoiceNumber"),
                                                                                   calculationRow.Item("CustomerNumber"),
                                                                                   calculationRow.Item("LicenseKey"),
                                                                                   calculationRow.Item("Quantity"),
                                                                                   calculationRow.Item("CalculationMonth")))
        Next
        For Each calculationRow As DataRow In tblCalculationCancellations.Rows
            calculationCancellations.Add(New Objects.objLicenseRequestCalculationCancellations(
                                                                                   calculationRow.Item("InvoiceNumber"),
                                                                                   calculationRow.Item("CustomerNumber"),
                                                                                   calculationRow.Item("LicenseKey"),
                                                                                   calculationRow.Item("CalculationMonth")))
        Next
        Dim sbCalculationHistory As New Text.StringBuilder
        sbCalculationHistory.AppendFormat("CustomerGUID='{0}'", SqlText(customerGUID))
        sbCalculationHistory.AppendFormat(" AND SchemeGUID='{0}'", SqlText(schemeGUID))
        ' History from the first moment of thisMonth to one second before the next month, oldest
        ' first.
        sbCalculationHistory.AppendFormat(" AND CreatedDate BETWEEN '{0}' AND '{1}'",
                                          HelpersObnorelPublic.Common.MySqlDate(thisMonth, True),
                                          HelpersObnorelPublic.Common.MySqlDate(thisMonth.AddMonths(1).AddSeconds(-1), True))
        Dim tblHistory As DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(DBTables.requestHistory,
                                                                                  "*", "CreatedDate",
                                                                                  HelpersObnorelPublic.SQL2.OrderBY.Ascending,
                                                                                  sbCalculationHistory.ToString, 0)
        For Each histtoryRow As DataRow In tblHistory.Rows
            thisMonthHistory.Add(New Objects.objLicenseRequestHistory(histtoryRow("InvoiceNumber"),
                                                                      histtoryRow("CustomerNumber"),
                                                                      histtoryRow("LicenseKey"),
                                                                      CDate(histtoryRow("CreatedDate")),
                                                                      histtoryRow("Quantity"),
                                                                      CInt(histtoryRow("RequestType"))))
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Once per request, guarded by _pageInitialized: loads the session variables, redirects to the
    ''' error page when there is no agent, reads the license, derives the show and edit rights,
    ''' checks the page rights, and registers script and styles. Response.Redirect ends the request
    ''' by default, so the lines after it don't run for a missing session.
    ''' </summary>
    Private Sub _initPage()
        If Not _pageInitialized Then
            _pageInitialized = True

            vars = CType(Session("SessionVariables"), SessionVars)
            If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")
            _license = CType(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)

            Dim agent As HelpersObnorelPublic.Structures.Agent = vars.agent
            ' And evaluates both sides; both must be true for the right.
            pRightShow = _license.Licensing.Enabled And HelpersObnorelPublic.PageRights.HasRight(agent, 131)
            pRightEdit = _license.Licensing.Enabled And HelpersObnorelPublic.PageRights.HasRight(agent, 132)
            HelpersObnorelPublic.PageRights.HasPageRights(agent, pRightShow, pRightEdit, "You are not allowed to see this page!", Nothing)
            _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, agent.AgentType)

            ' Registered here, inside the guard, so script and styles are added once per request.
            LoadJS()
            LoadCSS()
        End If
    End Sub

    ''' <summary>
    ''' Besides initializing the page, returns a stored PDF when the URL carries a pdf value, as
    ''' built by DrawPDFtIcon.
    ''' </summary>
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        _initPage()


        Dim pdfGUID As String = Request.QueryString("pdf")
        ' VB string comparison treats a missing value (Nothing) as empty, so only a non-empty pdf
        ' value enters this branch.
        If pdfGUID > "" Then
            ' Keeps only letters, digits, '-' and '_' before the value goes into the quoted
            ' condition.
            pdfGUID = New String(pdfGUID.Where(Function(c As Char) Char.IsLetterOrDigit(c) OrElse c = "-"c OrElse c = "_"c).ToArray())

            ' lite=1 reads the lite PDF table; any other value reads the hardcopy table.
            Dim islite As Boolean = Request.QueryString("lite") = "1"
            Dim tblQuery As String = IIf(islite, DBTables.poll_incoming_calculation_lite_pdf, DBTables.requestCalculationHardcopy)
            Dim customer As String
            Dim fileName As String
            Dim scheme As String
            Dim pdfData() As Byte = HelpersObnorelPublic.SQL2.SELECT_SCALAR_FROM_TABLE(tblQuery, "PDF", String.Format("GUID='{0}'", pdfGUID), GetType(Byte))
            Dim year As String = Request.QueryString("y")
            Dim mnth As String = Request.QueryString("m")
            customer = Request.QueryString("cus")
            scheme = Request.QueryString("sch")
            ' The file name is year_month_customer_scheme.pdf: y=Y, m=3, cus=Big_Co and sch=Main
            ' give Y_3_Big_Co_Main.pdf. Invalid file name characters and spaces become
            ' underscores.
            fileName = RemoveInvalidFileNameChars(String.Format("{0}_{1}_{2}_{3}.pdf", year, mnth, customer, scheme))
            fileName = Replace(fileName, " ", "_")

            ' Sent to the browser as an attachment download.
            HelpersObnorelPublic.HTTP.ResponseBYTE(pdfData, fileName, HelpersObnorelPublic.HTTP.ResponseType.ATTACHMENT, Nothing, False, False)
        End If
    End Sub
    ''' <summary>
    ''' Replaces each character that file names may not contain with '_'.
    ''' </summary>
    Private Shared Function RemoveInvalidFileNameChars(fileName As String) As String
        For Each ch As Char In IO.Path.GetInvalidFileNameChars
            fileName = fileName.Replace(ch, "_"c)
        Next
        Return fileName
    End Function
    ''' <summary>
    ''' Escapes a value for a single-quoted SQL literal by doubling backslashes and then single
    ''' quotes, so a'b\c becomes a''b\\c. Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function


#Region "-- J A V A S C R I P T ------------------------------------------------------------------------------------"

    ''' <summary>
    ''' CSS class that links the delete div from DrawPDFtIcon to the click handler in LoadJS.
    ''' </summary>
    Const pCss_remove As String = "css_licenseCalculation_remove"

    ''' <summary>
    ''' Registers the page script. checkInputs checks the two combo boxes, appendToCosole writes to
    ''' the console div, removeCalculation calls the remove handler, and a ready handler binds the
    ''' delete divs and the lite button.
    ''' </summary>
    Private Sub LoadJS()
        Dim mBreak As String = Environment.NewLine
        Dim js As New Text.StringBuilder
        js.Append(mBreak & "function checkInputs() {")
        ' AppendFormat lines double the script's own braces; plain Append lines keep them single.
        js.AppendFormat(mBreak & "  if ($find('{0}').get_value() == '') {{", cmb_customers.ClientID)
        js.Append(mBreak & "            showInfobox('Select a customer for calculation!', 1, 5000);")
        js.Append(mBreak & "            return false;")
        js.Append(mBreak & "        }")
        js.AppendFormat(mBreak & "  if ($find('{0}').get_value() == '') {{", cmb_schemes.ClientID)
        js.Append(mBreak & "            showInfobox('Select a profile for calculation!', 1, 5000);")
        js.Append(mBreak & "            return false;")
        js.Append(mBreak & "        }")
        ' After a passing check the get button is disabled, so it can't be clicked again while the
        ' postback runs.
        js.AppendFormat(mBreak & "  $('#{0}').prop('disabled', true);", btn_get.ClientID)
        js.Append(mBreak & "        return true;")
        js.Append(mBreak & "}")
        js.Append(mBreak & "function appendToCosole(html, isWarning) {")
        ' Newest messages go on top, warnings in red and others in green.
        js.AppendFormat(mBreak & "  $('#{0}').prepend( $('<div>').html(html).css({{ color:(isWarning)?'red':'green' }}) );", div_licenseCalculation_console.ClientID)
        js.Append(mBreak & "}")


        Dim strSuccess As New Text.StringBuilder
        ' Success callback: a response that parses to 1 fades out and removes the tile's cell;
        ' anything else logs a failure. $month and $year are page-wide variables that the click
        ' handler sets just before the call.
        strSuccess.Append("if (parseInt(data)==1) {")
        strSuccess.Append("    caller.closest('td').fadeOut('slow', function(){")
        strSuccess.Append("            $(this).remove();")
        strSuccess.Append("            appendToCosole('Calculation for month {0}/{1} removed successfuly'.format($month, $year), false);")
        strSuccess.Append("        });")
        strSuccess.Append("} else {")
        strSuccess.Append("    appendToCosole('Could not remove calculation for month {0}/{1}'.format($month, $year), true)")
        strSuccess.Append("}")

        ' Resolved relative to this page's folder.
        Dim strURL As String = ResolveUrl("../../handlers/removeCalculation.ashx")
        Dim strErr As String = "appendToCosole('Handler request error: ' + xhr.statusText, true);"
        ' Sends the guid argument under the key guid.
        Dim strParam As String = "guid:guid"
        js.Append(mBreak & "function removeCalculation(guid, caller) {")
        js.Append(HelpersObnorelPublic.jQuery.jQueryAjax(strURL, 5, strParam, strSuccess.ToString, strErr, ""))
        js.Append(mBreak & "}")

        js.AppendLine()
        js.AppendLine(" $(function(){")

        ' Binds on page ready to the tiles in the rendered page; each postback renders the tiles
        ' again and binds them again.
        js.AppendFormat("   $('.{0}').click(function(){{", pCss_remove)
        js.AppendLine("         $month = $(this).attr('month');")
        js.AppendLine("         $year = $(this).attr('year');")
        js.AppendLine("         removeCalculation($(this).attr('guid'), $(this));")
        js.AppendLine("     });")

        js.AppendLine()
        ' The lite button doesn't post back from the browser: its default action is cancelled and
        ' the browser moves to another page.
        js.AppendFormat("   $('#{0}').click(function(e){{", btn_get_lite.ClientID)
        js.AppendLine("         e.preventDefault();")
        js.AppendLine("         window.location = 'licenseCalculation2023.aspx';")
        js.AppendLine("     });")

        js.Append(mBreak & "});")

        ' Registered as a header block under a fixed key.
        HelpersObnorelPublic.Scripts.RegisterBlockHeader(js.ToString, "js_editor_licensing_licenseCalculation")
    End Sub

#End Region

#Region "-- C S S ----------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Styles for the tile grid; the class names match those set in DrawPDFtIcon.
    ''' </summary>
    Private Sub LoadCSS()
        Dim strCSS As New Text.StringBuilder
        strCSS.Append(".tbl_header {border-collapse:collapse;}")
        strCSS.Append(".tbl_header td {white-space:nowrap; padding-right:16px;}")
        strCSS.Append(".tbl_PdfResults {margin-top:24px; border-collapse:collapse; font: bold 12px tahoma}")
        strCSS.Append(".tbl_PdfResults td .div_month { border:solid 1px gray; width:64px; padding:8px; margin:0px; position:relative; }")
        strCSS.Append(".tbl_PdfResults td .div_month:hover { background:silver; }")
        strCSS.Append(".tbl_PdfResults td .div_month a { width:64px; height:100%; }")

        HelpersObnorelPublic.Styles.RegisterStyleBlock(strCSS, "css_editor_licensing_calculation")
    End Sub

#End Region

End Class
