Imports HelpersObnorelPublic

Partial Public Class Queries2

    ''' <summary>
    ''' Prepares a value for embedding inside a single-quoted SQL literal by doubling each backslash
    ''' and then each single quote, so O'Brien becomes O''Brien and a\b becomes a\\b. A Nothing
    ''' value is returned as it is, and String.Format writes it as an empty string.
    ''' </summary>
    Private Shared Function SqlSafe(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

    Partial Public Class Files

        ''' <summary>
        ''' When removeExisting is False, sameNamedFileRemoved is never assigned and keeps whatever
        ''' the caller passed in. The new row is written in every case, whether or not a delete
        ''' happened.
        ''' </summary>
        Shared Function SaveFile(schemeGUID As String, fileName As String, fileSize As Double, fileDate As Date, fileBytes As Byte(), removeExisting As Boolean, ByRef sameNamedFileRemoved As Boolean) As Boolean
            Dim success As Boolean

            If removeExisting Then
                Dim sqlDel As String = String.Format("DELETE FROM {0} WHERE SchemeGUID='{1}' AND FileName='{2}'", dbTable, SqlSafe(schemeGUID), SqlSafe(fileName))
                ' AndAlso short-circuits, so the DELETE is sent only when FileExists reports a
                ' match. sameNamedFileRemoved is True only when such a row existed and
                ' ExecuteCommand reported success.
                sameNamedFileRemoved = FileExists(schemeGUID, fileName) AndAlso SQL2.ExecuteCommand(sqlDel)
            End If

            Dim theRow As New ArrayList
            theRow.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            theRow.Add(New SQL2.FieldValue("FileName", fileName))
            theRow.Add(New SQL2.FieldValue("FileSize", fileSize))
            theRow.Add(New SQL2.FieldValue("FileDate", fileDate))
            theRow.Add(New SQL2.FieldValue("FileBytes", fileBytes))
            ' CreatedDate records the local time of this save and is independent of the fileDate
            ' argument.
            theRow.Add(New SQL2.FieldValue("CreatedDate", Now))

            success = SQL2.SaveRow(dbTable, theRow, "GUID", "", False)

            Return success
        End Function
    End Class

    Public Class Settings
        ''' <summary>
        ''' Keeps one row per setting. The row is matched on the enum's Integer value, and
        ''' settingName is that member's name from Enum.GetName, which gives Nothing for a value
        ''' that has no named member.
        ''' </summary>
        Shared Function SaveSetting(settingType As AutoprovConsts.Intern.SettingType, settingValue As String, settingData As Byte()) As Boolean
            Dim success As Boolean

            Dim theRow As New ArrayList
            theRow.Add(New SQL2.FieldValue("settingType", CInt(settingType)))
            theRow.Add(New SQL2.FieldValue("settingName", System.Enum.GetName(GetType(AutoprovConsts.Intern.SettingType), settingType)))
            theRow.Add(New SQL2.FieldValue("settingValue", settingValue))
            ' When settingData is Nothing, the column is left out of the written fields rather
            ' than set to null. An existing row therefore keeps its stored blob when only the
            ' value text changes.
            If settingData IsNot Nothing Then
                theRow.Add(New SQL2.FieldValue("settingData", settingData))
            End If
            success = SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.extern_settings), theRow, "settingType", CInt(settingType), False)

            Return success
        End Function

        Shared Function GetSettingValue(settingType As AutoprovConsts.Intern.SettingType) As String
            Dim settingValue As String

            Dim dbSettings As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.extern_settings)

            ' The enum is written as a bare Integer, so this filter needs no quoting or escaping.
            Dim where As String = String.Format("SettingType={0}", CInt(settingType))
            settingValue = SQL2.SELECT_SCALAR_FROM_TABLE(dbSettings, "settingValue", where, GetType(String))

            Return settingValue
        End Function

        ''' <summary>
        ''' Reads the blob that SaveSetting stores for the same SettingType. CType requires the
        ''' scalar to come back as a Byte array or as Nothing.
        ''' </summary>
        Shared Function GetSettingData(settingType As AutoprovConsts.Intern.SettingType) As Byte()
            Dim dbSettings As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.extern_settings)

            Dim where As String = String.Format("SettingType={0}", CInt(settingType))
            Return CType(SQL2.SELECT_SCALAR_FROM_TABLE(dbSettings, "settingData", where, GetType(Byte())), Byte())
        End Function
    End Class

    Public Class Stats
        Public Class Polling
            ''' <summary>
            ''' Counts distinct LICID values per slice of interval seconds over the last periodHours
            ''' hours, adds rows for slices that have no polls, and returns the list in ascending
            ''' slice order. The SQL uses MySQL functions. interval must be positive: zero makes
            ''' AddSeconds throw, and a negative value keeps the fill loop below from ever reaching
            ''' Now.
            ''' </summary>
            Shared Function GetPollStats(schemeGUID As String, periodHours As Integer, interval As Integer) As List(Of AutoprovLibs.v2.Structures.DB.poll_counter)
                Dim db_extern_polls As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.extern_polls)

                Dim sql As New Text.StringBuilder
                sql.Append("SELECT")
                ' RoboTimeStamp is treated as UTC and shifted into the server's global time zone
                ' before UNIX_TIMESTAMP. The result is rounded up to the next multiple of
                ' interval, so with an interval of 300 a poll at 10:02 falls into the 10:05 slice.
                sql.AppendFormat(" CEILING(UNIX_TIMESTAMP(CONVERT_TZ(RoboTimeStamp, '+00:00', @@global.time_zone))/{0})*{0} As TimeSlice,", interval) 'TimeSlice in Seconds since 1970 
                ' DISTINCT makes a license that polls several times in one slice count once.
                sql.Append(" COUNT(DISTINCT(LICID)) AS PollCount")
                sql.AppendFormat(" FROM {0}", db_extern_polls)
                sql.AppendFormat(" WHERE SchemeGUID='{0}'", SqlSafe(schemeGUID))
                ' The lower bound comes from the database server's NOW(), while the fill loop
                ' below uses the application's Now. The two ranges line up only when both clocks
                ' agree.
                sql.AppendFormat(" AND RoboTimeStamp>= DATE_SUB(NOW(), INTERVAL {0} HOUR)", periodHours)
                sql.Append(" GROUP BY TimeSlice")
                sql.Append(" ORDER BY TimeSlice ASC")

                Dim dt As DataTable = SQL2.GetDataTable(sql)  'Poll counter grouped by TimeSlices (Interval seconds) with TimeSlice in Seconds since 1970
                Dim temps = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.poll_counter_temp)(dt)
                Dim results As New List(Of AutoprovLibs.v2.Structures.DB.poll_counter)

                Dim rowtemp As AutoprovLibs.v2.Structures.DB.poll_counter_temp
                For Each rowtemp In temps
                    ' Each slice's seconds are added back onto the epoch start. This gives the
                    ' same values the fill loop produces, so the Find below can match them
                    ' exactly.
                    results.Add(New AutoprovLibs.v2.Structures.DB.poll_counter With {
                                .PollCount = rowtemp.PollCount,
                                .TimeSlice = New Date(1970, 1, 1).AddSeconds(rowtemp.TimeSlice)})
                Next

                ' The empty slices get a zero row: from the first slice end (seconds since 1970) of the period on.
                Dim minDate As Date = New Date(1970, 1, 1).AddSeconds(Math.Ceiling((Now.AddHours(-periodHours) - New Date(1970, 1, 1)).TotalSeconds / interval) * interval)
                ' Continuing the 300-second example with periodHours 1 and Now at 14:22, the start
                ' is 13:22 rounded up to 13:25. Slices 13:25 through 14:20 are checked, and the
                ' loop stops at 14:25 because that is not before Now. A query row for 14:25 can
                ' still be present, but no empty row is added for it.
                Dim theDate As Date = minDate
                Do Until theDate >= Now
                    ' Find compares Date values exactly and scans the whole list for every slice.
                    ' An empty row is added only where no query row has the same slice end.
                    Dim existing = results.Find(Function(x) x.TimeSlice = theDate)
                    If existing Is Nothing Then
                        ' Only TimeSlice is set in this initializer, so the row carries no count
                        ' from the query.
                        results.Add(New AutoprovLibs.v2.Structures.DB.poll_counter With {
                                    .TimeSlice = theDate})
                    End If

                    theDate = theDate.AddSeconds(interval)
                Loop

                ' Sorting is needed because the added empty rows are appended after all the query
                ' rows.
                results = results.OrderBy(Function(x) x.TimeSlice).ToList

                Return results
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Sums the stored PollCount values per slice from dateStart on, then fills and sorts the
    ''' slices the same way GetPollStats does. CURDATE() is today's date without a time part, so in
    ''' the query the range ends at the start of today, while the fill loop runs up to Now.
    ''' </summary>
    Public Class StatsOLD
        Public Class Polling
            ''' <summary>
            ''' The table name is resolved once, when the class's shared fields are first
            ''' initialized.
            ''' </summary>
            Private Shared db_ninja_poll_counter As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter)

            Shared Function GetStats(schemeGUID As String, dateStart As Date, interval As Integer) As List(Of AutoprovLibs.v2.Structures.DB.poll_counter)

                Dim where As New ArrayList
                where.Add(String.Format("CreatedDate BETWEEN '{0}' AND CURDATE()", HelpersObnorelPublic.Common.MySqlDate(dateStart, True)))

                ' A string compares greater than "" only when it has characters. Nothing counts as
                ' equal to "", so either value leaves out the scheme filter and sums over all
                ' schemes.
                If schemeGUID > "" Then
                    where.Add(String.Format("SchemeGUID='{0}'", schemeGUID))
                End If
                ' The date condition is always present, so the WHERE clause is never empty.
                Dim whereStr As String = HelpersObnorelPublic.Common.ArrayToString(where, " AND ")

                Dim sqlSelect As New Text.StringBuilder
                sqlSelect.AppendFormat("SELECT SUM(PollCount) AS PollCount, ROUND((CEILING(UNIX_TIMESTAMP(CreatedDate)/{0})*{0})) As TimeSlice", interval) 'TimeSlice in Seconds since 1970 
                sqlSelect.AppendFormat(" FROM {0}", db_ninja_poll_counter)
                sqlSelect.AppendFormat(" WHERE {0}", whereStr)
                sqlSelect.Append(" GROUP BY TimeSlice")
                Dim dt As DataTable = SQL2.GetDataTable(sqlSelect)  'Poll counter grouped by TimeSlices (Interval seconds) with TimeSlice in Seconds since 1970
                Dim temps = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.poll_counter_temp)(dt)
                Dim results As New List(Of AutoprovLibs.v2.Structures.DB.poll_counter)

                Dim rowtemp As AutoprovLibs.v2.Structures.DB.poll_counter_temp
                For Each rowtemp In temps
                    results.Add(New AutoprovLibs.v2.Structures.DB.poll_counter With {
                                .PollCount = rowtemp.PollCount,
                                .TimeSlice = New Date(1970, 1, 1).AddSeconds(rowtemp.TimeSlice)})
                Next


                ' The empty slices get a zero row: from the first slice end (seconds since 1970) from dateStart on.
                Dim theDate As Date = New Date(1970, 1, 1).AddSeconds(Math.Ceiling((dateStart - New Date(1970, 1, 1)).TotalSeconds / interval) * interval)
                Do Until theDate >= Now
                    Dim existing = results.Find(Function(x) x.TimeSlice = theDate)
                    If existing Is Nothing Then
                        results.Add(New AutoprovLibs.v2.Structures.DB.poll_counter With {
                                    .TimeSlice = theDate})
                    End If

                    theDate = theDate.AddSeconds(interval)
                Loop

                results = results.OrderBy(Function(x) x.TimeSlice).ToList

                Return results
            End Function
        End Class

    End Class

    Partial Public Class Licensing

        ''' <summary>
        ''' These table names are resolved once, when Licensing's shared fields are first
        ''' initialized, and are reused by every query in the class.
        ''' </summary>
        Private Shared pDB_keysLicenseCodes As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_licenseCodes)
        Private Shared pDB_keysLicenseCodesPhoneIDs As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_licenseCodes_phoneIDs)
        Private Shared pDB_syncPhoneIdsDeletes As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.sync_phoneIds_deletes)
        Private Shared pDB_keysLicenseCodesParams As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_licenseCodes_params)
        Private Shared pDB_keysLicenseCodesLogs As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_licenseCodes_logs)
        Private Shared pDB_keysRequestLicenseCalculation As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_request_licenseCalculation)
        Private Shared pDB_keysRequestCustomers As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_request_customers)
        Private Shared pDB_keysRequestHistory As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_request_history)
        Private Shared pDB_keysLicensePricing As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_licensePricing)
        Private Shared pDB_keysLicenseErrorLogs As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_licenseErrorLogs)
        Private Shared pDB_schemes As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.extern_schemes)

        ''' <summary>
        ''' Builds one WHERE list and uses it both to count every matching license into Count and to
        ''' load one page of licenses. It then loads the phone IDs of the keys on that page, the
        ''' logs for those keys and phones, and the termination dates, and finally adds the schemes
        ''' list. The four tables are renamed to the names the caller passes in.
        ''' </summary>
        Shared Function GetLicenseKeys(ByRef Count As Integer, dmLicenseKeys As String, dmPhoneIDs As String, dmLogs As String, dmSchemes As String, filter As Structures.Licensing.Filter) As DataSet
            Dim ds As New DataSet

            ' Dashes are removed before trimming, so "ABCD-EFGH" is searched as "ABCDEFGH". After
            ' that, a key of exactly 20 characters is matched whole and any other length is
            ' matched as a substring.
            filter.LicenseKey = Replace(filter.LicenseKey, "-", "")
            filter.LicenseKey = Trim(filter.LicenseKey)
            Dim where As New ArrayList
            If filter.SchemeGUID > "" Then
                where.Add(String.Format("lic.SchemeGUID='{0}'", SqlSafe(filter.SchemeGUID)))
            End If

            If filter.CustomerNumber > "" Then
                where.Add(String.Format("lic.CustomerNumber LIKE '%{0}%'", SqlSafe(filter.CustomerNumber)))
            End If
            If filter.InvoiceNumber > "" Then
                where.Add(String.Format("lic.InvoiceNumber LIKE '%{0}%'", SqlSafe(filter.InvoiceNumber)))
            End If
            If filter.LicenseKey > "" Then
                If filter.LicenseKey.Length = 20 Then
                    where.Add(String.Format("lic.LicenseKey='{0}'", SqlSafe(filter.LicenseKey)))
                Else
                    where.Add(String.Format("lic.LicenseKey LIKE '%{0}%'", SqlSafe(filter.LicenseKey)))
                End If
            End If

            ' A value of -1 means no filter for TrialKeys or Deleted. Any other value is compared
            ' as an Integer.
            If filter.TrialKeys > -1 Then
                where.Add(String.Format("lic.IsTestKey={0}", CInt(filter.TrialKeys)))
            End If
            If filter.Deleted > -1 Then
                where.Add(String.Format("lic.Deleted={0}", CInt(filter.Deleted)))
            End If
            ' The phone filter also adds the phone table to FROM, through dbTables below, together
            ' with this join condition. A license with several matching phone rows can therefore
            ' appear once per match in both the count and the page.
            If filter.PhoneID > "" Then
                where.Add(String.Format("(lid.PhoneID LIKE '%{0}%' OR lid.MD5 LIKE '%{0}%')", SqlSafe(filter.PhoneID)))
                where.Add("lid.LicenseKey=lic.LicenseKey")
            End If

            Dim dbTable As String = String.Format("{0} AS lic", pDB_keysLicenseCodes)
            Dim dbTable2 As String = String.Format("{0} AS lid", pDB_keysLicenseCodesPhoneIDs)
            Dim dbTable3 As String = String.Format("{0} AS lich", pDB_keysRequestHistory)

            ' Both IIf branches are strings. IsNullOrEmpty agrees with the > "" test above for
            ' Nothing and "", so the join table and its conditions are always added together.
            Dim dbTables = IIf(String.IsNullOrEmpty(filter.PhoneID), dbTable, dbTable & ", " & dbTable2)

            Count = SQL2.SELECT_COUNT_FROM_TABLE(dbTables, HelpersObnorelPublic.Common.ArrayToString(where, " AND "))

            Dim fields As String

            ' DateOfTermination starts as a placeholder column. It is overwritten below only for
            ' keys that have a termination request.
            fields = "lic.*, DATE('1899,12,31') AS DateOfTermination"
            ' The offset argument is PageSize times PageIndex. With PageSize 50 and PageIndex 2,
            ' the value passed is 100.
            Dim dtLicenseKeys As DataTable = SQL2.SELECT_FROM_TABLE(dbTables, fields, "lic.LicenseDate", SQL2.OrderBY.DESC, where, filter.PageSize * filter.PageIndex, filter.PageSize)

            Dim licenses As New ArrayList
            For Each row As DataRow In dtLicenseKeys.Rows
                licenses.Add(row("LicenseKey"))
            Next
            ' A single empty entry keeps the IN list from being written as IN (), which SQL
            ' rejects as a syntax error.
            If licenses.Count = 0 Then
                licenses.Add("")
            End If

            Dim sqlPhones As New Text.StringBuilder
            sqlPhones.AppendFormat("LicenseKey IN ({0})", HelpersObnorelPublic.Common.ArrayToString(licenses, ",", "'", "'"))

            ' The phone filter is applied again here, so only the matching phone rows are returned
            ' rather than every phone of the listed keys.
            If filter.PhoneID > "" Then
                sqlPhones.AppendFormat(" AND (PhoneID LIKE '%{0}%' OR MD5 LIKE '%{0}%')", SqlSafe(filter.PhoneID))
            End If

            Dim dtPhoneIDs = SQL2.SELECT_FROM_TABLE(pDB_keysLicenseCodesPhoneIDs, "*", "CreatedDate", SQL2.OrderBY.DESC, sqlPhones.ToString, 0)

            Dim phoneIDs As New ArrayList
            For Each row As DataRow In dtPhoneIDs.Rows
                phoneIDs.Add(row("PhoneID"))
            Next
            ' This guard has the same purpose as the one for licenses: it keeps the PhoneID IN
            ' list from being empty.
            If phoneIDs.Count = 0 Then
                phoneIDs.Add("")
            End If

            Dim sql3 As New Text.StringBuilder
            ' Logs are limited to both the page's keys and the phone IDs loaded above, so the
            ' phone filter also narrows the logs.
            sql3.AppendFormat("LicenseKey IN ({0})", HelpersObnorelPublic.Common.ArrayToString(licenses, ",", "'", "'"))
            sql3.AppendFormat(" AND PhoneID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(phoneIDs, ",", "'", "'"))

            Dim dtLogs = SQL2.SELECT_FROM_TABLE(pDB_keysLicenseCodesLogs, "*", "CreatedDate", SQL2.OrderBY.DESC, sql3.ToString, 0)

            'NUR Termin-Requests anfügen!
            Dim sql4 As New Text.StringBuilder
            sql4.AppendFormat("LicenseKey IN ({0})", HelpersObnorelPublic.Common.ArrayToString(licenses, ",", "'", "'"))
            sql4.AppendFormat(" AND RequestType={0}", CInt(AutoprovConsts.RequestType.requestTermination))
            ' Requests whose DateOfTermination is in year 1899 or earlier are skipped, so
            ' placeholder dates never overwrite the column.
            sql4.Append(" AND YEAR(DateOfTermination)>1899")

            Dim dtTerminations = SQL2.SELECT_FROM_TABLE(dbTable3, "LicenseKey, DateOfTermination", "", SQL2.OrderBY.None, sql4.ToString, 0)

            ' No order is requested, so when one key has several termination requests, the last
            ' row returned decides the date. Keys that are not on the current page find no
            ' matching row and are skipped.
            For Each terminationRow In dtTerminations.Rows
                Dim rows As DataRow() = dtLicenseKeys.Select(String.Format("LicenseKey='{0}'", terminationRow("LicenseKey")))
                If rows.Count > 0 Then
                    rows(0).Item("DateOfTermination") = terminationRow("DateOfTermination")
                End If
            Next

            ds.Tables.Add(dtLicenseKeys)
            ds.Tables.Add(dtPhoneIDs)
            ds.Tables.Add(dtLogs)
            ' The renames below work by position, so this Add order fixes which caller-supplied
            ' name each table gets.
            ds.Tables.Add(Queries2.Schemes.getSchemesList(True, Nothing))

            ds.Tables(0).TableName = dmLicenseKeys
            ds.Tables(1).TableName = dmPhoneIDs
            ds.Tables(2).TableName = dmLogs
            ds.Tables(3).TableName = dmSchemes

            Return ds
        End Function

        Shared Function GetLicenseKey(licenseGUID As String) As DataRow

            Dim where As String = String.Format("GUID='{0}'", SqlSafe(licenseGUID))
            Dim theRow As DataRow = SQL2.SELECT_ROW_FROM_TABLE(pDB_keysLicenseCodes, where, True)

            Return theRow
        End Function

        ''' <summary>
        ''' Only validUntil is written. The other columns of the license row are left as stored.
        ''' </summary>
        Shared Function SetLicenseValidUntil(theGUID As String, validUntil As Date) As Boolean
            Dim success As Boolean

            Dim theRow As New ArrayList
            theRow.Add(New SQL2.FieldValue("validUntil", validUntil))
            success = SQL2.SaveRow(pDB_keysLicenseCodes, theRow, "GUID", theGUID, False)

            Return success
        End Function

        Shared Function SetLicenseNewValues(theGUID As String, licenseKey As String, licenseCounter As Integer, factor As Double, licenseDate As Date) As Boolean
            Dim success As Boolean
            Dim theRow As New List(Of SQL2.FieldValue)
            theRow.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
            theRow.Add(New SQL2.FieldValue("LicenseCounter", licenseCounter))
            theRow.Add(New SQL2.FieldValue("Factor", factor))
            ' A default Date has year 1, so a caller can pass Nothing to leave the stored
            ' LicenseDate unchanged while still updating the key, counter and factor.
            If licenseDate.Year > 1899 Then
                theRow.Add(New SQL2.FieldValue("LicenseDate", licenseDate))
            End If

            success = SQL2.SaveRow(pDB_keysLicenseCodes, theRow, "GUID", theGUID, False)

            Return success
        End Function

        Shared Function GetLicenseKeyParams(licenseGUID As String) As String

            Dim where As String = String.Format("LicenseCodeGUID='{0}'", SqlSafe(licenseGUID))
            Dim theParams As String = SQL2.SELECT_SCALAR_FROM_TABLE(pDB_keysLicenseCodesParams, "Params", where, GetType(String))

            Return theParams
        End Function

        ''' <summary>
        ''' Updates the existing params row of the license when the lookup finds its GUID. When the
        ''' lookup gives Nothing or an empty string, a new GUID is created and the row is written
        ''' under it.
        ''' </summary>
        Shared Function SaveLicenseParams(licenseCodeGUID As String, params As String) As Boolean
            Dim success As Boolean

            Dim recordGUID As String = SQL2.SELECT_SCALAR_FROM_TABLE(pDB_keysLicenseCodesParams, "GUID", String.Format("LicenseCodeGUID='{0}'", SqlSafe(licenseCodeGUID)), GetType(String))
            If recordGUID = "" Then
                recordGUID = HelpersObnorelPublic.Common.NewGUID(32)
            End If

            Dim theRow As New List(Of SQL2.FieldValue)
            theRow.Add(New SQL2.FieldValue("LicenseCodeGUID", licenseCodeGUID))
            theRow.Add(New SQL2.FieldValue("Params", params))
            success = SQL2.SaveRow(pDB_keysLicenseCodesParams, theRow, "GUID", recordGUID, False)

            Return success
        End Function

        ''' <summary>
        ''' Deletes every params row with this LicenseCodeGUID, not just the first one.
        ''' </summary>
        Shared Function RemoveLicenseParams(licenseCodeGUID As String) As Boolean
            Dim success As Boolean

            success = SQL2.DELETE_FROM_TABLE(pDB_keysLicenseCodesParams, licenseCodeGUID, "LicenseCodeGUID")

            Return success
        End Function


        ''' <summary>
        ''' DISTINCT applies to the whole selected row in SQL, so each scheme and customer pair
        ''' appears once. A pair is kept only when the XML definitions file lists that customer with
        ''' that scheme, and its SchemeDesc is taken from the file. If the file cannot be read or
        ''' parsed, ex is set and an empty list is returned.
        ''' </summary>
        Shared Function GetLicensePricingSchemes(ByRef ex As Exception) As List(Of AutoprovLibs.v2.Structures.LicenseCalculationScheme)
            Dim theTable As DataTable

            Dim sql As New Text.StringBuilder
            sql.Append("SELECT DISTINCT(HIST.SchemeGUID) AS SchemeGUID, HIST.CustomerGUID, CUST.Company AS CustomerDesc")
            sql.AppendFormat(" FROM {0} AS HIST, {1} AS CUST", pDB_keysRequestHistory, pDB_keysRequestCustomers)
            sql.Append(" WHERE HIST.CustomerGUID = CUST.GUID")

            theTable = SQL2.GetDataTable(sql)

            Dim results = New List(Of AutoprovLibs.v2.Structures.LicenseCalculationScheme)
            Dim temps = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.LicenseCalculationScheme)(theTable)

            Dim xmlDataBlob As String, extSchemeDefinition As AutoprovLibs.v2.Structures.ExternSchemesDefinition
            Dim xmlFile = "extern_scheme_definitions.xml"
            Dim filePath = IO.Path.Combine("C:\NinjaAutoprovAppData\", xmlFile)
            xmlDataBlob = HelpersObnorelPublic.InOut.ReadTextData(filePath, ex)

            ' A parse that yields Nothing is reported through ex with a new Exception. It is not
            ' thrown, so callers must check ex even when the call returns normally.
            If ex Is Nothing Then
                extSchemeDefinition = HelpersObnorelPublic.Data.XMLtoGeneric(Of AutoprovLibs.v2.Structures.ExternSchemesDefinition)(xmlDataBlob, "extern_schemes", Nothing)
                If extSchemeDefinition Is Nothing Then
                    ex = New Exception(String.Format("Could not read ""{0}""! Please make sure that the path ""{1}"" is correct and that IIS-Worker-Process has read access on it.", xmlFile, filePath))
                Else
                    Dim scheme As AutoprovLibs.v2.Structures.LicenseCalculationScheme
                    For Each scheme In temps
                        Dim customer As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer = extSchemeDefinition.Customers.Find(Function(x) x.CustomerGUID = scheme.CustomerGUID)
                        If customer IsNot Nothing Then
                            ' The scheme is looked up only in the matched customer's own
                            ' ExternSchemes. A scheme GUID listed under a different customer does
                            ' not count.
                            Dim externScheme As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer.ExternScheme = customer.ExternSchemes.Find(Function(x) x.SchemeGUID = scheme.SchemeGUID)
                            If externScheme IsNot Nothing Then
                                scheme.SchemeDesc = externScheme.Description
                                results.Add(scheme)
                            End If
                        End If
                    Next
                End If
            End If

            ' ThenBy keeps rows grouped by CustomerDesc and orders the schemes within each
            ' customer by SchemeDesc.
            results = results.OrderBy(Function(x) x.CustomerDesc).ThenBy(Function(x) x.SchemeDesc).ToList

            Return results
        End Function

    End Class

End Class
