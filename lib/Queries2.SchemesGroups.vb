' Saves and reads scheme and group records through the SQL2 helpers, copies a scheme with the rows
' that hang off it, and lists setup templates found on disk. duplicateScheme reads the source
' scheme row and writes the copy. It then copies the scheme's files and params and, if asked, its
' non-deleted groups and their accounts. Parallel lists of old and new GUIDs let each copied
' account point at its copied group and let credentials be copied last. Where a scheme GUID is put
' straight into SQL text, its single quotes are doubled first.
Imports System.IO
Imports System.Text
Imports HelpersObnorelPublic.SQL2
Imports HelpersAutoprov
Imports AutoprovConsts


Partial Public Class Queries2

    Partial Public Class Schemes


        ''' <summary>
        ''' Writes every listed scheme column to the row whose GUID column equals scheme.GUID. The
        ''' GUID is passed only as the key argument to SaveRow, not as one of the fields.
        ''' fetchUrlSequence is converted with CInt, so its numeric enum value is stored. The
        ''' Boolean result is whatever SaveRow returns.
        ''' </summary>
        Public Shared Function Save(scheme As AutoprovLibs.v2.Structures.DB.Scheme) As Boolean

            Dim fields As New ArrayList

            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("Description", scheme.Description))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("active", scheme.active))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("isBrand", scheme.isBrand))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("phoneId", scheme.phoneId))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("disablePoll", scheme.disablePoll))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("pollTimer", scheme.pollTimer))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("priorPoll", scheme.priorPoll))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("pollIndex", scheme.pollIndex))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("setupTemplate", scheme.setupTemplate))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("brandId", scheme.brandId))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("ACSActive", scheme.ACSActive))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("ACSServer", scheme.ACSServer))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("maxLicences", scheme.maxLicences))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("validUntil", scheme.validUntil))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("trialDays", scheme.trialDays))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("forceDisplayName", scheme.forceDisplayName))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("forceUsername", scheme.forceUsername))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("forceAuthUsername", scheme.forceAuthUsername))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("forcePassword", scheme.forcePassword))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("fetchUrlSequence", CInt(scheme.fetchUrlSequence)))

            Return HelpersObnorelPublic.SQL2.SaveRow(dbTable, fields, "GUID", scheme.GUID, False)

        End Function

        ''' <summary>
        ''' Copies a scheme and returns the copy's GUID through newSchemeGUID. The function returns
        ''' True in every case. If no source row is found, nothing is written and newSchemeGUID
        ''' keeps the value passed in. Accounts are copied only when duplicateGroups is also True,
        ''' because the accounts need the old-to-new group mapping built while copying groups.
        ''' </summary>
        Public Shared Function duplicateScheme(schemeGUID As String, ByRef newSchemeGUID As String, duplicateGroups As Boolean, duplicateAccounts As Boolean) As Boolean

            ' The Nothing check below treats a missing GUID as a silent no-op.
            Dim row As DataRow = SELECT_ROW_FROM_TABLE(DB.GetTableName(dbTables.tSchemes), schemeGUID, "GUID", "")
            If row IsNot Nothing Then

                ' Both new GUIDs are generated before the Save call. The copy therefore never
                ' shares the source's key or its fifth Save argument.
                newSchemeGUID = HelpersObnorelPublic.Common.NewGUID(32)
                Dim newBrandGUID As String = HelpersObnorelPublic.Common.NewGUID(32)
                ' Every column of the source row is passed through, including deleted, with the
                ' description suffixed. For example, "Office" becomes "Office [DUPL]". The CInt,
                ' CStr and CDate casts throw if a source column holds DBNull or an unconvertible
                ' value.
                Save(newSchemeGUID, _
                     String.Format("{0} [DUPL]", row("description")), _
                     CInt(row("active")), _
                     CInt(row("isBrand")), _
                     newBrandGUID, _
                     CInt(row("disablePoll")), _
                     CInt(row("pollTimer")), _
                     CInt(row("priorPoll")), _
                     CType(CInt(row("pollIndex")), AutoprovConsts.Polls), CInt(row("brandId")), CStr(row("setupTemplate")), CInt(row("ACSActive")), CStr(row("ACSServer")), CInt(row("maxLicences")), CDate(row("validUntil")), CInt(row("trialDays")), CInt(row("forceDisplayName")), CInt(row("forceUsername")), CInt(row("forceAuthUsername")), CInt(row("forcePassword")), CType(CInt(row("fetchUrlSequence")), AutoprovConsts.fetchUrlSequence), CInt(row("deleted")), True)

                ' File rows are rebuilt with the new SchemeGUID and a fresh CreatedDate. Their
                ' original GUID is not copied, so SaveMultiRows receives no GUID field for them.
                Dim dtFiles As DataTable = Files.GetFiles(schemeGUID, True)
                Dim filesValuesList As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))
                For Each dr As DataRow In dtFiles.Rows
                    Dim values As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("FileName", dr("FileName")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("FileSize", dr("FileSize")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("FileDate", dr("FileDate")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("FileBytes", dr("FileBytes")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("CreatedDate", Now()))
                    filesValuesList.Add(values)
                Next
                SaveMultiRows(DB.GetTableName(dbTables.tFiles), filesValuesList, "GUID", GetType(String), True, 0)

                ' Account-type and group-type params are fetched separately. They are combined
                ' with Merge, which requires the two tables to have compatible columns. All of
                ' them are then re-pointed at the new scheme.
                Dim dtParams As DataTable = Params.getParams_DT(schemeGUID, AutoprovConsts.ParamsTypes.pAccount, False)
                dtParams.Merge(Params.getParams_DT(schemeGUID, AutoprovConsts.ParamsTypes.pGroup, False))
                Dim paramsValuesList As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))
                For Each dr As DataRow In dtParams.Rows
                    Dim values As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("active", dr("active")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("paramsType", dr("paramsType")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("lcid", dr("lcid")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("params", dr("params")))
                    values.Add(New HelpersObnorelPublic.SQL2.FieldValue("messageType", dr("messageType")))
                    paramsValuesList.Add(values)
                Next
                SaveMultiRows(DB.GetTableName(dbTables.tParams), paramsValuesList, "GUID", GetType(String), True, 0)

                If duplicateGroups Then
                    Dim tGroups As String = DB.GetTableName(dbTables.tGroups)
                    Dim tAccounts As String = DB.GetTableName(dbTables.tAccounts)
                    ' One WHERE clause serves both the groups query and the accounts query. It
                    ' relies on both tables having SchemeGUID and Deleted columns, so deleted rows
                    ' of either kind are skipped.
                    Dim sqlWhere As String = String.Format("SchemeGUID='{0}' AND Deleted=0", Replace(schemeGUID, "'", "''"))
                    ' oldGroupGUIDs and newGroupGUIDs stay index-aligned. Entry i of one matches
                    ' entry i of the other. For source groups A and B, the lists become [A, B] and
                    ' [X, Y].
                    Dim oldGroupGUIDs As New ArrayList
                    Dim newGroupGUIDs As New ArrayList
                    Dim groupsValuesList As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))
                    For Each groupRow As DataRow In SELECT_FROM_TABLE(tGroups, sqlWhere, "").Rows
                        Dim groupGUID As String = HelpersObnorelPublic.Common.NewGUID(32)
                        oldGroupGUIDs.Add(groupRow("GUID"))
                        newGroupGUIDs.Add(groupGUID)
                        Dim values As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                        values.Add(New HelpersObnorelPublic.SQL2.FieldValue("GUID", groupGUID))
                        values.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                        values.Add(New HelpersObnorelPublic.SQL2.FieldValue("active", groupRow("active")))
                        values.Add(New HelpersObnorelPublic.SQL2.FieldValue("description", groupRow("description")))
                        values.Add(New HelpersObnorelPublic.SQL2.FieldValue("priorPoll", groupRow("priorPoll")))
                        values.Add(New HelpersObnorelPublic.SQL2.FieldValue("pollIndex", groupRow("pollIndex")))
                        ' The copied row takes the source's "Params" column and writes it under
                        ' the lowercase name "params".
                        values.Add(New HelpersObnorelPublic.SQL2.FieldValue("params", groupRow("Params")))
                        groupsValuesList.Add(values)
                    Next
                    ' Copied groups receive the explicitly generated GUIDs. Accounts refer to
                    ' these GUIDs, so the GUIDs must exist before the accounts are built.
                    SaveMultiRows(tGroups, groupsValuesList, "GUID", GetType(String), True, 0)

                    If duplicateAccounts Then
                        Dim oldAccountGUIDs As New ArrayList
                        Dim newAccountGUIDs As New ArrayList
                        Dim values As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))
                        For Each accountRow As DataRow In SELECT_FROM_TABLE(tAccounts, sqlWhere, "").Rows

                            ' An account whose GroupGUID is not among the copied non-deleted
                            ' groups (IndexOf gives -1) is not copied.
                            If oldGroupGUIDs.IndexOf(accountRow("GroupGUID")) < 0 Then Continue For
                            ' The copied group is found by the position of the account's old
                            ' GroupGUID. With the lists above, an account in group B finds index 1
                            ' and gets GroupGUID Y.
                            Dim newGroupGUID As String = CStr(newGroupGUIDs(oldGroupGUIDs.IndexOf(accountRow("GroupGUID"))))
                            Dim newAccountGUID As String = HelpersObnorelPublic.Common.NewGUID(32)

                            ' The account GUID lists are index-aligned in the same way.
                            ' DuplicateCredentials receives them in matching order after the
                            ' account rows exist.
                            oldAccountGUIDs.Add(accountRow("GUID"))
                            newAccountGUIDs.Add(newAccountGUID)

                            Dim value As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("GUID", newAccountGUID))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", newSchemeGUID))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("GroupGUID", newGroupGUID))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("active", accountRow("active")))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("description", accountRow("description")))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("pollIndex", accountRow("pollIndex")))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("intUsername", accountRow("intUsername")))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("intPassword", accountRow("intPassword")))
                            value.Add(New HelpersObnorelPublic.SQL2.FieldValue("pcInfo", accountRow("pcInfo")))
                            values.Add(value)
                        Next
                        SaveMultiRows(tAccounts, values, "GUID", GetType(String), True, 0)

                        Accounts.DuplicateCredentials(oldAccountGUIDs, newAccountGUIDs)

                    End If

                End If

            End If
            Return True
        End Function

        ''' <summary>
        ''' Deletes the scheme, then its files and groups, then its accounts through
        ''' Accounts.RemoveAccounts_FromScheme, then its params. Each table is matched on GUID or
        ''' SchemeGUID. The function returns True in every case and does not report whether any row
        ''' was deleted.
        ''' </summary>
        Public Shared Function RemoveScheme(schemeGUID As String) As Boolean

            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.tSchemes, schemeGUID, "GUID")
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.tFiles, schemeGUID, "SchemeGUID")
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.tGroups, schemeGUID, "SchemeGUID")
            Accounts.RemoveAccounts_FromScheme(schemeGUID)
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.tParams, schemeGUID, "SchemeGUID")

            Return True
        End Function

        Public Shared Function GetPollTimer(schemeGUID As String) As Integer
            ' The scalar comes back as an Integer and is cast with CInt. What is returned for an
            ' unknown GUID depends on SELECT_SCALAR_FROM_TABLE.
            Return CInt(SELECT_SCALAR_FROM_TABLE(dbTable, "PollTimer", String.Format("GUID='{0}'", Replace(schemeGUID, "'", "''")), GetType(Integer)))
        End Function

        ''' <summary>
        ''' Returns the largest pollTimer among schemes that are not deleted, are active, are not
        ''' brands, and are still valid. Only the date literal syntax changes with the database
        ''' type: quoted strings for SQL Server, #-delimited values for OLE DB, and bare values from
        ''' SQLiteDate for SQLite.
        ''' </summary>
        Public Shared Function GetMaxPollTimer() As Integer

            Dim dbtype As HelpersObnorelPublic.SQL2.dbTypes = HelpersObnorelPublic.SQL2.GetDbType()
            Dim sql As New Text.StringBuilder
            sql.AppendFormat("SELECT MAX(pollTimer) FROM {0}", dbTable)
            sql.Append(" WHERE Deleted=0 ")
            sql.Append(" AND active=1 ")
            sql.Append(" AND isBrand=0")
            sql.Append(" AND ")
            If dbtype = HelpersObnorelPublic.SQL2.dbTypes.SQLSERVER Then
                ' A scheme counts as valid when its ValidUntil equals the fixed literal date or is
                ' today or later. Both values are formatted by the same helper, so they compare in
                ' that database's own date format.
                sql.AppendFormat(" (ValidUntil='{0}' OR ValidUntil>='{1}')", _
                                 HelpersObnorelPublic.Common.MySqlDate(#12/31/1899#, False), _
                                 HelpersObnorelPublic.Common.MySqlDate(Today, False))
            ElseIf dbtype = HelpersObnorelPublic.SQL2.dbTypes.OLEDB Then
                sql.AppendFormat(" (ValidUntil=#{0}# OR ValidUntil>=#{1}#)", _
                                 HelpersObnorelPublic.Common.OleDbDate(#12/31/1899#, False), _
                                 HelpersObnorelPublic.Common.OleDbDate(Today, False))
            ElseIf dbtype = HelpersObnorelPublic.SQL2.dbTypes.SQLITE Then
                sql.AppendFormat(" (ValidUntil={0} OR ValidUntil>={1})", _
                                 HelpersObnorelPublic.Common.SQLiteDate(#12/31/1899#), _
                                 HelpersObnorelPublic.Common.SQLiteDate(Today))
            End If

            Return CInt(SELECT_SCALAR_FROM_TABLE(sql.ToString, GetType(Integer)))

        End Function

        Public Shared Function ToggleIsBrand(schemeGUID As String) As Boolean

            ' The flag is flipped in two steps: read the current value, then write its opposite. A
            ' stored 1 becomes 0, and any other value, such as 0 or 2, becomes 1.
            Dim isBrand As Integer = CInt(SELECT_SCALAR_FROM_TABLE(dbTable, "IsBrand", String.Format("GUID='{0}'", Replace(schemeGUID, "'", "''")), GetType(Integer)))
            isBrand = CInt(IIf(isBrand = 1, 0, 1))
            Dim fields As New ArrayList
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("isBrand", isBrand))
            Return HelpersObnorelPublic.SQL2.SaveRow(dbTable, fields, "GUID", schemeGUID, False)

        End Function

        ''' <summary>
        ''' Builds the list of setup executables for enabled licence brands from a fixed templates
        ''' folder. The folder is created if it does not exist, so a fresh install returns an empty
        ''' list instead of throwing.
        ''' </summary>
        Public Shared Function GetSetupTemplates(licenseBrands As List(Of AutoprovLibs.ServerLicense.LicBrand)) As List(Of Structures.SetupTemplate)
            Dim lst As New List(Of Structures.SetupTemplate)
            Dim dirTemplates As New DirectoryInfo("C:\NinjaAutoprovAppData\Templates\")
            If Not Directory.Exists(dirTemplates.FullName) Then Directory.CreateDirectory(dirTemplates.FullName)
            For Each brand As AutoprovLibs.ServerLicense.LicBrand In licenseBrands
                If brand.Enabled Then
                    ' Matches only top-level files whose names start with the brand name and end
                    ' in .exe. For brand "Acme", "Acme_setup.exe" is picked up but a file in a
                    ' subfolder is not.
                    For Each file As FileInfo In dirTemplates.GetFiles(String.Format("{0}*.exe", brand.BrandName), SearchOption.TopDirectoryOnly)
                        ' Version and Build come from the executable's embedded version resource,
                        ' not from its file name.
                        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(file.FullName)
                        Dim setupTemplate As New Structures.SetupTemplate
                        setupTemplate.BrandID = brand.BrandID
                        setupTemplate.BrandName = brand.BrandName
                        setupTemplate.Version = fvi.ProductVersion
                        setupTemplate.Build = fvi.FileVersion
                        setupTemplate.FilePath = file.FullName
                        setupTemplate.SetValues()
                        ' The IntSoftwareVersion check is read only after SetValues() has run.
                        ' Because And evaluates both sides, IsNumeric is tested for every file.
                        ' Keeping only numeric builds is what allows the CInt(item.Build) in the
                        ' sort below.
                        If setupTemplate.IntSoftwareVersion >= 6005003 And IsNumeric(setupTemplate.Build) Then
                            lst.Add(setupTemplate)
                        End If
                    Next
                End If
            Next
            ' Sorts by BrandID ascending, then by Build as a number descending, so each brand's
            ' newest build comes first. Builds "120" and "95" sort as 120 then 95, where a string
            ' sort would put 95 first.
            lst = (From item In lst Order By item.BrandID, CInt(item.Build) Descending).ToList
            Return lst
        End Function


    End Class

    Partial Public Class Groups

        ''' <summary>
        ''' Upserts a group keyed on groupGUID. The Deleted column is written only when saveDeleted
        ''' is True, so a normal save leaves an existing row's deleted flag unchanged. pollIndex is
        ''' stored as its integer enum value.
        ''' </summary>
        Public Shared Function Save(groupGUID As String, _
                                    schemeGUID As String, _
                                    active As Integer, _
                                    description As String, _
                                    priorPoll As Integer, _
                                    pollIndex As AutoprovConsts.Polls, _
                                    params As String, _
                                    deleted As Integer, _
                                    saveDeleted As Boolean) As Boolean

            Dim fields As New ArrayList
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("GUID", groupGUID))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("active", active))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("description", description))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("priorPoll", priorPoll))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("pollIndex", CInt(pollIndex)))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("params", params))
            If saveDeleted Then fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("Deleted", deleted))

            Return HelpersObnorelPublic.SQL2.SaveRow(DB.GetTableName(dbTables.tGroups), fields, "GUID", groupGUID, False)

        End Function

        ''' <summary>
        ''' Returns the scheme's non-deleted groups. When addEmptyRow is True, a blank row goes at
        ''' index 0 so a list bound to this table starts with an empty choice.
        ''' </summary>
        Public Shared Function getGroups(schemeGUID As String, addEmptyRow As Boolean) As DataTable
            Dim sql As New Text.StringBuilder
            sql.AppendFormat("SELECT * FROM {0}", DB.GetTableName(dbTables.tGroups))
            sql.AppendFormat(" WHERE SchemeGUID='{0}'", Replace(schemeGUID, "'", "''"))
            sql.Append(" AND Deleted=0")
            Dim dt As DataTable = GetDataTable(sql.ToString)
            If addEmptyRow Then
                ' NewRow takes the table's own column defaults. Only GUID, description and Deleted
                ' are set, because those are the fields the blank entry needs.
                Dim row As DataRow = dt.NewRow()
                row("GUID") = ""
                row("description") = ""
                row("Deleted") = 0
                ' The row is inserted rather than appended so that it sits first. Callers that
                ' count groups must allow for this extra row.
                dt.Rows.InsertAt(row, 0)
            End If
            Return dt
        End Function

        ''' <summary>
        ''' Builds a DataSet named-table view of the scheme with three tables: Groups, plus the
        ''' Accounts and Polls tables returned by Accounts.getAccounts for the same scheme and
        ''' filters.
        ''' </summary>
        Public Shared Function getGroups(schemeGUID As String, deletedGroups As Boolean, deletedAccounts As Boolean, alphaIndex As String, filter As Consts.Filter.Accounts) As DataSet
            Dim sql As String = ""
            Dim ds As New DataSet

            sql = "SELECT * FROM " & DB.GetTableName(dbTables.tGroups)
            sql &= " WHERE SchemeGUID='" & Replace(schemeGUID, "'", "''") & "'"
            ' The Deleted=0 condition is added only when deletedGroups is True. When it is False,
            ' groups of any Deleted value are returned.
            If deletedGroups Then sql &= " AND Deleted=0"
            Dim dtGroups As DataTable = GetDataTable(sql)
            ' The Boolean columns sit next to the integer active and priorPoll columns. CBool maps
            ' 0 to False and any other number to True, for example 2 to True.
            dtGroups.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            dtGroups.Columns.Add(New DataColumn("boolPriorPoll", GetType(Boolean)))
            For Each dr As DataRow In dtGroups.Rows
                dr("boolActive") = CBool(dr("active"))
                dr("boolPriorPoll") = CBool(dr("priorPoll"))
            Next

            Dim dsAccounts As DataSet = Accounts.getAccounts(schemeGUID, "", False, deletedAccounts, alphaIndex, filter)

            ds.Tables.Add(dtGroups)
            ' Copy() is needed because a DataTable that already belongs to dsAccounts cannot be
            ' added to a second DataSet.
            ds.Tables.Add(dsAccounts.Tables("Accounts").Copy())
            ds.Tables.Add(dsAccounts.Tables("Polls").Copy())
            ' The tables are renamed by the position they were added in, so the order of the three
            ' Add calls must not change.
            ds.Tables(0).TableName = "Groups"
            ds.Tables(1).TableName = "Accounts"
            ds.Tables(2).TableName = "Polls"

            Return ds

        End Function

    End Class

End Class
