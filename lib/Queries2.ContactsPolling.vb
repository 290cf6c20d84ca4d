' Serves the contacts screen and poll monitoring by building SQL filters, reading and writing
' contact, group and poll tables through the SQL2 helpers, and shaping the results into
' DataTables. GetContacts is the main read path: it filters contacts, then adds the tables from
' GetGroups and GetProxies to one DataSet in a fixed order. GetGroups can also write, because it
' inserts any of the six system groups a scheme lacks before returning the list. The save and
' import methods turn arguments into FieldValue lists keyed on the GUID column. Polling counts
' recent poll requests per active licence and lists the poll counters.
Imports System.Data.SqlClient
Imports HelpersAutoprov
Imports HelpersObnorelPublic
Imports Telerik.Web.UI

Partial Public Class Queries2

    Partial Public Class Contacts

        ''' <summary>
        ''' Returns every group of the scheme with the six system groups first, ordered by
        ''' ExternGUID, followed by user groups ordered by Designation, and creates any system group
        ''' the scheme lacks.
        ''' </summary>
        Public Shared Function GetGroups(schemeGUID As String) As DataTable
            Dim dbTable_contact_groups As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.contact_groups)

            ' first create the 6 system groups with there GUID for compatibility reasons
            Dim dt_groups = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(dbTable_contact_groups, String.Format("SchemeGUID='{0}'", If(schemeGUID, "").Replace("'", "''")), "")

            Dim list_allgroups As List(Of AutoprovLibs.v2.Structures.DB.ContactGroup) = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ContactGroup)(dt_groups)

            ' separate system groups and user defined groups
            Dim list_sysgroups = (From x In list_allgroups Where x.ExternGUID.StartsWith("{00000000-0000-0000-0001") Order By x.ExternGUID).ToList
            Dim list_usergroups = (From x In list_allgroups Where Not x.ExternGUID.StartsWith("{00000000-0000-0000-0001") Order By x.Designation).ToList

            ' loooking for missing system groups GUID for that scheme
            Dim arr_sysguids() As String = {"{00000000-0000-0000-0001-000000000001}", _
                                "{00000000-0000-0000-0001-000000000002}", _
                                "{00000000-0000-0000-0001-000000000003}", _
                                "{00000000-0000-0000-0001-000000000004}", _
                                "{00000000-0000-0000-0001-000000000005}", _
                                "{00000000-0000-0000-0001-000000000006}"}
            ' Matched to arr_sysguids by index, so both arrays must keep the same length and
            ' order.
            Dim groupnames() As String = {"User", "Friends", "Family", "Business", "Private", "Leisure time"}

            ' Collects one field list per missing system group so they can all be written in a
            ' single UpdateMultiRows call.
            Dim frags As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))

            For i = 0 To arr_sysguids.Length - 1
                ' Find returns Nothing when no loaded system group carries this ExternGUID, which
                ' marks the group as missing.
                Dim sys = list_sysgroups.Find(Function(x) x.ExternGUID = arr_sysguids(i))
                If sys Is Nothing Then
                    Dim frag As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                    Dim newGUID = HelpersObnorelPublic.Common.NewGUID(32)
                    frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("GUID", newGUID))
                    frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("ExternGUID", arr_sysguids(i)))
                    frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
                    ' New system groups are stored as not persistent, read-only and collapsed, the
                    ' same flags the in-memory copy below receives.
                    frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Persistent", 0))
                    frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("ReadOnly", 1))
                    frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Expanded", 0))
                    frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Designation", groupnames(i)))

                    frags.Add(frag)

                    ' Adds the new group to the in-memory list as well, so the returned table
                    ' includes it without reading the table again.
                    list_sysgroups.Add(New AutoprovLibs.v2.Structures.DB.ContactGroup() With {.GUID = newGUID, _
                                                                                             .ExternGUID = arr_sysguids(i), _
                                                                                             .SchemeGUID = schemeGUID, _
                                                                                             .Designation = groupnames(i), _
                                                                                             .Persistent = False, _
                                                                                             .ReadOnly = True, _
                                                                                             .Expanded = False})

                End If
            Next

            ' The database is only touched when something was missing, and the list is sorted
            ' again because new groups were appended at its end. For example, if only the groups
            ' ending in 2 and 5 exist, groups 1, 3, 4 and 6 are created and the sort restores the
            ' order 1 to 6.
            If frags.Count > 0 Then
                HelpersObnorelPublic.SQL2.UpdateMultiRows(dbTable_contact_groups, frags, "GUID", GetType(String), 0)

                list_sysgroups = (From x In list_sysgroups Order By x.ExternGUID).ToList
            End If


            ' System groups always come before user groups because the two lists are concatenated,
            ' not sorted together.
            Dim newlist = list_sysgroups.Concat(list_usergroups).ToList

            Return HelpersObnorelPublic.Data.ListToDataTable(newlist, "")
        End Function

        ''' <summary>
        ''' Builds a value/text list of proxy slots for a dropdown, with one row per slot from -1 up
        ''' to the scheme's maximum proxy count, inclusive.
        ''' </summary>
        Public Shared Function GetProxies(schemeGUID As String) As DataTable

            Dim maxProxies = Queries2.Params.getParamValue_MaxProxies(schemeGUID)

            ' Loads the scheme's service parameters once; each slot's Realm is then read from this
            ' set instead of from the database.
            Dim s = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.Service)

            Dim dt As DataTable = New DataTable
            dt.Columns.Add(New DataColumn("value", GetType(Integer)))
            dt.Columns.Add(New DataColumn("text", GetType(String)))

            ' With maxProxies = 2 the loop makes four rows: -1, 0, 1 and 2.
            For i As Integer = -1 To maxProxies
                Dim dr As DataRow = dt.NewRow()
                Dim path = String.Format("\Accounts\Account_{0}\Realm", i)
                Dim txt = HelpersAutoprov.Params.GetParamValue(s, path, HelpersAutoprov.Params.paramsListDelimiter.CrLf)
                ' A slot without a Realm is labelled "Proxy n". Slot -1 keeps whatever text it
                ' has, even when it is empty.
                If (txt = "" And i > -1) Then
                    txt = String.Format("Proxy {0}", i)
                End If
                ' Slot -1 is given the value -99 instead of -1; all other slots use their own
                ' index as the value.
                dr("value") = IIf(i = -1, -99, i)
                dr("text") = txt
                dt.Rows.Add(dr)
            Next

            Return dt
        End Function

        ''' <summary>
        ''' Returns a DataSet with contacts, groups and proxies, whose tables are named by the three
        ''' dm arguments so callers can bind to them by name.
        ''' </summary>
        Public Shared Function GetContacts(schemeGUID As String, _
                                      dmContacts As String, _
                                      dmGroups As String, _
                                      dmProxies As String, _
                                      filter As Consts.Filter.Contacts) As DataSet

            Dim dbName As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.contact_groups)
            Dim dbTable = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.contacts)
            Dim queryWhere = String.Format("SchemeGUID='{0}'", If(schemeGUID, "").Replace("'", "''"))


            Dim queryWhereContacts As New Text.StringBuilder
            ' All contact filters are added with AND to this scheme condition, so a query never
            ' returns contacts from another scheme.
            queryWhereContacts.AppendFormat("SchemeGUID='{0}'", If(schemeGUID, "").Replace("'", "''"))

            If Not filter Is Nothing Then
                ' A Nothing or empty filter value is not greater than "" in VB string comparison,
                ' so no text condition is added.
                If filter.value > "" Then
                    Dim filterValue = filter.value.Replace("'", "''")
                    ' Only the chosen field gets a condition. Each one is a substring LIKE match,
                    ' and for Name and PhoneNumber it is ORed across several columns.
                    Select Case filter.field
                        Case Consts.Filter.Contacts.fieldType.Name
                            queryWhereContacts.AppendFormat(" AND (Firstname LIKE '%{0}%' OR Lastname LIKE '%{0}%' OR Company LIKE '%{0}%')", filterValue)

                        Case Consts.Filter.Contacts.fieldType.PhoneNumber
                            queryWhereContacts.AppendFormat(" AND (Phone1 LIKE '%{0}%' OR Phone2 LIKE '%{0}%' OR Phone3 LIKE '%{0}%' OR Phone4 LIKE '%{0}%')", filterValue)

                        Case Consts.Filter.Contacts.fieldType.Entity
                            queryWhereContacts.AppendFormat(" AND Entity LIKE '%{0}%'", filterValue)

                        Case Consts.Filter.Contacts.fieldType.AccountSlot
                            queryWhereContacts.AppendFormat(" AND AccountSlot LIKE '%{0}%'", filterValue)

                    End Select
                End If

                ' The group filter is independent of the text filter and narrows the result to one
                ' exact GroupGUID.
                If filter.group > "" Then
                    queryWhereContacts.AppendFormat(" AND GroupGUID='{0}'", filter.group.Replace("'", "''"))
                End If
            End If

            ' Contacts are sorted by Lastname in descending order.
            Dim dCons = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(dbTable, "*", "Lastname", HelpersObnorelPublic.SQL2.OrderBY.DESC, queryWhereContacts.ToString(), 0)

            ' Adds a typed Boolean copy of IsPresenceRelevant for UI binding; the original column
            ' stays unchanged.
            dCons.Columns.Add(New DataColumn("bool_IsPresenceRelevant", GetType(Boolean)))
            For Each drCon As DataRow In dCons.Rows
                drCon("bool_IsPresenceRelevant") = CBool(drCon("IsPresenceRelevant"))
            Next

            ' The tables must be added in this order because they are renamed below by index 0, 1
            ' and 2. GetGroups may also insert missing system groups as a side effect.
            Dim ds As DataSet = New DataSet
            ds.Tables.Add(dCons)
            ds.Tables.Add(GetGroups(schemeGUID))
            ds.Tables.Add(GetProxies(schemeGUID))
            ds.Tables(0).TableName = dmContacts
            ds.Tables(1).TableName = dmGroups
            ds.Tables(2).TableName = dmProxies

            Return ds
        End Function

        ''' <summary>
        ''' Reads one contact row by matching contactGUID against the GUID column.
        ''' </summary>
        Public Shared Function GetContact(contactGUID As String) As DataRow
            Dim dbTable = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.contacts)

            Return HelpersObnorelPublic.SQL2.SELECT_ROW_FROM_TABLE(dbTable, contactGUID, "GUID", "")
        End Function

        ''' <summary>
        ''' Writes a group row keyed on groupGUID and returns the SaveRow result.
        ''' </summary>
        Public Shared Function SaveGroup(groupGUID As String, externGUID As String, schemeGUID As String, persistent As Integer, [readOnly] As Integer, expanded As Integer, designation As String) As Boolean
            Dim arrFieldValues As New ArrayList

            ' A new registry-style GUID is generated only when no ExternGUID is given, so existing
            ' external IDs are kept on update.
            If externGUID = "" Then
                externGUID = HelpersObnorelPublic.Common.NewGUID_Registry
            End If

            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("ExternGUID", externGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Persistent", persistent))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("ReadOnly", [readOnly]))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Expanded", expanded))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Designation", designation))

            Return HelpersObnorelPublic.SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.contact_groups), arrFieldValues, "GUID", groupGUID, False)
        End Function

        ''' <summary>
        ''' Writes a contact row keyed on contactGUID. ExternGUID is generated when empty, the same
        ''' way as in SaveGroup.
        ''' </summary>
        Public Shared Function SaveContact(contactGUID As String, externGUID As String, schemeGUID As String, groupGUID As String, persistent As Integer, [readOnly] As Integer, firstname As String, lastname As String, company As String, position As String, email As String, SDI As Integer, street As String, zip As String, city As String, country As String, phone1 As String, phone2 As String, phone3 As String, phone4 As String, entity As String, accountSlot As String, isPresenceRelevant As String, remark As String) As Boolean
            Dim dbTable = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.contacts)

            Dim arrFieldValues As New ArrayList

            If externGUID = "" Then
                externGUID = HelpersObnorelPublic.Common.NewGUID_Registry
            End If

            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("ExternGUID", externGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("GroupGUID", groupGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Persistent", persistent))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("ReadOnly", [readOnly]))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Firstname", firstname))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Lastname", lastname))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Company", company))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Position", position))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Email", email))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("SDI", SDI))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Street", street))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Zip", zip))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("City", city))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Country", country))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone1", phone1))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone2", phone2))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone3", phone3))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone4", phone4))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Entity", entity))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("AccountSlot", accountSlot))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("IsPresenceRelevant", isPresenceRelevant))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("Remark", remark))

            Return HelpersObnorelPublic.SQL2.SaveRow(dbTable, arrFieldValues, "GUID", contactGUID, False)
        End Function

        ''' <summary>
        ''' Resolves a group's internal GUID from its scheme and ExternGUID, and creates the group
        ''' when none matches.
        ''' </summary>
        Public Shared Function GetGroupGUID(schemeGUID As String, externGUID As String) As String
            Dim q = String.Format("SchemeGUID='{0}' AND ExternGUID='{1}'", If(schemeGUID, "").Replace("'", "''"), If(externGUID, "").Replace("'", "''"))
            ' When no row matches, the scalar is Nothing, which CStr keeps and VB treats as equal
            ' to "" in the test below.
            Dim groupGUID As String = CStr(HelpersObnorelPublic.SQL2.SELECT_SCALAR_FROM_TABLE(db_contact_groups, "GUID", q, GetType(String)))

            If groupGUID = "" Then
                ' The new group gets a fresh GUID, all flags set to 0 and the name "New group".
                ' The same GUID is returned, so callers can use it at once.
                groupGUID = HelpersObnorelPublic.Common.NewGUID(32)
                SaveGroup(groupGUID, externGUID, schemeGUID, 0, 0, 0, "New group")
            End If

            Return groupGUID
        End Function

        ''' <summary>
        ''' Turns each contact into one field list and writes them all with one SaveMultiRows call
        ''' on the GUID key.
        ''' </summary>
        Public Shared Function ImportContacts(contacts As Generic.List(Of AutoprovLibs.v2.Structures.DB.Contact)) As Boolean

            Dim frags As Generic.List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue)) = New Generic.List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))

            For Each contact As AutoprovLibs.v2.Structures.DB.Contact In contacts
                ' The field list has no GUID field, so the contact's own GUID value is not passed
                ' in the fragment.
                Dim Frag As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", contact.SchemeGUID))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("GroupGUID", contact.GroupGUID))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("ExternGUID", contact.ExternGUID))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Persistent", contact.Persistent))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("ReadOnly", contact.ReadOnly))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Firstname", contact.Firstname))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Lastname", contact.Lastname))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Company", contact.Company))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Position", contact.Position))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Email", contact.Email))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("SDI", contact.SDI))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Street", contact.Street))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Zip", contact.Zip))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("City", contact.City))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Country", contact.Country))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone1", contact.Phone1))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone2", contact.Phone2))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone3", contact.Phone3))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Phone4", contact.Phone4))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Entity", contact.Entity))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("AccountSlot", contact.AccountSlot))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("IsPresenceRelevant", contact.IsPresenceRelevant))
                Frag.Add(New HelpersObnorelPublic.SQL2.FieldValue("Remark", contact.Remark))
                frags.Add(Frag)
            Next

            Return HelpersObnorelPublic.SQL2.SaveMultiRows(db_contacts, frags, "GUID", GetType(String), True, 0)

        End Function

    End Class

    ''' <summary>
    ''' Queries for monitoring polling activity per licence and for reading the stored poll
    ''' counters.
    ''' </summary>
    Public Class Polling

        ''' <summary>
        ''' The table name is resolved once, when the class is first used, and then shared by every
        ''' call.
        ''' </summary>
        Private Shared pDB_pollCounter As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.pollCounter)

        ''' <summary>
        ''' Returns one row per scheme that has poll requests within its poll window, with the
        ''' columns SchemeGUID and ActivePolls. Schemes without recent requests are absent from the
        ''' result.
        ''' </summary>
        Public Shared Function GetActivePollsCounts(licPollTimer As Integer) As DataTable
            Dim dbType As HelpersObnorelPublic.SQL2.dbTypes = HelpersObnorelPublic.SQL2.GetDbType

            Dim dbLicences = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.alvatorLicences)

            ' =====================================================================
            ' get all active accounts and their scheme which have recived a request
            Dim fields = "GUID, pollTimer"

            Dim queryWhere As New Text.StringBuilder
            ' A licence counts when it is active, not deleted, and its ValidUntil equals the fixed
            ' date built below or is today or later. The date literal syntax depends on the
            ' database type.
            queryWhere.Append("Active=1 AND Deleted=0")
            queryWhere.Append(" AND (")
            If dbType = HelpersObnorelPublic.SQL2.dbTypes.mySql Then
                queryWhere.AppendFormat(" ValidUntil='{0}' OR ValidUntil>='{1}'", HelpersObnorelPublic.Common.MySqlDate(New Date(1899, 12, 31), False), _
                                        HelpersObnorelPublic.Common.MySqlDate(Today, False))
            ElseIf dbType = HelpersObnorelPublic.SQL2.dbTypes.oleDb Then
                queryWhere.AppendFormat(" ValidUntil=#{0}# OR ValidUntil>=#{1}#", HelpersObnorelPublic.Common.OleDbDate(New Date(1899, 12, 31), False), _
                                        HelpersObnorelPublic.Common.OleDbDate(Today, False))
            ElseIf dbType = HelpersObnorelPublic.SQL2.dbTypes.sqLite Then
                queryWhere.AppendFormat(" ValidUntil={0} OR ValidUntil>={1}", HelpersObnorelPublic.Common.SQLiteDate(New Date(1899, 12, 31)), _
                                        HelpersObnorelPublic.Common.SQLiteDate(Today))
            End If
            queryWhere.Append(")")
            Dim dt = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(dbLicences, _
                                                           fields, "", HelpersObnorelPublic.SQL2.OrderBY.ASC, queryWhere.ToString, 0)

            ' =====================================================================
            ' count all accounts and their scheme which have recived a request for a certain scheme
            Dim pollTmr As Integer
            ' cnt starts at -1 so the first licence opens its clause with "(" and later ones with
            ' " OR (".
            Dim cnt = -1

            Dim qExists As New Text.StringBuilder
            qExists.Append("SELECT SchemeGUID, COUNT(*) AS ActivePolls FROM ninja_poll_requests")
            qExists.Append(" WHERE (")
            For Each dr As DataRow In dt.Rows
                pollTmr = dr("PollTimer")
                ' A PollTimer of 0 falls back to the licence-wide licPollTimer.
                If pollTmr = 0 Then pollTmr = licPollTimer
                ' The window reaches five seconds beyond the poll interval. For example, with a
                ' timer of 60, a request counts when its PollDate is later than now minus 65
                ' seconds.
                Dim maxPollDate = Now.AddSeconds(-pollTmr - 5)

                cnt += 1
                qExists.Append(IIf(cnt = 0, "(", " OR ("))
                ' The licence GUID is matched against the SchemeGUID column of the request table.
                qExists.AppendFormat("SchemeGUID='{0}' AND ", dr("GUID").ToString().Replace("'", "''"))
                If dbType = HelpersObnorelPublic.SQL2.dbTypes.mySql Then
                    qExists.AppendFormat(" PollDate>'{0}'", HelpersObnorelPublic.Common.MySqlDate(maxPollDate, True))
                ElseIf dbType = HelpersObnorelPublic.SQL2.dbTypes.oleDb Then
                    qExists.AppendFormat(" PollDate>#{0}#", HelpersObnorelPublic.Common.OleDbDate(maxPollDate, True))
                ElseIf dbType = HelpersObnorelPublic.SQL2.dbTypes.sqLite Then
                    qExists.AppendFormat(" PollDate>{0}", HelpersObnorelPublic.Common.SQLiteDate(maxPollDate))
                End If

                qExists.Append(")")
            Next
            ' When no licence qualifies, this condition keeps the WHERE clause from being empty.
            If cnt = -1 Then qExists.Append("LICID=''")
            qExists.Append(")")

            qExists.Append(" GROUP BY SchemeGUID")

            Return HelpersObnorelPublic.SQL2.GetDataTable(qExists)
        End Function

        ''' <summary>
        ''' Returns all poll counter rows, newest CreatedDate first, with no filter.
        ''' </summary>
        Public Shared Function GetPollCounters() As DataTable
            Dim fields As String = "SchemeGUID, PollCount, CreatedDate"
            Dim where As String = ""
            Return HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(pDB_pollCounter, fields, "CreatedDate", HelpersObnorelPublic.SQL2.OrderBY.DESC, where, 0)
        End Function

    End Class

End Class
