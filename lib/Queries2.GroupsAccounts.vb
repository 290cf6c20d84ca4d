Imports Telerik.Web.UI
Imports HelpersObnorelPublic
Imports HelpersAutoprov

Partial Public Class Queries2

    Partial Public Class Groups
        ''' <summary>
        ''' Copies a group and its live accounts. It reads the group row by GUID. If the row exists,
        ''' it saves a copy under a new 32-character GUID in the same scheme. It then copies every
        ''' account with Deleted=0 into the new group and copies their credentials. The result is
        ''' True whether or not the source row was found.
        ''' </summary>
        Public Shared Function duplicateGroup(groupGUID As String) As Boolean
            Dim ro As DataRow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.Groups), groupGUID, "GUID", "")
            If ro IsNot Nothing Then
                ' grandpa_schemeGUID holds the source group's scheme, so the copy lands in the
                ' same scheme as the original.
                Dim newGroupGUID As String = "", newDescription As String = "", grandpa_schemeGUID As String
                grandpa_schemeGUID = ro("SchemeGUID")
                newGroupGUID = HelpersObnorelPublic.Common.NewGUID(32)
                ' The copy keeps the original description with " (BIS)" appended, so "Sales"
                ' becomes "Sales (BIS)".
                newDescription = ro("description") & " (BIS)"

                ' The group row is saved before any account is copied, so every copied account's
                ' GroupGUID already names an existing group. Active, priorPoll, pollIndex, params
                ' and deleted are taken unchanged from the source row.
                Queries2.Groups.Save(newGroupGUID, grandpa_schemeGUID, ro("active"), newDescription, _
                                    ro("priorPoll"), ro("pollIndex"), ro("params"), ro("deleted"), True)

                '#Duplicate Accounts from Old Scheme Groups
                Dim theTable As String = DB.GetTableName(AutoprovConsts.dbTables.Accounts)
                ' Accounts marked deleted are not copied; they stay only with the source group.
                Dim whereClause As String = String.Format("GroupGUID='{0}' AND Deleted=0", groupGUID)
                ' The two lists are parallel: position i in oldAccountGUIDs and position i in
                ' newAccountGUIDs describe the same account. DuplicateCredentials depends on this
                ' pairing.
                Dim oldAccountGUIDs As New ArrayList, newAccountGUIDs As New ArrayList, _
                    newGUID As String

                ' Each account adds one field list to fva, so all copies are written with a single
                ' SaveMultiRows call.
                Dim fva As List(Of List(Of SQL2.FieldValue)) = New List(Of List(Of SQL2.FieldValue)), _
                    fv As List(Of SQL2.FieldValue)
                ' If the group has no live accounts, the loop does not run and both lists stay
                ' empty. DuplicateCredentials then returns False before it queries anything.
                For Each r As DataRow In SQL2.SELECT_FROM_TABLE(theTable, whereClause, "").Rows
                    newGUID = HelpersObnorelPublic.Common.NewGUID(32)
                    oldAccountGUIDs.Add(r("GUID"))
                    newAccountGUIDs.Add(newGUID)

                    fv = New List(Of SQL2.FieldValue)
                    ' Only the columns listed here are passed for the copy; Deleted, for example,
                    ' is not among them.
                    fv.Add(New SQL2.FieldValue("GUID", newGUID))
                    ' SchemeGUID comes from the account row itself, not from the group row read
                    ' above.
                    fv.Add(New SQL2.FieldValue("SchemeGUID", r("schemeGUID")))
                    fv.Add(New SQL2.FieldValue("GroupGUID", newGroupGUID))
                    fv.Add(New SQL2.FieldValue("active", r("active")))
                    fv.Add(New SQL2.FieldValue("description", r("description")))
                    fv.Add(New SQL2.FieldValue("pollIndex", r("pollIndex")))
                    fv.Add(New SQL2.FieldValue("intUsername", r("intUsername")))
                    fv.Add(New SQL2.FieldValue("intPassword", r("intPassword")))
                    fv.Add(New SQL2.FieldValue("pcInfo", r("pcInfo")))
                    fv.Add(New SQL2.FieldValue("CostUnit", r("CostUnit")))
                    'append fieldValues to the list of rows
                    fva.Add(fv)
                Next
                ' All copied accounts are written in one call, keyed on the GUID column.
                SQL2.SaveMultiRows(theTable, fva, "GUID", GetType(String), True, 0)

                '#Duplicate Credentials
                Queries2.Accounts.DuplicateCredentials(oldAccountGUIDs, newAccountGUIDs)

            End If
            Return True
        End Function

        ''' <summary>
        ''' Deletes the group row, then every account whose GroupGUID matches, together with their
        ''' credentials. The result is True in every case; the outcomes of both calls are ignored.
        ''' </summary>
        Public Shared Function RemoveGroup(groupGUID As String) As Boolean
            Queries2.Common.DELETE_FROM_TABLE("Queries.Groups.RemoveGroup()", AutoprovConsts.dbTables.Groups, groupGUID, "GUID")
            Queries2.Accounts.RemoveAccounts_FromGroup(groupGUID)
            Return True
        End Function

    End Class

    Public Class Accounts
        ''' <summary>
        ''' These shared fields are evaluated once, when the class is first used. Several methods
        ''' below still call DB.GetTableName themselves.
        ''' </summary>
        Private Shared tableNameGroups As String = DB.GetTableName(AutoprovConsts.dbTables.Groups)
        Private Shared tableNameAccounts As String = DB.GetTableName(AutoprovConsts.dbTables.Accounts)
        Private Shared tableNameCredentials As String = DB.GetTableName(AutoprovConsts.dbTables.Credentials)


        ''' <summary>
        ''' Builds one field list and saves it as a row matched on the GUID column with accountGUID.
        ''' The intPassword and deleted columns are added only when their save flags are True.
        ''' Callers can therefore write an account without passing those two values. pollIndex is
        ''' stored as the integer value of the enum.
        ''' </summary>
        Public Shared Function Save( _
                                ByVal accountGUID As String, _
                                ByVal schemeGUID As String, _
                                ByVal groupGUID As String, _
                                ByVal active As Integer, _
                                ByVal description As String, _
                                ByVal pollIndex As AutoprovConsts.Polls, _
                                ByVal intUsername As String, _
                                ByVal intPassword As String, _
                                ByVal pcInfo As String, _
                                ByVal costUnit As String, _
                                ByVal saveIntPassword As Boolean, _
                                ByVal deleted As Integer, _
                                ByVal saveDeleted As Boolean _
                                ) As Boolean
            Dim fieldValues As New ArrayList
            fieldValues.Add(New SQL2.FieldValue("GUID", accountGUID))
            fieldValues.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            fieldValues.Add(New SQL2.FieldValue("GroupGUID", groupGUID))
            fieldValues.Add(New SQL2.FieldValue("active", active))
            fieldValues.Add(New SQL2.FieldValue("description", description))
            fieldValues.Add(New SQL2.FieldValue("pollIndex", CInt(pollIndex)))
            fieldValues.Add(New SQL2.FieldValue("intUsername", intUsername))
            ' When saveIntPassword is False, intPassword is left out of the field list and its
            ' value is never passed to SaveRow.
            If saveIntPassword Then
                fieldValues.Add(New SQL2.FieldValue("intPassword", intPassword))
            Else
            End If
            fieldValues.Add(New SQL2.FieldValue("pcInfo", pcInfo))
            fieldValues.Add(New SQL2.FieldValue("CostUnit", costUnit))
            If saveDeleted Then
                fieldValues.Add(New SQL2.FieldValue("deleted", deleted))
            Else

            End If
            ' duplicateAccount relies on this result to decide whether credentials are copied.
            Return SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.Accounts), fieldValues, "GUID", accountGUID, False)
        End Function

        ''' <summary>
        ''' Returns every account of the scheme and group, including deleted ones, with no ordering.
        ''' </summary>
        Public Shared Function getAccounts(schemeGUID As String, groupGUID As String) As DataTable
            Dim theSQL As New Text.StringBuilder
            theSQL.AppendFormat( _
                    "SELECT * FROM {0} WHERE SchemeGUID='{1}' AND GroupGUID='{2}'", _
                    DB.GetTableName(AutoprovConsts.dbTables.Accounts), schemeGUID, groupGUID)
            Return SQL2.GetDataTable(theSQL.ToString)
        End Function

        ''' <summary>
        ''' Returns a DataSet of three tables in a fixed order: the filtered accounts, the poll
        ''' choices and the scheme's groups. groupGUID is used only when withGroupGUID is True. A
        ''' filter applies only when its field is above 0 and its value is non-empty; otherwise a
        ''' non-empty alphaIndex narrows by description. When deletedAccounts is True, rows with
        ''' Deleted other than 0 are excluded.
        ''' </summary>
        Public Shared Function getAccounts( _
                                            schemeGUID As String, _
                                            groupGUID As String, _
                                            withGroupGUID As Boolean, _
                                            deletedAccounts As Boolean, _
                                            alphaIndex As String, _
                                            filter As Consts.Filter.Accounts) As DataSet
            Dim ds As New DataSet, dt As DataTable
            Dim sb As New Text.StringBuilder

            '### SQL for Accounts ###
            sb.AppendFormat( _
                    "SELECT * FROM {0}", _
                    DB.GetTableName(AutoprovConsts.dbTables.Accounts))
            ' The WHERE clause always starts with the scheme condition, so every later condition
            ' can simply begin with AND.
            sb.AppendFormat( _
                    " WHERE SchemeGUID='{0}'", schemeGUID)

            If withGroupGUID Then
                sb.AppendFormat( _
                                " AND GroupGUID='{0}'", _
                                groupGUID)
            End If

            'Filter
            If filter.field > 0 And filter.value > "" Then
                'Special Search
                Select Case filter.field
                    ' These two fields are columns of the credentials table, not the accounts
                    ' table. The matching AccountGUIDs are looked up first, and the accounts are
                    ' then limited to those GUIDs.
                    Case Consts.Filter.Accounts.fieldType.DisplayName, _
                         Consts.Filter.Accounts.fieldType.Username
                        Dim credentialsSQL As New Text.StringBuilder, guids As ArrayList
                        credentialsSQL.AppendFormat( _
                                        "SELECT AccountGUID FROM {0}", _
                                        DB.GetTableName(AutoprovConsts.dbTables.Credentials))
                        ' Single quotes in the search text are doubled, and the value is matched
                        ' as a substring on both sides.
                        credentialsSQL.AppendFormat( _
                                        " WHERE {0} LIKE '%{1}%'", _
                                        filter.field, filter.value.Replace("'", "''"))
                        guids = SQL2.GetArrayList(credentialsSQL)
                        ' When no credential matches, one empty entry is added so that the IN list
                        ' is never empty.
                        If guids.Count = 0 Then _
                            guids.Add("")
                        sb.AppendFormat( _
                                        " AND GUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(guids, ",", "'", "'"))
                    ' Every other filter field is matched as a substring directly on the accounts
                    ' table.
                    Case Else
                        sb.AppendFormat( _
                                        " AND {0} LIKE '%{1}%'", _
                                        filter.field, filter.value.Replace("'", "''"))
                End Select
            ElseIf alphaIndex > "" Then
                ' Used only when no filter applied. Because this is an ElseIf, an active filter
                ' overrides alphaIndex.
                sb.Append(Queries2.Common.AppendAlphaIndexSearch(alphaIndex, Queries2.Common.alphaIndexSearchFields.Description, True))
            Else

            End If

            ' The flag's name notwithstanding, True here removes deleted accounts from the result.
            If deletedAccounts Then
                sb.Append(" AND Deleted=0")
            End If

            ' ORDER BY must come after all WHERE conditions, so it is appended last.
            sb.Append(" ORDER BY Description ASC")
            dt = SQL2.GetDataTable(sb.ToString)
            ' boolActive mirrors the integer active column as a Boolean. CBool turns 0 into False
            ' and any other number into True, and it throws if active is DBNull.
            dt.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            For Each r As DataRow In dt.Rows
                r("boolActive") = CBool(r("active"))
            Next
            ds.Tables.Add(dt)

            '### SQL for Polls ###
            Dim dtPolls As DataTable = Converts.EnumToDataTable(GetType(AutoprovConsts.Polls), True)
            ' The enum is turned into a table, and the row whose name is PollOverview is removed.
            ' That member therefore never appears among the poll choices.
            Dim drPoll() As DataRow = dtPolls.Select( _
                String.Format("name='{0}'", [Enum].GetName(GetType(AutoprovConsts.Polls), AutoprovConsts.Polls.PollOverview)))
            If drPoll.Length > 0 Then
                dtPolls.Rows.Remove(drPoll(0))
            End If


            ds.Tables.Add(dtPolls)


            '#Get all Groups from this very Scheme
            ds.Tables.Add(Queries2.Groups.getGroups(schemeGUID, True))
            ' The names follow the order in which the tables were added, so callers can address a
            ' table by name or by index 0, 1 or 2.
            ds.Tables(0).TableName = "Accounts"
            ds.Tables(1).TableName = "Polls"
            ds.Tables(2).TableName = "Groups"
            Return ds
        End Function

        ''' <summary>
        ''' Returns two tables: the non-deleted accounts of the group ordered by Description, then
        ''' the credentials of exactly those accounts.
        ''' </summary>
        Public Shared Function getAcounts(groupGUID As String) As DataSet
            Dim tableAccounts As String = DB.GetTableName(AutoprovConsts.dbTables.Accounts)
            Dim tableCredentials As String = DB.GetTableName(AutoprovConsts.dbTables.Credentials)

            Dim whereGroups As String = String.Format( _
                "Deleted=0 AND GroupGUID='{0}'", _
                groupGUID)
            Dim dtAccounts As DataTable = SQL2.SELECT_FROM_TABLE( _
                                            tableAccounts, "*", "Description", _
                                            SQL2.OrderBY.ASC, whereGroups, 0)


            ' The account GUIDs are collected here to build the IN list for the credentials query.
            Dim accountGUIDs As New ArrayList
            For Each r As DataRow In dtAccounts.Rows
                accountGUIDs.Add(r("GUID"))
            Next

            'get Credentials
            Dim whereCredentials As String = String.Format( _
                "AccountGUID>'' AND AccountGUID IN ({0})", _
                IIf(accountGUIDs.Count = 0, "''", HelpersObnorelPublic.Common.ArrayToString(accountGUIDs, ",", "'", "'")))
            ' With no accounts, the clause becomes AccountGUID>'' AND AccountGUID IN (''), which
            ' matches no row, so an empty credentials table is returned. IIf evaluates both
            ' branches, so ArrayToString runs even on the empty list.
            Dim dtCredentials As DataTable = SQL2.SELECT_FROM_TABLE(tableCredentials, whereCredentials, "")

            Dim ds As New DataSet
            ds.Tables.Add(dtAccounts)
            ds.Tables.Add(dtCredentials)

            Return ds
        End Function

        ''' <summary>
        ''' Returns the GUIDs of non-deleted accounts. An empty schemeGUID or groupGUID drops that
        ''' condition, so passing both empty returns every non-deleted account.
        ''' </summary>
        Public Shared Function getAccountGUIDs(schemeGUID As String, groupGUID As String) As ArrayList
            Dim lstAccounts As New ArrayList, theSQL As New Text.StringBuilder
            theSQL.AppendFormat(
                    "SELECT GUID FROM `{0}`",
                    DB.GetTableName(AutoprovConsts.dbTables.Accounts))
            theSQL.Append(" WHERE Deleted=0")
            If schemeGUID > "" Then _
                theSQL.AppendFormat(" AND SchemeGUID='{0}'", schemeGUID)
            If groupGUID > "" Then theSQL.AppendFormat(" AND GroupGUID='{0}'", groupGUID)


            Return SQL2.GetArrayList(theSQL)

        End Function

        ''' <summary>
        ''' Detaches the account by setting GroupGUID to an empty string. The account row and its
        ''' credentials remain.
        ''' </summary>
        Public Shared Function unlinkAccount(accountGUID As String) As Boolean
            Dim theSQL As String = String.Format("UPDATE {0} SET GroupGUID='' WHERE GUID='{1}'", _
                                                 DB.GetTableName(AutoprovConsts.dbTables.Accounts), accountGUID)
            Return SQL2.ExecuteCommand(theSQL)
        End Function

        ''' <summary>
        ''' Moves the account by rewriting GroupGUID only; its credentials stay attached through
        ''' AccountGUID.
        ''' </summary>
        Public Shared Function reassignAccount(accountGUID As String, newGroupGUID As String) As Boolean
            Dim theSQL As String = String.Format("UPDATE {0} SET GroupGUID='{1}' WHERE GUID='{2}'", _
                                                 DB.GetTableName(AutoprovConsts.dbTables.Accounts), newGroupGUID, accountGUID)
            Return SQL2.ExecuteCommand(theSQL)
        End Function


        ''' <summary>
        ''' Copies one account within its own scheme and group. The copy gets a new GUID and "
        ''' (BIS)" appended to its description. Both flags are True, so intPassword and deleted are
        ''' copied too. Credentials are copied only if Save reports success. The result is True in
        ''' every case.
        ''' </summary>
        Public Shared Function duplicateAccount(accountGUID As String) As Boolean
            Dim ro As DataRow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(AutoprovConsts.dbTables.Accounts), accountGUID, "GUID", "")
            If ro IsNot Nothing Then
                Dim schemeGUID As String = ro("SchemeGUID"), groupGUID As String
                groupGUID = ro("GroupGUID")
                Dim newAccountGUID As String = HelpersObnorelPublic.Common.NewGUID(32), newDescription As String = ro("description") & " (BIS)"
                If Queries2.Accounts.Save(newAccountGUID, schemeGUID, groupGUID, ro("active"), _
                                          newDescription, ro("pollIndex"), ro("intUsername"), ro("intPassword"), _
                                          ro("pcInfo"), ro("costUnit"), True, ro("deleted"), True) Then
                    Queries2.Accounts.DuplicateCredentials( _
                                        New ArrayList From {accountGUID}, New ArrayList From {newAccountGUID})
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Deletes the account row, then every credential row whose AccountGUID matches. The result
        ''' is True whatever the two deletes report.
        ''' </summary>
        Public Shared Function RemoveAccount(accountGUID As String) As Boolean
            Queries2.Common.DELETE_FROM_TABLE("Queries.Accounts.RemoveAccount()", AutoprovConsts.dbTables.Accounts, accountGUID, "GUID")
            Queries2.Common.DELETE_FROM_TABLE("Queries.Accounts.RemoveAccount()", AutoprovConsts.dbTables.Credentials, accountGUID, "AccountGUID")
            Return True
        End Function

        ''' <summary>
        ''' The GUIDs are read before the delete because the credentials query needs them once the
        ''' account rows are gone. No Deleted filter is applied, so credentials of deleted accounts
        ''' are removed as well. Credentials are removed only if the account delete reports success
        ''' and at least one GUID was found. The result is always True.
        ''' </summary>
        Public Shared Function RemoveAccounts_FromScheme(schemeGUID As String) As Boolean
            'First read all Account GUIDs
            Dim tableAccounts As String = DB.GetTableName(AutoprovConsts.dbTables.Accounts)
            Dim theSQL As String = String.Format( _
                                "SELECT GUID FROM `{0}` WHERE SchemeGUID='{1}'", _
                                tableAccounts, schemeGUID)
            Dim accountGUIDs As ArrayList = SQL2.GetArrayList(theSQL)

            'Second remove all Accounts
            If Queries2.Common.DELETE_FROM_TABLE( _
                                "Queries.Accounts.RemoveAccounts_FromScheme()", _
                                AutoprovConsts.dbTables.Accounts, schemeGUID, "SchemeGUID") Then
                'accounts removed
                'remove all credentials from accounts
                If accountGUIDs.Count > 0 Then
                    ' tableAccounts is reused here to hold the credentials table name.
                    tableAccounts = DB.GetTableName(AutoprovConsts.dbTables.Credentials)
                    Dim accountGUIDsAsString As String = HelpersObnorelPublic.Common.ArrayToString(accountGUIDs, ",", "'", "'")
                    theSQL = String.Format( _
                                 "DELETE FROM `{0}` WHERE AccountGUID IN ({1})", _
                                 tableAccounts, accountGUIDsAsString)
                    SQL2.ExecuteCommand(theSQL)
                End If
            Else

            End If

            Return True
        End Function


        ''' <summary>
        ''' Same sequence as RemoveAccounts_FromScheme, but selected by GroupGUID. Account GUIDs are
        ''' read first, accounts are deleted next, and credentials are deleted only when the account
        ''' delete succeeds and the list is non-empty.
        ''' </summary>
        Public Shared Function RemoveAccounts_FromGroup(groupGUID As String) As Boolean
            'First read all Account GUIDs
            Dim tableAccounts As String = DB.GetTableName(AutoprovConsts.dbTables.Accounts)
            Dim theSQL As String = String.Format( _
                                "SELECT GUID FROM `{0}` WHERE GroupGUID='{1}'", _
                                tableAccounts, groupGUID)
            Dim accountGUIDs As ArrayList = SQL2.GetArrayList(theSQL)

            'Second remove all Accounts
            If Queries2.Common.DELETE_FROM_TABLE( _
                                "Queries.Accounts.RemoveAccounts_FromGroup()", _
                                AutoprovConsts.dbTables.Accounts, groupGUID, "GroupGUID") Then
                'accounts removed
                'remove all credentials from accounts
                If accountGUIDs.Count > 0 Then
                    tableAccounts = DB.GetTableName(AutoprovConsts.dbTables.Credentials)
                    Dim accountGUIDsAsString As String = HelpersObnorelPublic.Common.ArrayToString(accountGUIDs, ",", "'", "'")
                    theSQL = String.Format( _
                                 "DELETE FROM `{0}` WHERE AccountGUID IN ({1})", _
                                 tableAccounts, accountGUIDsAsString)
                    SQL2.ExecuteCommand(theSQL)
                End If
            Else

            End If

            Return True
        End Function

        ''' <summary>
        ''' Deletes only those given accounts that really belong to the group, along with their
        ''' credentials. It returns True when the account DELETE command succeeds and False
        ''' otherwise.
        ''' </summary>
        Public Shared Function RemoveAccounts_FromGroup( _
                                groupGUID As String, _
                                accountGUIDs As ArrayList) As Boolean
            Dim theSQL As String = ""
            ' An empty input list becomes '' so that the IN clause stays valid SQL.
            Dim accountGuidList As String = IIf(accountGUIDs.Count = 0, "''", HelpersObnorelPublic.Common.ArrayToString(accountGUIDs, ",", "'", "'"))

            '#Read the GUIDs of the accounts to make sure they all exist again
            theSQL = String.Format( _
                        "SELECT GUID FROM {0} WHERE GroupGUID='{1}' AND GUID IN ({2})", _
                        tableNameAccounts, groupGUID, accountGuidList)
            ' Clear empties the caller's own ArrayList. The next line rebinds only the local
            ' parameter, so the caller's list is left empty.
            accountGUIDs.Clear()
            accountGUIDs = SQL2.GetArrayList(theSQL)

            '#First remove accounts
            accountGuidList = IIf(accountGUIDs.Count = 0, "''", HelpersObnorelPublic.Common.ArrayToString(accountGUIDs, ",", "'", "'"))
            ' If none of the given GUIDs are in the group, this runs DELETE ... IN (''), which can
            ' only match rows whose GUID is empty.
            theSQL = String.Format( _
                        "DELETE FROM {0} WHERE GUID IN ({1})", _
                        tableNameAccounts, accountGuidList)
            If SQL2.ExecuteCommand(theSQL) Then
                '#Remove linked credentials
                If accountGUIDs.Count > 0 Then
                    theSQL = String.Format( _
                                "DELETE FROM `{0}` WHERE AccountGUID IN ({1})", _
                                tableNameCredentials, accountGuidList)
                    SQL2.ExecuteCommand(theSQL)
                End If

                Return True
            Else

            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns exactly maxProxies+1 rows, one for each CredentialsIndex from 0 to maxProxies.
        ''' Stored rows fill their own slot, and gaps get blank rows with new GUIDs that exist only
        ''' in the returned table. For example, with maxProxies=2 and stored indexes 0, 2 and 5, the
        ''' result is stored 0, blank 1 and stored 2; index 5 is dropped. A negative maxProxies
        ''' gives an empty table.
        ''' </summary>
        Public Shared Function getCredentials(accountGUID As String, maxProxies As Integer) As DataTable
            Dim tableCredentials As String = DB.GetTableName(AutoprovConsts.dbTables.Credentials)
            Dim whereCredentials As String = String.Format( _
                                        "AccountGUID='{0}'", _
                                        accountGUID)
            Dim dt As DataTable = _
                    SQL2.SELECT_FROM_TABLE( _
                            tableCredentials, "*", "CredentialsIndex", SQL2.OrderBY.ASC, whereCredentials, 0)

            '######################
            ' Modify the table so that it always has the same number of rows
            Dim newDt As DataTable = dt.Clone()
            ' If two stored rows share an index, only the first one found is imported.
            For i = 0 To maxProxies
                Dim dr() As DataRow = dt.Select( _
                        String.Format("CredentialsIndex={0}", i))
                '#Check if this proxy exists
                If dr.Length > 0 Then
                    newDt.ImportRow(dr(0))
                Else
                    ' The placeholder has the same columns as the stored table because newDt was
                    ' cloned from it.
                    Dim newDr As DataRow = newDt.NewRow()
                    newDr("GUID") = HelpersObnorelPublic.Common.NewGUID(32)
                    newDr("CredentialsIndex") = i
                    newDr("DisplayName") = ""
                    newDr("Username") = ""
                    newDr("AuthUsername") = ""
                    newDr("Password") = ""

                    newDt.Rows.Add(newDr)
                End If
            Next
            ' Trims from the end until no more than maxProxies+1 rows remain.
            Do While newDt.Rows.Count > (maxProxies + 1)
                newDt.Rows.RemoveAt(newDt.Rows.Count - 1)
            Loop
            '######################

            Return newDt
        End Function

        ''' <summary>
        ''' Writes one credential row matched on theGUID. All seven columns are always passed.
        ''' </summary>
        Public Shared Function SaveCredentials( _
                                ByVal theGUID As String, _
                                ByVal accountGUID As String, _
                                ByVal credentialsIndex As Integer, _
                                ByVal displayName As String, _
                                ByVal username As String, _
                                ByVal authUsername As String, _
                                ByVal password As String _
                                ) As Boolean
            Dim fieldValues As New ArrayList
            fieldValues.Add(New SQL2.FieldValue("GUID", theGUID))
            fieldValues.Add(New SQL2.FieldValue("AccountGUID", accountGUID))
            fieldValues.Add(New SQL2.FieldValue("CredentialsIndex", credentialsIndex))
            fieldValues.Add(New SQL2.FieldValue("DisplayName", displayName))
            fieldValues.Add(New SQL2.FieldValue("Username", username))
            fieldValues.Add(New SQL2.FieldValue("AuthUsername", authUsername))
            fieldValues.Add(New SQL2.FieldValue("Password", password))
            Return SQL2.SaveRow(DB.GetTableName(AutoprovConsts.dbTables.Credentials), fieldValues, "GUID", theGUID, False)
        End Function

        ''' <summary>
        ''' Copies the credentials of each account in accountGUIDs to the account at the same
        ''' position in newAccountGUIDs. It returns False without querying when either list is
        ''' Nothing, when the old list is empty, or when the two counts differ.
        ''' </summary>
        Public Shared Function DuplicateCredentials(accountGUIDs As ArrayList, newAccountGUIDs As ArrayList) As Boolean
            If accountGUIDs Is Nothing = True Or newAccountGUIDs Is Nothing = True Then _
                Return False
            If accountGUIDs.Count = 0 Or accountGUIDs.Count <> newAccountGUIDs.Count Then _
                Return False
            Dim theTable As String = DB.GetTableName(AutoprovConsts.dbTables.Credentials)

            Dim whereClause As String = String.Format("AccountGUID IN ({0})", HelpersObnorelPublic.Common.ArrayToString(accountGUIDs, ",", "'", "'"))
            Dim fva As List(Of List(Of SQL2.FieldValue)) = New List(Of List(Of SQL2.FieldValue)), _
                    fv As List(Of SQL2.FieldValue), newAccountGUID As String
            For Each r As DataRow In SQL2.SELECT_FROM_TABLE(theTable, whereClause, "").Rows
                ' The new owner is found by position. With old {A,B} and new {X,Y}, a credential
                ' of B becomes a credential of Y.
                newAccountGUID = newAccountGUIDs(accountGUIDs.IndexOf(r("AccountGUID")))

                fv = New List(Of SQL2.FieldValue)
                ' No GUID is placed in the field list; the save call below is told that the key
                ' column is GUID, of type String.
                fv.Add(New SQL2.FieldValue("AccountGUID", newAccountGUID))
                fv.Add(New SQL2.FieldValue("CredentialsIndex", r("CredentialsIndex")))
                fv.Add(New SQL2.FieldValue("DisplayName", r("DisplayName")))
                fv.Add(New SQL2.FieldValue("Username", r("Username")))
                fv.Add(New SQL2.FieldValue("AuthUsername", r("AuthUsername")))
                fv.Add(New SQL2.FieldValue("Password", r("Password")))
                fva.Add(fv)
            Next

            ' All copied credential rows are saved in one call, and its result is returned.
            Return SQL2.SaveMultiRows(theTable, fva, "GUID", GetType(String), True, 0)
        End Function

    End Class

    Partial Public Class Contacts
        ''' <summary>
        ''' Both table names are resolved once, when Contacts is first used.
        ''' </summary>
        Private Shared db_contacts As String = DB.GetTableName(AutoprovConsts.dbTables.Contacts)
        Private Shared db_contact_groups As String = DB.GetTableName(AutoprovConsts.dbTables.ContactGroups)

    End Class

End Class
