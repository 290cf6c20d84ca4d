' Runs licensing queries: reads and saves pricing tiers, reads error logs for a license key, and
' builds per-day license usage statistics. Caller strings pass through SqlEscape before they are
' put into SQL filter text. Query results come back as DataTables and are turned into typed lists
' with DataTableToList, or are bundled into a DataSet. GetLicenseStats pads its query result so
' that each requested scheme has an entry for every day it loops over, and then sorts the list by
' day.
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text

Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports HelpersObnorelPublic

Partial Public Class Queries2

    Partial Public Class Licensing

        ''' <summary>
        ''' Find license calculation pricing structures by customer GUID and scheme GUID
        ''' </summary>
        ''' <param name="customerGUID"></param>
        ''' <param name="schemeGUID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetLicensePricing(ByVal customerGUID As String, ByVal schemeGUID As String) As List(Of AutoprovLibs.v2.Structures.LicensePricing)

            Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(pDB_keysLicensePricing, String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}'", SqlEscape(customerGUID), SqlEscape(schemeGUID)), "")
            Dim items As List(Of AutoprovLibs.v2.Structures.LicensePricing) = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.LicensePricing)(dt)
            ' Sorting happens in memory, first by start date and then by lower quantity limit.
            ' Tiers that share a start date therefore come out in rising quantity order, for
            ' example 1, 10, 100.
            items = items.OrderBy(Function(x) x.CalculationStart).ThenBy(Function(x) x.LowerQuantityLimit).ToList()
            Return items

        End Function

        ''' <summary>
        ''' Saves or updates pricing structure
        ''' </summary>
        ''' <param name="theGUID"></param>
        ''' <param name="customerGUID"></param>
        ''' <param name="schemeGUID"></param>
        ''' <param name="schemeDesc"></param>
        ''' <param name="calculationStart"></param>
        ''' <param name="lowerQuantityLimit"></param>
        ''' <param name="unitPrice"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SaveLicensePricing(ByVal theGUID As String, ByVal customerGUID As String, ByVal schemeGUID As String, ByVal schemeDesc As String, ByVal calculationStart As Date, ByVal lowerQuantityLimit As Integer, ByVal unitPrice As Double) As Boolean

            Dim lValues As New ArrayList

            lValues.Add(New SQL2.FieldValue("GUID", theGUID))
            lValues.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
            lValues.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            lValues.Add(New SQL2.FieldValue("SchemeDesc", schemeDesc))
            lValues.Add(New SQL2.FieldValue("CalculationStart", calculationStart))
            lValues.Add(New SQL2.FieldValue("UnitPrice", unitPrice))
            lValues.Add(New SQL2.FieldValue("LowerQuantityLimit", lowerQuantityLimit))

            ' The row is matched on the GUID column using theGUID, and the same value is also
            ' written into the GUID field.
            Return SQL2.SaveRow(pDB_keysLicensePricing, lValues, "GUID", theGUID, False)

        End Function

        ''' <summary>
        ''' Returns the error logs by license key and latest schemes list in a DataSet
        ''' </summary>
        ''' <param name="LicenseKey"></param>
        ''' <param name="dmErrorLogs"></param>
        ''' <param name="dmSchemes"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetErrorLogs(ByVal LicenseKey As String, ByVal dmErrorLogs As String, ByVal dmSchemes As String) As DataSet

            Dim clause As String = String.Format("LicenseKey='{0}'", SqlEscape(LicenseKey))
            ' Logs are filtered by the escaped license key and returned newest first by
            ' CreatedDate.
            Dim dtLogs As DataTable = SQL2.SELECT_FROM_TABLE(pDB_keysLicenseErrorLogs, "*", "CreatedDate", SQL2.OrderBY.DESC, clause, 0)
            Dim dtSchemes As DataTable = Schemes.getSchemesList(True, Nothing)

            Dim ds As New DataSet
            ' The caller chooses the table names so that consumers can look up each table by name.
            ' The two names must differ, because DataSet.Tables.Add throws on a duplicate table
            ' name.
            dtLogs.TableName = dmErrorLogs
            dtSchemes.TableName = dmSchemes

            ds.Tables.Add(dtLogs)
            ds.Tables.Add(dtSchemes)

            Return ds

        End Function

        Private Shared Function SqlEscape(ByVal value As String) As String
            ' Nothing is returned unchanged. Other values have backslashes and single quotes
            ' doubled, so O'Brien becomes O''Brien, ready to sit between single quotes.
            If value Is Nothing Then Return Nothing
            Return value.Replace("\", "\\").Replace("'", "''")
        End Function

        Public Class Stats

            ''' <summary>
            ''' Return the brands only where scheme keys were assigned to.
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function GetSchemes() As List(Of Structures.Schemes.Scheme)

                ' prepare query
                Dim sqlFrom As String = String.Format("{0} AS sch, {1} as lic", pDB_schemes, pDB_keysLicenseCodes)
                ' The implicit join keeps only brand schemes that have at least one license code
                ' row, with one row per scheme GUID.
                Dim sqlFields As String = "DISTINCT(lic.SchemeGUID), sch.Description"
                Dim sqlWhere As String = "sch.GUID=lic.SchemeGUID AND sch.IsBrand=1"

                Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(sqlFrom, sqlFields, "Description", SQL2.OrderBY.ASC, sqlWhere, 0)
                Dim items As List(Of Structures.Schemes.Scheme) = HelpersObnorelPublic.Data.DataTableToList(Of Structures.Schemes.Scheme)(dt)

                Return items

            End Function

            ''' <summary>
            ''' Gets the scheme key statistics of selected schemes
            ''' </summary>
            ''' <param name="schemes">The scheme GUID list</param>
            ''' <param name="dateStart">Start date</param>
            ''' <param name="dateEnd">End date</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function GetLicenseStats(ByVal schemes As ArrayList, ByVal dateStart As Date, ByVal dateEnd As Date) As List(Of Structures.HandlerResponse.LicenseStats)

                ' An empty list gets one empty string so that the IN clause below stays valid SQL.
                ' This changes the caller's list, and the padding loop then adds zero-count
                ' entries for that empty GUID.
                If schemes.Count = 0 Then
                    schemes.Add("")
                End If

                Dim sqlSchemes As New ArrayList
                For Each s In schemes
                    sqlSchemes.Add(SqlEscape(CStr(s)))
                Next

                Dim sql As New Text.StringBuilder
                sql.Append("SELECT DISTINCT DATE(lic.LicenseDate) AS LicenseDay, CAST(SUM(lic.LicenseCounter) AS UNSIGNED) AS LicenseCounter, lic.SchemeGUID, sch.Description AS SchemeDescription")
                sql.AppendFormat(" FROM {0} AS lic, {1} AS sch", pDB_keysLicenseCodes, pDB_schemes)
                sql.Append(" WHERE lic.SchemeGUID= sch.GUID")
                ' Each GUID in the IN list has been escaped first, because the values are placed
                ' straight into the SQL text.
                sql.AppendFormat(" AND lic.SchemeGUID IN ({0})", Common.ArrayToString(sqlSchemes, ",", "'", "'"))
                sql.AppendFormat(" AND lic.LicenseDate BETWEEN '{0}' AND '{1}'", Common.MySqlDate(dateStart, True), Common.MySqlDate(dateEnd, True))
                ' Counts are summed per day and scheme, and the sum is cast to UNSIGNED so that it
                ' maps to an integer field.
                sql.Append(" GROUP BY LicenseDay, SchemeGUID")
                sql.Append(" ORDER BY LicenseDay ASC;")

                Dim dt As DataTable = SQL2.GetDataTable(sql)
                Dim items As List(Of Structures.HandlerResponse.LicenseStats) = HelpersObnorelPublic.Data.DataTableToList(Of Structures.HandlerResponse.LicenseStats)(dt)

                ' fill the empty spaces
                Dim dummy As Structures.HandlerResponse.LicenseStats

                For Each scheme In schemes

                    Dim d As Date = dateStart
                    ' The loop stops before dateEnd, although the SQL BETWEEN includes it. With a
                    ' start of 1 Jan and an end of 3 Jan, only 1 Jan and 2 Jan are padded, so 3
                    ' Jan appears only if it has data.
                    While d < dateEnd

                        ' The comparison uses exact Date equality. Padding lines up with queried
                        ' days only when dateStart has no time of day, since DATE() yields
                        ' midnight values. Each lookup scans the whole list.
                        If items.Find(Function(x) x.SchemeGUID = scheme And x.LicenseDay = d) Is Nothing Then
                            dummy = New Structures.HandlerResponse.LicenseStats With {.SchemeGUID = scheme, .LicenseDay = d}
                            items.Add(dummy)
                        End If

                        d = d.AddDays(1)
                    End While

                Next

                ' sort items
                items.Sort(Function(x, y) x.LicenseDay.CompareTo(y.LicenseDay))

                ' Items are sorted by day only, and List.Sort is not stable, so entries for
                ' different schemes on the same day have no fixed order.
                Return items

            End Function

        End Class

    End Class

End Class
