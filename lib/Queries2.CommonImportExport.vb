Imports System.Web
Imports Telerik.Web.UI
Imports System.Text

Partial Public Class Queries2

#Region "Common"
    ''' <summary>
    ''' Table helpers keyed by AutoprovConsts.dbTables. Each maps the enum member to a table name
    ''' through HelpersAutoprov.DB.GetTableName, then calls SQL2.
    ''' </summary>
    Public Class Common
        Inherits HelpersObnorelPublic.Common

        ''' <summary>
        ''' Sets three shared SQL2 properties: the write flag, the log table and the caller name.
        ''' They are set on the type, so they stay in force for later SQL2 calls until the next call
        ''' here changes them.
        ''' </summary>
        Friend Shared Sub SetDbLog(ByVal callerFunction As String)
            HelpersObnorelPublic.SQL2.WriteDbLogs = Consts.ConfigManager.WRITE_DB_LOGS 'writing DB logs by default
            HelpersObnorelPublic.SQL2.DbLogsTableName = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.logs_DB)
            HelpersObnorelPublic.SQL2.CallerFunction = callerFunction
        End Sub

        ''' <summary>
        ''' AppendAlphaIndexSearch uses the member names verbatim as column names, so renaming a
        ''' member changes the SQL column it searches.
        ''' </summary>
        Enum alphaIndexSearchFields
            LoginName
            Description
            username
        End Enum

#Region "Helper functions"
        ''' <summary>
        ''' Builds a WHERE fragment for an alphabetical index. For example, "B" on LoginName gives
        ''' LoginName LIKE 'B%', and "0" gives ten LIKE '0%' ... '9%' tests joined by OR, for values
        ''' starting with any digit. An empty value or one longer than one character gives an empty
        ''' string.
        ''' </summary>
        Friend Shared Function AppendAlphaIndexSearch(ByVal alphaIndex As String, ByVal searchField As alphaIndexSearchFields, ByVal prependAND As Boolean) As String
            Dim sb As New System.Text.StringBuilder
            Dim fieldName As String = System.Enum.GetName(GetType(alphaIndexSearchFields), searchField)
            ' Any non-empty string sorts after "", so this is a non-empty test; Nothing compares
            ' as "" here.
            If alphaIndex > "" Then
                If alphaIndex = "0" Then
                    sb.Append("(")
                    Dim pArray As New ArrayList
                    For cnt As Int32 = 0 To 9
                        pArray.Add(String.Format("{0} LIKE '{1}%'", fieldName, cnt))
                    Next
                    sb.AppendFormat(HelpersObnorelPublic.Common.ArrayToString(pArray, " OR "))
                    sb.Append(")")
                ElseIf alphaIndex.Length = 1 Then
                    sb.AppendFormat("{0} LIKE '{1}%'", fieldName, alphaIndex)
                End If
            End If
            ' AND is prefixed only when a condition was built, so callers can append the result
            ' whether or not a filter applies.
            If prependAND AndAlso sb.Length > 0 Then sb.Insert(0, " AND ")
            Return sb.ToString
        End Function
#End Region

        ''' <summary>
        ''' Updates one field of the row whose GUID is theGUID. When IsSuperAdmin (in any letter
        ''' case) is set to 1 on agents_prv, Rights is emptied in the same save.
        ''' </summary>
        Public Shared Function SetSingleValue(ByVal dbTable As AutoprovConsts.dbTables, ByVal theGUID As String, ByVal field As String, ByVal value As Object) As Boolean
            Dim pList As New ArrayList
            pList.Add(New HelpersObnorelPublic.SQL2.FieldValue(field, value))
            ' value is Object, so value = 1 is a late-bound comparison. The string "1" also
            ' matches under VB conversion, and the field name is compared in lower case.
            If dbTable = AutoprovConsts.dbTables.agents_prv AndAlso field.ToLower = "issuperadmin" AndAlso value = 1 Then
                pList.Add(New HelpersObnorelPublic.SQL2.FieldValue("Rights", ""))
            End If
            Return HelpersObnorelPublic.SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(dbTable), pList, "GUID", theGUID, False)
        End Function

        ''' <summary>
        ''' Sets Deleted=1 and leaves the row in place; SetAsRestored undoes it. ExportData and
        ''' ExportSchemes select only Deleted=0, so these rows stay out of exports.
        ''' </summary>
        Public Shared Function SetAsDeleted(ByVal table As AutoprovConsts.dbTables, ByVal GUID As String, Optional ByVal GUIDField As String = "GUID") As Boolean
            Dim pList As New ArrayList
            pList.Add(New HelpersObnorelPublic.SQL2.FieldValue("Deleted", 1))
            Return HelpersObnorelPublic.SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(table), pList, GUIDField, GUID, False)
        End Function

        ''' <summary>
        ''' Sets Deleted back to 0 on the rows matched by GUIDField. A row already removed by
        ''' DELETE_FROM_TABLE or CLEAR_TABLE cannot come back this way.
        ''' </summary>
        Public Shared Function SetAsRestored(ByVal table As AutoprovConsts.dbTables, ByVal GUID As String, Optional ByVal GUIDField As String = "GUID") As Boolean
            Dim pList As New ArrayList
            pList.Add(New HelpersObnorelPublic.SQL2.FieldValue("Deleted", 0))
            Return HelpersObnorelPublic.SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(table), pList, GUIDField, GUID, False)
        End Function

        ''' <summary>
        ''' Removes the row, unlike SetAsDeleted. SetDbLog runs first so the SQL2 log settings carry
        ''' CallerFunction when the delete runs.
        ''' </summary>
        Public Shared Function DELETE_FROM_TABLE(ByVal CallerFunction As String, ByVal table As AutoprovConsts.dbTables, ByVal GUID As String, Optional ByVal GUIDField As String = "GUID") As Boolean
            SetDbLog(CallerFunction)
            Return HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE(HelpersAutoprov.DB.GetTableName(table), GUID, GUIDField)
        End Function

        ''' <summary>
        ''' Empties the table through SQL2.CLEAR_TABLE after the log settings are set for
        ''' CallerFunction.
        ''' </summary>
        Public Shared Function CLEAR_TABLE(ByVal CallerFunction As String, ByVal table As AutoprovConsts.dbTables) As Boolean
            SetDbLog(CallerFunction)
            Return HelpersObnorelPublic.SQL2.CLEAR_TABLE(HelpersAutoprov.DB.GetTableName(table))
        End Function

        ''' <summary>
        ''' Reads the single row matched by guidField = guidValue; the result for no match is
        ''' whatever SELECT_ROW_FROM_TABLE returns.
        ''' </summary>
        Public Shared Function GetDataRow(ByVal table As AutoprovConsts.dbTables, ByVal guidValue As String, Optional ByVal guidField As String = "GUID") As System.Data.DataRow
            Return HelpersObnorelPublic.SQL2.SELECT_ROW_FROM_TABLE(HelpersAutoprov.DB.GetTableName(table), guidValue, guidField, "")
        End Function

#Region "Backup related"

        ''' <summary>
        ''' Duplicate check: it counts rows other than dataRowGUID whose field equals fieldValue and
        ''' returns True when there are any. An empty dataRowGUID, as ImportData passes, checks
        ''' against every row with a non-empty GUID.
        ''' </summary>
        Public Shared Function ExistingValue(ByVal dataRowGUID As String, ByVal dbTable As AutoprovConsts.dbTables, ByVal fieldName As String, ByVal fieldValue As String, ByVal fieldType As Type) As Boolean
            Dim sb As New System.Text.StringBuilder
            Dim tableName As String = HelpersAutoprov.DB.GetTableName(dbTable)
            sb.AppendFormat("SELECT COUNT(*) FROM {0}", tableName)
            ' Single quotes are doubled so the value stays one SQL literal, e.g. it's becomes
            ' 'it''s'.
            sb.AppendFormat(" WHERE GUID<>'{0}'", Replace(dataRowGUID, "'", "''"))
            ' The type is matched by name, so any type whose name contains "string" takes the
            ' quoted branch.
            If fieldType.Name.ToLower.IndexOf("string") > -1 Then
                sb.AppendFormat(" AND {0}='{1}'", fieldName, Replace(fieldValue, "'", "''"))
            ElseIf IsNumeric(fieldValue) Then
                ' CInt rounds, so "2.5" gives 2 under banker's rounding. Numeric text beyond the
                ' Int32 range throws OverflowException.
                sb.AppendFormat(" AND {0}={1}", fieldName, CInt(fieldValue))
            Else
                ' Non-numeric text for a non-string type is still compared as a quoted literal.
                sb.AppendFormat(" AND {0}='{1}'", fieldName, Replace(fieldValue, "'", "''"))
            End If
            Return HelpersObnorelPublic.SQL2.GetScalar(sb.ToString) > 0
        End Function

        ''' <summary>
        ''' Two-field variant: a row counts only when both fields match, for example name='x' AND
        ''' port=5060, excluding dataRowGUID.
        ''' </summary>
        Public Shared Function ExistingValue(ByVal dataRowGUID As String, ByVal dbTable As AutoprovConsts.dbTables, ByVal fieldName1 As String, ByVal fieldValue1 As String, ByVal fieldType1 As Type, ByVal fieldName2 As String, ByVal fieldValue2 As String, ByVal fieldType2 As Type) As Boolean
            Dim sb As New System.Text.StringBuilder
            Dim tableName As String = HelpersAutoprov.DB.GetTableName(dbTable)
            sb.AppendFormat("SELECT COUNT(*) FROM {0}", tableName)
            sb.AppendFormat(" WHERE GUID<>'{0}'", Replace(dataRowGUID, "'", "''"))
            ' Only the exact Int32 type is compared unquoted; other numeric types are quoted. CInt
            ' throws InvalidCastException when the text is not numeric.
            If fieldType1 Is GetType(Int32) Then
                sb.AppendFormat(" AND {0}={1}", fieldName1, CInt(fieldValue1))
            Else
                sb.AppendFormat(" AND {0}='{1}'", fieldName1, Replace(fieldValue1, "'", "''"))
            End If

            If fieldType2 Is GetType(Int32) Then
                sb.AppendFormat(" AND {0}={1}", fieldName2, CInt(fieldValue2))
            Else
                sb.AppendFormat(" AND {0}='{1}'", fieldName2, Replace(fieldValue2, "'", "''"))
            End If
            Return HelpersObnorelPublic.SQL2.GetScalar(sb.ToString) > 0
        End Function


#End Region

    End Class
#End Region

#Region "Import/Export"
    ''' <summary>
    ''' Backup packages: a DataSet of whole tables serialized with a password through
    ''' HelpersObnorelPublic.Data, and the import that restores one.
    ''' </summary>
    Public Class ImportExport

        ''' <summary>
        ''' The exportable list wins when it is non-empty. Otherwise every dbTables member not in
        ''' notExportableTables is taken. When both are empty or Nothing, the DataSet has no tables.
        ''' </summary>
        Public Shared Function ExportDatabase(ByVal exportableTables() As AutoprovConsts.dbTables, ByVal notExportableTables() As AutoprovConsts.dbTables) As Byte()
            Dim DS As New System.Data.DataSet
            Dim dbTables As New ArrayList

            If exportableTables IsNot Nothing AndAlso exportableTables.Length > 0 Then
                For Each dbTable As AutoprovConsts.dbTables In exportableTables
                    dbTables.Add(System.Enum.GetName(GetType(AutoprovConsts.dbTables), dbTable))
                Next
            ElseIf notExportableTables IsNot Nothing AndAlso notExportableTables.Length > 0 Then
                ' GetValues lists the members in value order. A member found by Array.IndexOf,
                ' which uses value equality, is skipped.
                For Each dbTable As AutoprovConsts.dbTables In System.Enum.GetValues(GetType(AutoprovConsts.dbTables))
                    If System.Array.IndexOf(notExportableTables, dbTable) < 0 Then
                        dbTables.Add(System.Enum.GetName(GetType(AutoprovConsts.dbTables), dbTable))
                    End If
                Next dbTable
            End If

            For Each tName As String In dbTables
                Dim DT As DataTable = Nothing
                Try
                    ' Tables are read whole under their enum member names, without GetTableName.
                    ' Each is renamed to that name, because ImportData uses TableName as the
                    ' target table.
                    DT = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(tName, "", "")
                    DS.Tables.Add(DT)
                    DS.Tables(DS.Tables.Count - 1).TableName = tName
                Catch
                    Throw
                End Try
            Next

            ' ImportData must deserialize with the same flag and password string.
            Return HelpersObnorelPublic.Data.SerializeDataset(DS, True, "PACKAGE_PASSWORD_PLACEHOLDER")
        End Function

        ' ---------------------------------------------------------------------- 
        ' Import the content of a backup deserialized DataSet
        ' ---------------------------------------------------------------------- 
        Public Shared Function ImportData(ByVal dataBuff As Byte(), _
                                           ByVal clearBeforeImport As Boolean, _
                                           ByRef cntTables As Int32, ByRef cntTablesCleared As Int32, ByRef cntRows As Int32, ByRef errors As Int32, _
                                           ByRef agentsImported As Boolean, ByRef schemesImported As Boolean) As Boolean
            ' The ByRef counters are reset so they report only this call. The method returns True
            ' whenever it returns, so these counts are its real result.
            cntTables = 0
            cntTablesCleared = 0
            cntRows = 0
            errors = 0
            agentsImported = False
            schemesImported = False
            ' Log settings are set once, for every clear and delete below.
            Common.SetDbLog("Queries.ImportExport.ImportData()")

            ' Uses the same flag and password as the export methods. A Nothing result skips the
            ' import, and all counts stay at zero.
            Dim DS As System.Data.DataSet = HelpersObnorelPublic.Data.DeserializeDataset(dataBuff, True, "PACKAGE_PASSWORD_PLACEHOLDER")
            If DS IsNot Nothing Then

                For Each dataTable As DataTable In DS.Tables
                    ' For each table get current columns
                    Dim tableName As String = dataTable.TableName
                    Dim dtColumns As DataColumnCollection = dataTable.Columns
                    ' The first column is taken as the key of every table, so exports must put the
                    ' key first. Its type decides below whether key values are quoted.
                    Dim guidField As String = dtColumns(0).ColumnName '"GUID"
                    Dim dbGuidType As Type = dtColumns(0).DataType

                    Dim deletedGUIDs As New ArrayList

                    ' With clearBeforeImport the table is emptied first and the per-row deletes
                    ' are skipped. A failed clear is simply not counted.
                    If clearBeforeImport Then
                        If HelpersObnorelPublic.SQL2.CLEAR_TABLE(tableName) Then
                            cntTablesCleared += 1
                        End If
                    End If

                    ' A zero-row select gives the live table's columns. Backup columns the
                    ' database lacks are dropped, so a backup with extra or missing columns still
                    ' imports the shared ones.
                    Dim dbColumns As DataColumnCollection = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE_LIMIT_0(tableName).Columns

                    Dim RowsToSave As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))
                    For Each dataRow As DataRow In dataTable.Rows
                        Dim tblFields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                        For Each dtColumn As DataColumn In dtColumns
                            Dim colname As String = dtColumn.ColumnName
                            If dbColumns.Contains(colname) Then
                                Dim colValue As Object = dataRow(colname)
                                ' Without clearing, an existing row with the same key is deleted
                                ' so the backup's row replaces it. For example, key 42 in an Int32
                                ' column gives GUID=42, and a string key gives GUID='abc'.
                                If Not clearBeforeImport AndAlso dtColumn.Ordinal = 0 Then
                                    'delete the row before inserting the new value
                                    Dim wf As String = CStr(IIf(dbGuidType Is GetType(Int32), "{0}={1}", "{0}='{1}'"))
                                    Dim whereString As String = String.Format(wf, colname, colValue)
                                    If HelpersObnorelPublic.SQL2.SELECT_COUNT_FROM_TABLE(tableName, whereString) > 0 Then
                                        HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE(tableName, colValue, colname)
                                    End If
                                End If

                                ' A PhoneID already held by any scheme row is swapped for a new
                                ' NewGUID(32) value, so the saved row does not repeat it. And
                                ' evaluates both sides here.
                                If tableName = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.schemes) And colname.ToLower = "phoneid" Then
                                    If Common.ExistingValue("", AutoprovConsts.dbTables.schemes, colname, colValue, GetType(System.String)) Then
                                        ' replace PhoneID temporarily with a temporary value
                                        colValue = HelpersObnorelPublic.Common.NewGUID(32)
                                    End If
                                End If

                                ' A column named robotimestamp, in any letter case, is left out of
                                ' the saved fields.
                                If colname.ToLower <> "robotimestamp" Then
                                    tblFields.Add(New HelpersObnorelPublic.SQL2.FieldValue(colname, colValue))
                                End If
                            End If
                        Next
                        ' A table's rows are gathered for one SaveMultiRows call instead of one
                        ' save per row.
                        RowsToSave.Add(tblFields)
                    Next

                    Try
                        If RowsToSave.Count > 0 Then
                            Dim rowsSaved As Int32 = 0
                            ' Only a True result counts the table and adds the rowsSaved that
                            ' SaveMultiRows returns by reference.
                            If HelpersObnorelPublic.SQL2.SaveMultiRows(tableName, RowsToSave, guidField, dbGuidType, True, rowsSaved) Then

                                cntTables += 1
                                cntRows += rowsSaved

                                ' These ByRef flags let the caller know that agents or schemes
                                ' were replaced.
                                If tableName = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.agents_prv) Then
                                    agentsImported = True
                                ElseIf tableName = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.schemes) Then
                                    schemesImported = True
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' A failure is logged with the table name and counted, and the loop moves
                        ' on to the next table.
                        errors += 1
                        HelpersAutoprov.Log.WriteLog("ImportDatabase", String.Format("Table: {0}, Exception: {1}", tableName, ex.Message))
                    End Try

                Next

                DS.Dispose()
                DS = Nothing
            End If
            Return True
        End Function

        ''' <summary>
        ''' Appends the table read with condition and names it after the real table. A table of that
        ''' name must not already be in DS, or DataSet raises DuplicateNameException.
        ''' </summary>
        Private Shared Sub ExportDT(ByRef DS As System.Data.DataSet, ByVal dbTable As AutoprovConsts.dbTables, ByVal condition As String)
            Dim tName As String = HelpersAutoprov.DB.GetTableName(dbTable)
            DS.Tables.Add(HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(tName, condition, ""))
            DS.Tables(DS.Tables.Count - 1).TableName = tName
        End Sub

        ''' <summary>
        ''' Administrators (not deleted) and all groups are always exported; agents, messages,
        ''' params_error and schemes are exported on request. The DataSet name is set to the
        ''' WholeDatabase name only when schemes are included.
        ''' </summary>
        Public Shared Function ExportData(ByVal doExportAgents As Boolean, ByVal doExportSchemes As Boolean, ByVal doExportParamsError As Boolean, ByVal doExportMessages As Boolean) As Byte()
            Dim DS As System.Data.DataSet = New System.Data.DataSet

            'administrators, groups
            ExportDT(DS, AutoprovConsts.dbTables.administrators, "Deleted=0")
            ExportDT(DS, AutoprovConsts.dbTables.groups, "")

            'agents
            If doExportAgents Then
                ExportDT(DS, AutoprovConsts.dbTables.agents_prv, "Deleted=0")
            End If

            'messages
            If doExportMessages Then
                ExportDT(DS, AutoprovConsts.dbTables.messages_prv, "Deleted=0")
            End If

            'params_error
            If doExportParamsError Then
                ' Only params_error rows with paramsType 1 are exported here. ExportSchemes merges
                ' scheme-linked rows into the same table.
                ExportDT(DS, AutoprovConsts.dbTables.params_error, String.Format("Deleted=0 AND paramsType={0}", 1))
            End If


            If doExportSchemes Then
                ExportSchemes(DS, "")
                DS.DataSetName = System.Enum.GetName(GetType(Consts.ImportExport.ExportType), Consts.ImportExport.ExportType.WholeDatabase)
            End If

            Return HelpersObnorelPublic.Data.SerializeDataset(DS, True, "PACKAGE_PASSWORD_PLACEHOLDER")
        End Function

        ''' <summary>
        ''' Exports the non-deleted schemes, or only the one with schemeGUID, with their dependants.
        ''' These are params_error and three message tables by schemeGUID, then trapsSent rows whose
        ''' AccountGUID is a messages_ts GUID. A Nothing DS is created and passed back ByRef.
        ''' </summary>
        Public Shared Sub ExportSchemes(ByRef DS As DataSet, ByVal schemeGUID As String)
            If DS Is Nothing Then DS = New DataSet
            Dim whereString As String
            Dim pArray As ArrayList

            Dim tName As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.schemes)
            ' IIf evaluates both branches and returns Object. For example, schemeGUID abc gives
            ' Deleted=0 AND GUID='abc'.
            whereString = "Deleted=0" & IIf(schemeGUID = "", "", String.Format(" AND GUID='{0}'", Replace(schemeGUID, "'", "''")))
            Dim DT As DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(tName, whereString, "")
            DS.Tables.Add(DT)
            DS.Tables(DS.Tables.Count - 1).TableName = tName

            pArray = New ArrayList
            For Each row As DataRow In DT.Rows
                pArray.Add(row("GUID"))
            Next

            ' With no scheme rows nothing more is exported, since the IN list would be empty.
            If pArray.Count > 0 Then
                whereString = String.Format("Deleted=0 AND schemeGUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(pArray, ",", "'", "'"))

                tName = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.params_error)
                Dim tblPar_Err As DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(tName, whereString, "")
                ' ExportData may already hold params_error, and adding a second table of that name
                ' would throw. The rows are merged into the existing table instead.
                If DS.Tables.Contains(tName) Then
                    DS.Tables(tName).Merge(tblPar_Err)
                Else
                    DS.Tables.Add(tblPar_Err)
                    DS.Tables(DS.Tables.Count - 1).TableName = tName
                End If

                'message autoApprove
                ExportDT(DS, AutoprovConsts.dbTables.messages_aa, Replace(whereString, "Deleted=0 AND ", ""))

                'message OnReceive
                ExportDT(DS, AutoprovConsts.dbTables.messages_tc, whereString)

                'message OnSend
                ExportDT(DS, AutoprovConsts.dbTables.messages_ts, whereString)

                'events SENT
                pArray = New ArrayList
                ' The messages_ts table just added is read back from DS to collect the GUIDs that
                ' trapsSent refers to.
                For Each row As DataRow In DS.Tables(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.messages_ts)).Rows
                    pArray.Add(row("GUID"))
                Next

                If pArray.Count > 0 Then
                    whereString = String.Format("AccountGUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(pArray, ",", "'", "'"))
                    ExportDT(DS, AutoprovConsts.dbTables.trapsSent, whereString)
                End If

            End If

        End Sub

        ' ---------------------------------------------------------------------- 
        ' Save to db the info about a new automated backup
        ' ---------------------------------------------------------------------- 
        Public Shared Function SaveAutoBackup(ByVal dataLength As Int32, ByVal cntTables As Int32, ByVal cntRows As Int32, ByVal cntErrors As Int32) As Boolean
            ' Stores one backup's data length and counts as a new row: SaveRow gets an empty key
            ' value and True.
            Dim pList As New ArrayList
            pList.Add(New HelpersObnorelPublic.SQL2.FieldValue("DataLength", dataLength))
            pList.Add(New HelpersObnorelPublic.SQL2.FieldValue("CntTables", cntTables))
            pList.Add(New HelpersObnorelPublic.SQL2.FieldValue("CntRows", cntRows))
            pList.Add(New HelpersObnorelPublic.SQL2.FieldValue("CntErrors", cntErrors))
            Return HelpersObnorelPublic.SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.backups_prv), pList, "GUID", "", True)
        End Function

        ' ---------------------------------------------------------------------- 
        ' Get the date of the last successful automated backup
        ' ---------------------------------------------------------------------- 
        Public Shared Function GetLastAutoBackup() As Date
            ' Finds the newest backup that saved at least one table or row. Backquotes and LIMIT 1
            ' are MySQL syntax.
            Dim sqlQ As String = String.Format("SELECT CreatedDate FROM `{0}` WHERE CntTables>0 OR CntRows>0 ORDER BY CreatedDate DESC LIMIT 1", HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.backups_prv))
            ' A missing result goes through NotNullValue with the Date type before CDate converts
            ' it.
            Return CDate(HelpersObnorelPublic.Common.NotNullValue(HelpersObnorelPublic.SQL2.GetScalar(sqlQ), GetType(Date)))
        End Function

    End Class
#End Region

#Region "Import/Export OLD FORM"
    Partial Public Class ImportExport_OldForm

        ''' <summary>
        ''' Fixed table names of the older backup format. ImportData looks for "INSERT INTO name" in
        ''' the dump to learn which tables it fills.
        ''' </summary>
        Private Shared g_dbTable_accounts As String = "ninja_accounts"
        Private Shared g_dbTable_groups As String = "ninja_groups"
        Private Shared g_dbTable_agents As String = "ninja_agents"
        Private Shared g_dbTable_configuration As String = "ninja_configuration"
        Private Shared g_dbTable_logs As String = "ninja_logs"
        Private Shared g_dbTable_messages As String = "ninja_messages"
        Private Shared g_dbTable_params As String = "ninja_params"
        Private Shared g_dbTable_poll_requests As String = "ninja_poll_requests"
        Private Shared g_dbTable_schemes As String = "ninja_schemes"

        ''' <summary>
        ''' Replays an older SQL dump whose statements are separated by %SQL_STATMENT_END%. Tables
        ''' the dump inserts into are emptied first, then each statement runs on its own.
        ''' insertCount and errorCount are added to, not reset, and count every non-empty statement.
        ''' </summary>
        Public Shared Sub ImportData(ByVal inDump As String, ByVal replacePhoneIDs As Boolean, ByRef insertCount As Int32, ByRef errorCount As Int32)
            Dim tblArray As New ArrayList
            If inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_accounts)) > -1 Then tblArray.Add(g_dbTable_accounts)
            If inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_groups)) > -1 Then tblArray.Add(g_dbTable_groups)
            If inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_schemes)) > -1 Then tblArray.Add(g_dbTable_schemes)
            If inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_params)) > -1 Then tblArray.Add(g_dbTable_params)
            If inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_messages)) > -1 Then tblArray.Add(g_dbTable_messages)
            If inDump.IndexOf(String.Format("INSERT INTO {0}", g_dbTable_agents)) > -1 Then tblArray.Add(g_dbTable_agents)

            For Each dbTable As String In tblArray
                ' Only rows with a non-empty, non-NULL GUID are deleted. Tables without an INSERT
                ' in the dump are not touched.
                HelpersObnorelPublic.SQL2.ExecuteCommand(String.Format("DELETE FROM {0} WHERE GUID<>''", dbTable))
            Next

            Dim dbType As HelpersObnorelPublic.SQL2.dbTypes = HelpersObnorelPublic.SQL2.GetDbType()

            ' Split drops the separator, so a dump ending with it yields an empty last piece,
            ' which the check below skips.
            Dim arrDump() As String = Split(inDump, "%SQL_STATMENT_END%")
            For Each query As String In arrDump
                If query > "" Then
                    Try
                        If replacePhoneIDs Then ReplacePhoneID(query)

                        ' In MySQL a backslash starts an escape inside string literals. Doubling
                        ' keeps it literal: 'C:\dir' becomes 'C:\\dir', which is stored as C:\dir.
                        If dbType = HelpersObnorelPublic.SQL2.dbTypes.mySQL Then query = Replace(query, "\", "\\")

                        HelpersObnorelPublic.SQL2.ExecuteCommand(query)
                        insertCount += 1
                    Catch ex As Exception
                        ' A failed statement is counted and skipped; the remaining statements
                        ' still run.
                        errorCount += 1
                    End Try
                End If
            Next

        End Sub

        ''' <summary>
        ''' Rewrites a statement that starts exactly with the schemes INSERT prefix, spacing
        ''' included; any other statement is left unchanged. A PhoneID value already used by another
        ''' scheme is replaced with a new NewGUID(32) value.
        ''' </summary>
        Private Shared Sub ReplacePhoneID(ByRef query As String)
            Dim sb As New System.Text.StringBuilder

            Dim searchString_0 As String = String.Format("INSERT INTO {0} (", g_dbTable_schemes)
            Dim searchString_1 As String = ") VALUES ("
            Dim searchString_2 As String = ")"
            If query.StartsWith(searchString_0) Then
                Dim fieldNames As String
                ' Names lie between the prefix and ") VALUES (". Values run to the last ")", so a
                ' parenthesis inside a value is kept. For example, (`GUID`,`phoneId`) VALUES
                ' ('a','123') gives the names `GUID`,`phoneId` and the values 'a','123'.
                fieldNames = query.Substring(query.IndexOf(searchString_0) + searchString_0.Length)
                fieldNames = fieldNames.Substring(0, fieldNames.IndexOf(searchString_1))

                Dim fieldValues As String
                fieldValues = query.Substring(query.IndexOf(searchString_1) + searchString_1.Length)
                fieldValues = fieldValues.Substring(0, fieldValues.LastIndexOf(searchString_2))

                ' Names are split on every comma. Name i must pair with value i, which the
                ' quote-aware split of the values keeps.
                Dim fieldNamesArray() As String = Split(fieldNames, ",")
                ' Commas inside quoted values do not split.
                Dim fieldValuesArray() As String = System.Text.RegularExpressions.Regex.Split(fieldValues, ",(?=(?:[^']*'[^']*')*[^']*$)")

                Dim phoneId_Index As Int32 = -1

                sb.Append(searchString_0)
                For i As Int32 = 0 To fieldNamesArray.Length - 1
                    sb.AppendFormat("{0},", fieldNamesArray(i))
                    ' The name must be `phoneid` with backquotes and no spaces, in any letter
                    ' case. Otherwise phoneId_Index stays -1 and no value is replaced.
                    If fieldNamesArray(i).ToLower = "`phoneid`" Then phoneId_Index = i
                Next
                ' Drops the trailing comma left by the loop; the same is done for the values.
                sb.Remove(sb.Length - 1, 1)
                sb.Append(searchString_1)

                For i As Int32 = 0 To fieldValuesArray.Length - 1
                    Dim value As String = fieldValuesArray(i)
                    ' Quotes are stripped before the lookup, so '555' is checked as 555 against
                    ' rows whose GUID is not empty.
                    If i = phoneId_Index AndAlso IsExistingValue("", g_dbTable_schemes, "phoneId", Replace(value, "'", ""), GetType(System.String)) Then
                        value = String.Format("'{0}'", HelpersObnorelPublic.Common.NewGUID(32))
                    End If
                    sb.AppendFormat("{0},", value)
                Next
                sb.Remove(sb.Length - 1, 1)
                sb.Append(searchString_2)

                query = sb.ToString
            End If
        End Sub

        ''' <summary>
        ''' Same check as Common.ExistingValue, but it takes the table name as text rather than a
        ''' dbTables member.
        ''' </summary>
        Private Shared Function IsExistingValue(ByVal dataRowGUID As String, ByVal tableName As String, ByVal fieldName As String, ByVal fieldValue As String, ByVal fieldType As System.Type) As Boolean
            Dim sb As New System.Text.StringBuilder

            sb.AppendFormat("SELECT COUNT(*) FROM {0}", tableName)
            sb.AppendFormat(" WHERE GUID<>'{0}'", dataRowGUID)
            If fieldType.Name.ToLower.IndexOf("string") > -1 Then
                sb.AppendFormat(" AND {0}='{1}'", fieldName, fieldValue)
            ElseIf IsNumeric(fieldValue) Then
                ' CInt rounds and can overflow here, as in Common.ExistingValue.
                sb.AppendFormat(" AND {0}={1}", fieldName, CInt(fieldValue))
            Else
                sb.AppendFormat(" AND {0}='{1}'", fieldName, fieldValue)
            End If
            Return HelpersObnorelPublic.SQL2.GetScalar(sb.ToString) > 0
        End Function

    End Class
#End Region

End Class
