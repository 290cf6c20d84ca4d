Imports System.Web
Imports System.Web.UI
Imports Telerik.Web.UI
Imports HelpersObnorelPublic
Imports AutoprovLibs.v2.Structures

Partial Public Class Queries2
    Partial Public Class ImportExport_OldForm
        ''' <summary>
        ''' Imports an encrypted dump of `ninja_accounts` INSERT statements. The file is read,
        ''' decrypted, and cut into statements at the %SQL_STATMENT_END% marker. Each account insert
        ''' is then turned into one Accounts.Save call and one Accounts.SaveCredentials call. The
        ''' function returns True whenever it runs to the end; any failure along the way surfaces as
        ''' an exception instead.
        ''' </summary>
        Public Shared Function SplitAccountsAndCredentials(dumpPath As String) As Boolean
            Dim fileContent As String = HelpersObnorelPublic.InOut.FileToString("", dumpPath)
            fileContent = HelpersAutoprov.HelpersNinjaTools.DecryptString(fileContent, "")

            'statments
            Dim statments As New ArrayList
            For Each statment As String In Split(fileContent, "%SQL_STATMENT_END%")
                ' `statment > ""` is a non-empty test. The prefix must match at the very start, so
                ' a statement with leading whitespace or line breaks before INSERT is skipped.
                If statment > "" AndAlso statment.StartsWith("INSERT INTO ninja_accounts") Then
                    ' Keeps only the text after the first "VALUES ('". For example, "INSERT INTO
                    ' ninja_accounts VALUES ('a','b','c');" becomes "a','b','c');".
                    statment = statment.Substring(statment.IndexOf("VALUES ('") + "VALUES ('".Length)
                    ' Removes every "');" in the remainder, not only the final one, leaving
                    ' "a','b','c" in the example.
                    statment = Replace(statment, "');", "")
                    ' Splits on the quote-comma-quote separator, so values are read purely by
                    ' position: "a','b','c" gives {"a","b","c"}. Quotes inside a value remain in
                    ' whatever escaped form the dump used.
                    Dim vals As String() = Split(statment, "','")

                    If vals.Length > 0 Then
                        Dim Login As String = vals(0)
                        Dim Organization As String = IIf(vals.Length > 1, vals(1), "")
                        Dim Username As String = IIf(vals.Length > 2, vals(2), "")
                        Dim Agent As String = IIf(vals.Length > 3, vals(3), "")
                        Dim AcsURL As String = IIf(vals.Length > 4, vals(4), "")
                        Dim passwordCR As String = IIf(vals.Length > 5, vals(5), "")
                        Dim deleted As String = IIf(vals.Length > 6, vals(6), "")
                        Dim polltimer As String = IIf(vals.Length > 7, vals(7), "")
                        Dim priorpoll As String = IIf(vals.Length > 8, vals(8), "")
                        Dim pollindex As String = IIf(vals.Length > 9, vals(9), "")
                        ' Positions 10 to 13 of the column list are never read. Language resumes
                        ' at index 14, so the dump's column order must match these indexes
                        ' exactly.
                        Dim language As String = IIf(vals.Length > 14, vals(14), "")
                        Dim setuptemplate As String = IIf(vals.Length > 15, vals(15), "")
                        Dim brand As String = IIf(vals.Length > 16, vals(16), "")
                        Dim changed As String = IIf(vals.Length > 17, vals(17), "")
                        Dim scheme As String = IIf(vals.Length > 18, vals(18), "")

                        'save accounts
                        Accounts.Save(Login, Organization, Username, CInt(Agent), AcsURL, CType(CInt(pollindex), AutoprovConsts.Polls), language, setuptemplate, brand, scheme, True, CInt(changed), True)

                        'save credentials old account
                        Accounts.SaveCredentials(HelpersObnorelPublic.Common.NewGUID(32), Login, 0, passwordCR, deleted, polltimer, priorpoll)
                    End If
                End If
            Next

            Return True
        End Function
    End Class

    ''' <summary>
    ''' Holds the application configuration, read from and written to the configurations table.
    ''' </summary>
    Public Class Config
        ''' <summary>
        ''' Returns the row that is active and not deleted. If several rows qualify, which one comes
        ''' back is decided by SQL2.SELECT_ROW_FROM_TABLE.
        ''' </summary>
        Public Shared Function getConfiguration() As DataRow
            Dim TABELA As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.configurations)
            Dim where As String
            where = "active=1 AND Deleted=0"

            getConfiguration = SQL2.SELECT_ROW_FROM_TABLE(TABELA, where, True)
        End Function

        ''' <summary>
        ''' Always writes active=1 for the given configuration. The GUID is passed to SQL2.SaveRow
        ''' both as a field and as the key column and value that identify the row.
        ''' </summary>
        Public Shared Function Save(configGUID As String, AprTemplatePath As String, DownloadContentType As String, DownloadFileName As String, UseCryptedParams As Integer) As Boolean
            Dim ars As New ArrayList

            ars.Add(New SQL2.FieldValue("GUID", configGUID))
            ars.Add(New SQL2.FieldValue("active", 1))
            ars.Add(New SQL2.FieldValue("AprTemplatePath", AprTemplatePath))
            ars.Add(New SQL2.FieldValue("DownloadContentType", DownloadContentType))
            ars.Add(New SQL2.FieldValue("DownloadFileName", DownloadFileName))
            ars.Add(New SQL2.FieldValue("UseCryptedParams", UseCryptedParams))

            Return SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.configurations), ars, "GUID", configGUID, False)
        End Function
    End Class

    ''' <summary>
    ''' Data access for agent accounts: lookup, login check, uniqueness check, deletion guard and
    ''' save.
    ''' </summary>
    Public Class Agents
        ''' <summary>
        ''' Resolved once when the class is first used; every method below queries this table.
        ''' </summary>
        Private Shared tableName As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.agents)

        ''' <summary>
        ''' `GUID&gt;''` excludes rows with an empty GUID and gives the later fragments a condition
        ''' to attach to. The alpha-index fragment is appended directly with no connector added
        ''' here. Results are sorted by Lastname ascending.
        ''' </summary>
        Public Shared Function GetAgents(getDeleted As Boolean, alphaIndex As String) As DataTable
            Dim SB As New System.Text.StringBuilder
            SB.Append("GUID>''")
            If Not getDeleted Then SB.Append(" AND Deleted=0")
            SB.Append(Common.AppendAlphaIndexSearch(alphaIndex, Common.alphaIndexSearchFields.LoginName, True))

            GetAgents = SQL2.SELECT_FROM_TABLE(tableName, "*", "Lastname", SQL2.OrderBY.ASC, SB.ToString, 0)
        End Function

        ''' <summary>
        ''' Lists non-deleted, non-super-admin agents as GUID plus a combined Name column. For
        ''' example, Lastname "Smith" and Firstname "Anna" become "Smith, Anna". The two source
        ''' columns are then removed, so callers see only GUID and Name.
        ''' </summary>
        Public Shared Function GetAgents_NamesList() As DataTable
            Dim where As String = "Deleted=0 AND isSuperAdmin=0"

            GetAgents_NamesList = SQL2.SELECT_FROM_TABLE(tableName, "GUID, Firstname, Lastname", "Lastname", SQL2.OrderBY.ASC, where, 0)
            GetAgents_NamesList.Columns.Add(New DataColumn("Name", GetType(System.String)))
            For Each r As DataRow In GetAgents_NamesList.Rows
                r("Name") = String.Format("{0}, {1}", r("Lastname"), r("Firstname"))
            Next
            GetAgents_NamesList.Columns.Remove("Lastname")
            GetAgents_NamesList.Columns.Remove("Firstname")
        End Function

        ''' <summary>
        ''' Looks up a single agent by GUID through Common.GetDataRow.
        ''' </summary>
        Public Shared Function GetAgent(agentGUID As String) As DataRow
            GetAgent = Common.GetDataRow(AutoprovConsts.dbTables.agents, agentGUID, "GUID")
        End Function

        ''' <summary>
        ''' Login check: a row is returned only for an agent that is active, not deleted, and whose
        ''' LoginName and LoginPsw both equal the given strings.
        ''' </summary>
        Public Shared Function GetAgent(loginName As String, loginPsw As String) As DataRow
            Dim SB As New System.Text.StringBuilder

            SB.Append("Active=1")
            SB.Append(" AND Deleted=0")
            ' Backslashes are doubled and then single quotes are doubled before the value is
            ' placed in the literal. For example, O'Br\en becomes O''Br\\en.
            SB.AppendFormat(" AND LoginName='{0}'", Replace(Replace(loginName, "\", "\\"), "'", "''"))
            SB.AppendFormat(" AND LoginPsw='{0}'", Replace(Replace(loginPsw, "\", "\\"), "'", "''"))

            GetAgent = SQL2.SELECT_ROW_FROM_TABLE(tableName, SB.ToString, True)
        End Function

        ''' <summary>
        ''' Returns the stored LoginPsw value for the agent with this GUID, converted to String,
        ''' with the same quote and backslash escaping.
        ''' </summary>
        Public Shared Function GetLoginPsw(agentGUID As String) As String
            GetLoginPsw = SQL2.SELECT_SCALAR_FROM_TABLE(tableName, "LoginPsw", String.Format("GUID='{0}'", Replace(Replace(agentGUID, "\", "\\"), "'", "''")), GetType(String))
        End Function

        ''' <summary>
        ''' Decides whether an agent may be deleted. It loads every agent, deleted ones included,
        ''' and filters in memory with DataTable.Select. It returns True only if at least one other
        ''' active row has isSuperAdmin equal to the SuperAdmin enum value, so some other super
        ''' admin remains.
        ''' </summary>
        Public Shared Function TryDeleteAgent(agentGUID As String) As Boolean
            Dim dt As DataTable = GetAgents(True, "")

            Dim select_ As String = String.Format("GUID<>'{0}' AND active=1 AND isSuperAdmin={1}", agentGUID, CInt(Sessao.Common.EnumAgentType.SuperAdmin))

            Dim resultRows() As DataRow = dt.Select(select_)

            TryDeleteAgent = resultRows.Length > 0
        End Function

        ''' <summary>
        ''' True when another non-deleted agent already uses this login name. Passing the agent's
        ''' own GUID excludes its row, so re-saving an agent does not collide with itself. An empty
        ''' GUID, as for a new agent, checks every row.
        ''' </summary>
        Public Shared Function IsUsedLoginName(agentGUID As String, loginName As String) As Boolean

            Dim where As New ArrayList
            where.Add(String.Format("LoginName='{0}'", Replace(Replace(loginName, "\", "\\"), "'", "''")))
            where.Add("Deleted=0")
            If agentGUID > "" Then where.Add(String.Format("GUID<>'{0}'", Replace(Replace(agentGUID, "\", "\\"), "'", "''")))

            IsUsedLoginName = SQL2.SELECT_COUNT_FROM_TABLE(tableName, HelpersObnorelPublic.Common.ArrayToString(where, " AND ")) > 0
        End Function

        ''' <summary>
        ''' Saves an agent keyed by GUID. Rights, Schemes, LoginPsw and Deleted are placed in the
        ''' field list only when their save flags are True; otherwise those columns are left out of
        ''' the write. Salutation is always written as 0.
        ''' </summary>
        Public Shared Function Save(agentGUID As String, active As Integer, isSuperAdmin As Integer, rights As String, saveRights As Boolean, schemes As String, saveSchemes As Boolean, loginName As String, loginPsw As String, savePassword As Boolean, Firstname As String, Lastname As String, Email As String, deleted As Integer, saveDeleted As Boolean) As Boolean
            Dim ars As New ArrayList

            ars.Add(New SQL2.FieldValue("GUID", agentGUID))
            ars.Add(New SQL2.FieldValue("active", active))
            ars.Add(New SQL2.FieldValue("isSuperAdmin", isSuperAdmin))
            If saveRights Then
                ars.Add(New SQL2.FieldValue("Rights", rights))
            End If
            If saveSchemes Then
                ars.Add(New SQL2.FieldValue("Schemes", schemes))
            End If

            ars.Add(New SQL2.FieldValue("LoginName", loginName))
            If savePassword Then
                ars.Add(New SQL2.FieldValue("LoginPsw", loginPsw))
            End If

            ars.Add(New SQL2.FieldValue("Salutation", 0))
            ars.Add(New SQL2.FieldValue("Firstname", Firstname))
            ars.Add(New SQL2.FieldValue("Lastname", Lastname))
            ars.Add(New SQL2.FieldValue("Email", Email))
            If saveDeleted Then
                ars.Add(New SQL2.FieldValue("Deleted", deleted))
            End If

            Save = SQL2.SaveRow(tableName, ars, "GUID", agentGUID, False)
        End Function

        ''' <summary>
        ''' Writes only the GUID and Schemes fields. The Schemes value is the list of scheme GUIDs
        ''' the agent may see, which getSchemes later splits on ";".
        ''' </summary>
        Public Shared Function UpdateSchemes(agentGUID As String, schemes As String) As Boolean

            Dim ars As New ArrayList

            ars.Add(New SQL2.FieldValue("GUID", agentGUID))
            ars.Add(New SQL2.FieldValue("Schemes", schemes))

            UpdateSchemes = SQL2.SaveRow(tableName, ars, "GUID", agentGUID, False)
        End Function
    End Class

    ''' <summary>
    ''' Reads schemes for display or selection. Before each read it aligns their brand ids with the
    ''' server licence, then adds licence and alternative-setup flags to each result.
    ''' </summary>
    Public Class SchemesV2
        Private Shared db_schemes As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.schemes)
        Private Shared db_params As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.params)

        ''' <summary>
        ''' Aligns non-brand schemes with the licensed brands. Schemes with brandId 0 get the first
        ''' licensed brand. When exactly one brand is licensed, every non-brand scheme still under
        ''' another brand is moved to it and its software folder is deleted. With no licensed brands
        ''' nothing changes.
        ''' </summary>
        Private Shared Sub UpdateSchemesTable(licenseBrands As List(Of AutoprovLibs.ServerLicense.LicBrand), softwareFolderPath As String)
            Dim condBase As String = "isBrand=0 AND brandId=0"

            If licenseBrands.Count > 0 AndAlso SQL2.SELECT_COUNT_FROM_TABLE(db_schemes, condBase) > 0 Then
                SQL2.ExecuteCommand(String.Format("UPDATE {0} SET brandId={1} WHERE {2}", db_schemes, licenseBrands(0).BrandID, condBase))
            End If

            ' Runs after the first update, so schemes that had brandId 0 already carry the
            ' licensed id and are not affected here. Only schemes on a different nonzero brand
            ' match.
            If licenseBrands.Count = 1 Then
                Dim cond As String = String.Format("isBrand=0 AND brandId<>{0}", licenseBrands(0).BrandID)

                If SQL2.SELECT_COUNT_FROM_TABLE(db_schemes, cond) > 0 Then
                    ' The GUIDs are collected before the UPDATE because, once brandId is
                    ' rewritten, the condition no longer matches those rows.
                    Dim schemesGUID As ArrayList = SQL2.GetArrayList(String.Format("SELECT GUID FROM {0} WHERE {1}", db_schemes, cond))
                    SQL2.ExecuteCommand(String.Format("UPDATE {0} SET brandId={1} WHERE {2}", db_schemes, licenseBrands(0).BrandID, cond))

                    For Each schemeGUID As String In schemesGUID
                        ' The folder path is plain concatenation, for example "D:\soft\" plus
                        ' "abc" gives "D:\soft\abc". softwareFolderPath therefore needs its
                        ' trailing separator.
                        InOut.DeleteDirectory(String.Format("{0}{1}", softwareFolderPath, schemeGUID))
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Brand ids are normalised first, so the filter and the returned brandId values reflect
        ''' the licence. Each filter setting adds one condition, and all conditions are joined with
        ''' AND.
        ''' </summary>
        Public Shared Function getSchemes(filter As Structures.Schemes.Filter, licensePollTimer As Integer, licenseBrands As List(Of AutoprovLibs.ServerLicense.LicBrand), skipLicenseDateCheck As List(Of AutoprovLibs.ServerLicense.LicSkipLicenseDateCheck), softwareFolderPath As String) As List(Of AutoprovLibs.v2.Structures.DB.Scheme)
            UpdateSchemesTable(licenseBrands, softwareFolderPath)

            Dim alphaIndex As String
            Dim AND_WhereParam As New ArrayList

            AND_WhereParam.Add(String.Format("isBrand={0}", IIf(filter.IsBrand, 1, 0)))
            AND_WhereParam.Add(String.Format("Deleted={0}", IIf(filter.Deleted, 1, 0)))

            ' Non-super-admins see only their allowed GUIDs. An empty list gets one empty entry so
            ' the clause becomes IN ('') rather than invalid SQL, which matches only a scheme with
            ' an empty GUID.
            If Not filter.IsSuperAdmin Then
                If filter.AllowedSchemeGUIDs.Count = 0 Then filter.AllowedSchemeGUIDs.Add("")
                AND_WhereParam.Add(String.Format("GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(filter.AllowedSchemeGUIDs, ",", "'", "'")))
            ElseIf Not String.IsNullOrEmpty(filter.OnlyThisAgentGUID) Then
                filter.AllowedSchemeGUIDs.Clear()
                Dim dr As DataRow = SQL2.SELECT_ROW_FROM_TABLE(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.agents), filter.OnlyThisAgentGUID, "GUID", "")
                If Not dr Is Nothing Then
                    filter.AllowedSchemeGUIDs = HelpersObnorelPublic.Common.StringToArrayList(CStr(dr("Schemes")), ";", GetType(String))
                End If
                If filter.AllowedSchemeGUIDs.Count = 0 Then filter.AllowedSchemeGUIDs.Add("")
                AND_WhereParam.Add(String.Format("GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(filter.AllowedSchemeGUIDs, ",", "'", "'")))
            End If

            ' With False, the helper returns a stand-alone condition, or nothing; it is added only
            ' when non-empty.
            alphaIndex = Common.AppendAlphaIndexSearch(filter.AlphaIndex, Common.alphaIndexSearchFields.Description, False)
            If alphaIndex > "" Then AND_WhereParam.Add(alphaIndex)
            If filter.BrandId > 0 Then AND_WhereParam.Add(String.Format("brandId={0}", filter.BrandId))
            ' The description is matched as a substring after escaping. A % or _ typed by the user
            ' still acts as a LIKE wildcard.
            If Not String.IsNullOrEmpty(filter.Description) Then AND_WhereParam.Add(String.Format("description LIKE '%{0}%'", Replace(Replace(filter.Description, "\", "\\"), "'", "''")))
            If Not String.IsNullOrEmpty(filter.SchemeGUID) Then AND_WhereParam.Add(String.Format("GUID='{0}'", Replace(Replace(filter.SchemeGUID, "\", "\\"), "'", "''")))

            ' Limits the result to schemes listed in the licence's skip-date-check entries. An
            ' empty licence list again becomes IN ('').
            If filter.SkipLicenseDateCheck = Structures.Schemes.Filter.SkipLicenseDateCheckValues.True Then
                Dim sl As New ArrayList(skipLicenseDateCheck.Select(Function(x) x.SchemeGUID).ToArray)
                If sl.Count = 0 Then sl.Add("")
                AND_WhereParam.Add(String.Format("GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(sl, ",", "'", "'")))
            End If

            Dim dbData As DataTable = SQL2.SELECT_FROM_TABLE(db_schemes, HelpersObnorelPublic.Common.ArrayToString(AND_WhereParam, " AND "), "")
            Dim list As List(Of AutoprovLibs.v2.Structures.DB.Scheme) = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.Scheme)(dbData)
            list.ForEach(Sub(x)
                             ' The flag is set for every returned scheme by GUID membership in the
                             ' licence list, whatever the filter's SkipLicenseDateCheck setting.
                             x.SkipLicenseDateCheck = skipLicenseDateCheck.Find(Function(y) y.SchemeGUID = x.GUID) IsNot Nothing
                         End Sub)

            ' This second query runs only when schemes were found, since an empty GUID list would
            ' produce an empty IN clause.
            Dim schemesGUID As New ArrayList(list.Select(Function(x) x.GUID).ToArray)
            If schemesGUID.Count > 0 Then
                AND_WhereParam = New ArrayList
                AND_WhereParam.Add(String.Format("SchemeGUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(schemesGUID, ",", "'", "'")))
                AND_WhereParam.Add(String.Format("paramsType={0}", CInt(AutoprovConsts.ParamsTypes.System)))
                ' Matches system params whose text has the setting path right after a newline.
                ' Each backslash is written four times so that, with backslash escaping in both
                ' the string literal and the LIKE pattern, a single literal backslash remains.
                AND_WhereParam.Add(String.Format("params LIKE '%\n{0}%'", Replace("\CompilerValue\AlternativeSetup", "\", "\\\\")))
                dbData = SQL2.SELECT_FROM_TABLE(db_params, HelpersObnorelPublic.Common.ArrayToString(AND_WhereParam, " AND "), "")
                Dim listParams As List(Of AutoprovLibs.v2.Structures.DB.Params) = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.Params)(dbData)

                ' The LIKE acts only as a pre-filter. The flag comes from parsing the params and
                ' checking that the AlternativeSetup value is non-empty. Schemes without a
                ' matching params row keep their default value.
                For Each params As AutoprovLibs.v2.Structures.DB.Params In listParams
                    Dim lp As New AutoprovLibs.v2.libParams(params.params)
                    Dim item As AutoprovLibs.v2.Structures.DB.Scheme = list.Find(Function(x) x.GUID = params.SchemeGUID)

                    If Not item Is Nothing Then
                        item.HasAlternativeSetupTemplate = AutoprovLibs.v2.libParams.GetParamValue(lp.AprParams, "\CompilerValue\AlternativeSetup") > ""
                    End If
                Next
            End If

            ' The database query was given no ordering, so sorting by Description happens here in
            ' memory.
            list = (From x In list Order By x.Description).ToList
            Return list
        End Function
    End Class


    Partial Public Class Schemes
        ''' <summary>
        ''' Shared table name for all the scheme queries in this class.
        ''' </summary>
        Private Shared dbTable As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.schemes)

        ''' <summary>
        ''' Reads the MaxLicences column of the scheme with this GUID, converted to Integer.
        ''' </summary>
        Public Shared Function GetMaxLicenses(schemeGUID As String) As Integer
            Dim where As String
            where = String.Format("GUID='{0}'", Replace(Replace(schemeGUID, "\", "\\"), "'", "''"))
            GetMaxLicenses = SQL2.SELECT_SCALAR_FROM_TABLE(dbTable, "MaxLicences", where, GetType(Integer))
        End Function

        ''' <summary>
        ''' Returns the GUID, Description, isBrand and brandId of non-deleted schemes, sorted by
        ''' Description. Non-super-admins are limited to agentSchemes.
        ''' </summary>
        Public Shared Function getSchemesList(isSuperAdmin As Boolean, agentSchemes As ArrayList) As DataTable
            Dim fields As String
            Dim AND_WhereParam As System.Text.StringBuilder

            fields = "GUID, Description, isBrand, brandId"
            AND_WhereParam = New System.Text.StringBuilder
            AND_WhereParam.Append("GUID<>'' AND Deleted=0")

            If Not isSuperAdmin Then
                ' Nothing or an empty list is replaced by {""} so the IN clause stays valid. Only
                ' the local parameter is reassigned; the caller's list is not changed.
                If agentSchemes Is Nothing OrElse agentSchemes.Count = 0 Then agentSchemes = New ArrayList From {""}
                AND_WhereParam.AppendFormat(" AND GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(agentSchemes, ",", "'", "'"))
            End If

            getSchemesList = SQL2.SELECT_FROM_TABLE(dbTable, fields, "Description", SQL2.OrderBY.ASC, AND_WhereParam.ToString, 0)
        End Function

        ''' <summary>
        ''' Saves a scheme keyed by GUID. pollIndex and fetchUrlSequence are stored as their integer
        ''' enum values. Deleted is written only when saveDeleted is True, so ordinary edits leave
        ''' it out of the field list.
        ''' </summary>
        Public Shared Function Save(schemeGUID As String, description As String, active As Integer,
                                    isBrand As Integer, phoneId As String, disablePoll As Integer,
                                    pollTimer As Integer, priorPoll As Integer,
                                    pollIndex As AutoprovConsts.Polls,
                                    brandId As Integer, setupTemplate As String, ACSActive As Integer, ACSServer As String,
                                    maxLicences As Integer, validUntil As Date, trialDays As Integer,
                                    forceDisplayName As Integer, forceUsername As Integer,
                                    forceAuthUsername As Integer, forcePassword As Integer,
                                    fetchUrlSequence As AutoprovConsts.fetchUrlSequence, deleted As Integer, saveDeleted As Boolean) As Boolean
            Dim ars As New ArrayList

            ars.Add(New SQL2.FieldValue("GUID", schemeGUID))
            ars.Add(New SQL2.FieldValue("Description", description))
            ars.Add(New SQL2.FieldValue("active", active))
            ars.Add(New SQL2.FieldValue("isBrand", isBrand))
            ars.Add(New SQL2.FieldValue("phoneId", phoneId))
            ars.Add(New SQL2.FieldValue("disablePoll", disablePoll))
            ars.Add(New SQL2.FieldValue("pollTimer", pollTimer))
            ars.Add(New SQL2.FieldValue("priorPoll", priorPoll))
            ars.Add(New SQL2.FieldValue("pollIndex", CInt(pollIndex)))
            ars.Add(New SQL2.FieldValue("setupTemplate", setupTemplate))
            ars.Add(New SQL2.FieldValue("brandId", brandId))
            ars.Add(New SQL2.FieldValue("ACSActive", ACSActive))
            ars.Add(New SQL2.FieldValue("ACSServer", ACSServer))
            ars.Add(New SQL2.FieldValue("maxLicences", maxLicences))
            ars.Add(New SQL2.FieldValue("validUntil", validUntil))
            ars.Add(New SQL2.FieldValue("trialDays", trialDays))
            ars.Add(New SQL2.FieldValue("forceDisplayName", forceDisplayName))
            ars.Add(New SQL2.FieldValue("forceUsername", forceUsername))
            ars.Add(New SQL2.FieldValue("forceAuthUsername", forceAuthUsername))
            ars.Add(New SQL2.FieldValue("forcePassword", forcePassword))
            ars.Add(New SQL2.FieldValue("fetchUrlSequence", CInt(fetchUrlSequence)))
            If saveDeleted Then
                ars.Add(New SQL2.FieldValue("Deleted", deleted))
            End If

            Return SQL2.SaveRow(dbTable, ars, "GUID", schemeGUID, False)
        End Function
    End Class
End Class
