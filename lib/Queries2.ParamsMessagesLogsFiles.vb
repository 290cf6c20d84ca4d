' Data-access helpers for poll message editors, parameter sets, messages, forms, logs, recent poll
' requests and stored files. Every Save builds a list of FieldValue pairs and hands it to
' SQL2.SaveRow, keyed on the row's GUID. Reads build WHERE text with single quotes doubled in the
' passed GUIDs and names. Parameter sets are stored twice, as plain text and AES-encrypted with an
' internal key, and reads return the decrypted copy except for a fixed list of schemes.
' getParamValue looks in ContextParams, then System, then the template XML, and the messages read
' seeds missing entries from a serialized base configuration file before returning the table.
Imports HelpersAutoprov.DB
Imports AutoprovConsts
Imports AutoprovLibs
Imports System.Text
Imports HelpersObnorelPublic
Imports HelpersAutoprov

Partial Public Class Queries2

    Partial Public Class PollMessages
        ''' <summary>
        ''' Writes the display settings of one message editor row. The GUID is not among the values
        ''' and is passed to SaveRow only as the key, and the Position enum is stored as its integer
        ''' value.
        ''' </summary>
        Private Shared Function SaveMessage(ByVal MessageEditorGUID As String, _
                                            ByVal Message As String, ByVal Width As Integer, ByVal Height As Integer, _
                                            ByVal Modal As Integer, ByVal FadeInMS As Integer, ByVal FormBorder As Integer, _
                                            ByVal Position As Intern.MessagePosition, ByVal TopMost As Integer) As Boolean
            Dim values As New ArrayList
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("Message", Message))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("Width", Width))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("Height", Height))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("Modal", Modal))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("FadeInMS", FadeInMS))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("FormBorder", FormBorder))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("Position", CInt(Position)))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("TopMost", TopMost))

            Return HelpersObnorelPublic.SQL2.SaveRow(GetTableName(dbTables.PollMessageEditor), values, "GUID", MessageEditorGUID)
        End Function

        ''' <summary>
        ''' Works in two steps: the newest PollMessages row at the requested level yields a
        ''' MessageEditorGUID, and that GUID then selects the editor row holding the text and
        ''' display settings. Scheme level requires empty group and account GUIDs. Group level
        ''' requires an empty account but does not filter on scheme. Account level matches on the
        ''' account alone.
        ''' </summary>
        Public Shared Function GetLastMessage(ByVal messageLevel As Intern.MessageLevel, ByVal schemeGUID As String, ByVal groupGUID As String, ByVal accountGUID As String) As DataRow
            Dim where As New StringBuilder
            If messageLevel = Intern.MessageLevel.Scheme Then
                where.AppendFormat("SchemeGUID='{0}' AND GroupGUID='' AND AccountGUID=''", Replace(schemeGUID, "'", "''"))
            ElseIf messageLevel = Intern.MessageLevel.Group Then
                where.AppendFormat("GroupGUID='{0}' AND AccountGUID=''", Replace(groupGUID, "'", "''"))
            ElseIf messageLevel = Intern.MessageLevel.Account Then
                where.AppendFormat("AccountGUID='{0}'", Replace(accountGUID, "'", "''"))
            End If
            ' Descending CreatedDate puts the newest matching message first.
            where.Append(" ORDER BY CreatedDate DESC")

            Dim MessageEditorGUID As String = SQL2.SELECT_SCALAR_FROM_TABLE(GetTableName(dbTables.PollMessages), "MessageEditorGUID", where.ToString, GetType(String))
            Dim row As DataRow = Nothing
            ' In VB, a Nothing or empty string is not greater than "", so when no message is found
            ' the method returns Nothing instead of querying the editor table.
            If MessageEditorGUID > "" Then row = SQL2.SELECT_ROW_FROM_TABLE(GetTableName(dbTables.PollMessageEditor), MessageEditorGUID)

            Return row
        End Function

    End Class

    Public Class Params
        ''' <summary>
        ''' The table name is resolved once, when the class is first used, and shared by every call.
        ''' </summary>
        Private Shared tableNameParams As String = DB.GetTableName(dbTables.Params)

        ''' <summary>
        ''' When an active System set is saved, every System set of the scheme is deactivated first,
        ''' and SaveRow then writes this row with active=1. After the call this row is the scheme's
        ''' only active System set. Other types skip that step, so several of them can be active.
        ''' Deleted is added to the values only when saveDeleted is True.
        ''' </summary>
        Public Shared Function Save(paramsGUID As String, schemeGUID As String, active As Integer, paramsType As ParamsTypes, lcid As String, ByVal params As String, ByVal messageType As Integer, ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean
            Dim sql As String = ""
            If (paramsType = ParamsTypes.System) And (active = 1) Then
                sql = String.Format("UPDATE {0} SET active=0 WHERE SchemeGUID='{1}' AND ParamsType={2}", DB.GetTableName(dbTables.Params), Replace(schemeGUID, "'", "''"), CInt(paramsType))
                SQL2.ExecuteCommand(sql)
            End If

            Dim values As New ArrayList
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("GUID", paramsGUID))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("active", active))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("paramsType", CInt(paramsType)))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("lcid", lcid))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("params", params))
            ' params_enc holds the AES form of the same text, and the read methods prefer it over
            ' the plain column when it is not empty.
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("params_enc", AutoprovLibs.v2017.Cloud.AESCrypto.Encryption.String2String(params, AutoprovLibs.v2017.Cloud.AES_Encryption_DATABASE_INTERNAL_KEY)))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("messageType", messageType))
            If saveDeleted Then values.Add(New HelpersObnorelPublic.SQL2.FieldValue("Deleted", deleted))

            Return HelpersObnorelPublic.SQL2.SaveRow(GetTableName(dbTables.Params), values, "GUID", paramsGUID)
        End Function

        ''' <summary>
        ''' Returns every set of one type. An empty schemeGUID drops the scheme filter and returns
        ''' the sets of all schemes. Deleted sets are included only when deletedParams is True.
        ''' </summary>
        Public Shared Function getParams_DT(ByVal schemeGUID As String, paramsType As ParamsTypes, ByVal deletedParams As Boolean) As DataTable
            Dim sql As String = ""
            sql = "SELECT * FROM " & DB.GetTableName(dbTables.Params)
            sql = sql & " WHERE paramsType=" & paramsType
            If schemeGUID > "" Then sql = sql & " AND SchemeGUID='" & Replace(schemeGUID, "'", "''") & "'"
            If Not deletedParams Then sql = sql & " AND Deleted=0"

            Dim dtParams As DataTable = SQL2.GetDataTable(sql)
            ' boolActive is a Boolean copy of the integer active column, added after loading.
            ' CBool turns any nonzero value into True.
            dtParams.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))
            For Each row As DataRow In dtParams.Rows
                row("boolActive") = CBool(row("active"))
            Next

            ' For schemes in this list, the params column is returned exactly as stored. The same
            ' list appears in getParams, so the two copies must be kept in step.
            Dim notDecryptedSchemesList As New List(Of String)
            With notDecryptedSchemesList
                .Add("b322dfe869b24ebda9ec81f9d7f716fb")
                .Add("99fc8b4d1ae04fee884767fd8e309c85")
                .Add("0fa832d112ac419c948bfb9d17b201b3")
                .Add("b75d35768dc24336b11471279352f819")
                .Add("b930c6888f6146d38a02f6527aecc94b")
                .Add("6e094e211d3249329c60c69ca51283d6")
                .Add("8cdf328076e648b7a86f9ac2ec9d240b")
                .Add("d9b7a10cad084396b91e1987447377b9")
                .Add("afe134ce7aeb422fae7d1befa9b9eb13")
                .Add("e9a06be042034f458c57b45e3be4ec9d")
                .Add("973d69c961174d7796d2042fb6ada20c")
                .Add("52d6b4a076e845b8b87154542a5de815")
            End With

            ' The test is on the schemeGUID argument, not on each row. With an empty schemeGUID
            ' the check passes, so rows belonging to listed schemes are decrypted too.
            If Not notDecryptedSchemesList.Contains(schemeGUID) Then

                For Each paramRow As DataRow In dtParams.Rows
                    Dim params_enc As String = CStr(paramRow("params_enc"))
                    If Not String.IsNullOrEmpty(params_enc) Then
                        ' The decrypted text overwrites params only in the returned DataTable.
                        ' Rows with an empty params_enc keep their plain value.
                        paramRow("params") = AutoprovLibs.v2017.Cloud.AESCrypto.Decryption.String2String(params_enc, AutoprovLibs.v2017.Cloud.AES_Encryption_DATABASE_INTERNAL_KEY)
                    End If
                Next

            End If

            Return dtParams
        End Function

        ''' <summary>
        ''' Pairs the params table with a lookup table built from the MessageTypes enum. The
        ''' lookup's first two columns are renamed messageType and Message so they line up with the
        ''' params table's messageType column.
        ''' </summary>
        Public Shared Function getParams_DS(ByVal schemeGUID As String, paramsType As ParamsTypes, ByVal deletedParams As Boolean) As DataSet

            Dim ds As New DataSet
            ds.Tables.Add(getParams_DT(schemeGUID, paramsType, deletedParams))
            ds.Tables.Add(Converts.EnumToDataTable(GetType(MessageTypes), True))

            ds.Tables(1).Columns(0).ColumnName = "messageType"
            ds.Tables(1).Columns(1).ColumnName = "Message"

            ds.Tables(0).TableName = "Params"
            ds.Tables(1).TableName = "Messages"

            Return ds
        End Function

        ''' <summary>
        ''' Returns the text of the active, non-deleted set for the scheme and type, or an empty
        ''' string when there is none. The cleanup pass runs before the read, so the read sees the
        ''' table after any duplicates are removed.
        ''' </summary>
        Public Shared Function getParams(schemeGUID As String, paramsType As ParamsTypes) As String
            Dim where As New StringBuilder
            where.AppendFormat("SchemeGUID='{0}' AND paramsType={1}", Replace(schemeGUID, "'", "''"), CInt(paramsType))

            ' Housekeeping runs only when a scheme has more than one set of this type. It keeps
            ' the active, non-deleted set, whatever its length.
            If SQL2.SELECT_COUNT_FROM_TABLE(tableNameParams, where.ToString) > 1 Then
                Dim cleanGUIDs As New ArrayList
                Dim maxLen As Integer = 0
                Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(tableNameParams, where.ToString)
                For Each row As DataRow In dt.Rows
                    ' Any other row is kept only if its params is longer than every earlier row's.
                    ' Rows with lengths 10, 5 and 20 keep 10 and 20 and delete 5. Rows with empty
                    ' params are deleted, so the outcome depends on the order the rows come back in.
                    If row("params") > "" AndAlso CStr(row("params")).Length > maxLen Then
                        maxLen = CStr(row("params")).Length
                    ElseIf CInt(row("active")) <> 1 OrElse CInt(row("Deleted")) <> 0 Then
                        cleanGUIDs.Add(row("GUID"))
                    End If
                Next
                If cleanGUIDs.Count > 0 Then

                    Dim sql As String = ""
                    ' The GUIDs are joined with commas and each is wrapped in single quotes,
                    ' giving for example 'a','b'.
                    sql = String.Format("DELETE FROM {0} WHERE GUID IN ({1})", tableNameParams, Common.ArrayToString(cleanGUIDs, ",", "'", "'"))
                    SQL2.ExecuteCommand(sql)

                End If
            End If

            ' These filters are appended only after the count and cleanup, so housekeeping sees
            ' every set of the type, inactive and deleted ones included.
            where.Append(" AND active=1")
            where.Append(" AND Deleted=0")
            Dim r As DataRow = SQL2.SELECT_ROW_FROM_TABLE(tableNameParams, where.ToString, True)
            Dim params As String = String.Empty
            Dim decrypt As Boolean = False
            Dim paramCol As String = String.Empty
            Dim params_encCol As String = String.Empty
            If r IsNot Nothing Then
                ' The column names are looked up through StringsEqual so that the row is indexed
                ' by their actual names. If the table has no params_enc column, decrypt stays
                ' False and the plain text is returned.
                For Each c As DataColumn In r.Table.Columns
                    Dim col As String = c.ColumnName
                    If Common.StringsEqual(col, "params") Then paramCol = col
                    If Common.StringsEqual(col, "params_enc") Then
                        decrypt = True
                        params_encCol = col
                    End If
                Next
            End If

            Dim notDecryptedSchemesList As New List(Of String)
            With notDecryptedSchemesList
                .Add("b322dfe869b24ebda9ec81f9d7f716fb")
                .Add("99fc8b4d1ae04fee884767fd8e309c85")
                .Add("0fa832d112ac419c948bfb9d17b201b3")
                .Add("b75d35768dc24336b11471279352f819")
                .Add("b930c6888f6146d38a02f6527aecc94b")
                .Add("6e094e211d3249329c60c69ca51283d6")
                .Add("8cdf328076e648b7a86f9ac2ec9d240b")
                .Add("d9b7a10cad084396b91e1987447377b9")
                .Add("afe134ce7aeb422fae7d1befa9b9eb13")
                .Add("e9a06be042034f458c57b45e3be4ec9d")
                .Add("973d69c961174d7796d2042fb6ada20c")
                .Add("52d6b4a076e845b8b87154542a5de815")
            End With

            If r IsNot Nothing Then
                params = r.Item(paramCol)
                ' The decrypted value replaces the plain one only when the column exists, the
                ' scheme is not in the list, and the encrypted text is not empty.
                If decrypt AndAlso Not notDecryptedSchemesList.Contains(schemeGUID) Then
                    Dim params_enc As String = r.Item(params_encCol)
                    If Not String.IsNullOrEmpty(params_enc) Then
                        params = AutoprovLibs.v2017.Cloud.AESCrypto.Decryption.String2String(params_enc, AutoprovLibs.v2017.Cloud.AES_Encryption_DATABASE_INTERNAL_KEY)
                    End If
                End If
            End If

            Return params

        End Function

        ''' <summary>
        ''' Looks in three places in order: the scheme's ContextParams set, then its System set,
        ''' then, only if getDefaultFromTemplateXML is True, the template XML default. An empty
        ''' value at one level counts as not found, so the search falls through to the next level.
        ''' </summary>
        Public Shared Function getParamValue(schemeGUID As String, paramName As String, ByVal getDefaultFromTemplateXML As Boolean) As String
            Dim val As String = ""

            'Get parameter from ContextParams
            Dim contextParams As String = getParams(schemeGUID, ParamsTypes.ContextParams)
            If contextParams > "" Then
                val = HelpersAutoprov.Params.GetParamValue(contextParams, paramName)
            End If

            If val = "" Then
                'Get parameter from Systemparams
                'Available values at mangage side and params stored in params table for given scheme
                contextParams = getParams(schemeGUID, ParamsTypes.System)
                If contextParams > "" Then
                    val = HelpersAutoprov.Params.GetParamValue(contextParams, paramName)
                End If
            End If

            If val = "" And getDefaultFromTemplateXML Then
                'Get parameter from Default template XML
                'Accept only if parameter is not value on manage side
                val = HelpersAutoprov.XmlParams2.getParamValue(paramName)
            End If

            Return val
        End Function

        ''' <summary>
        ''' Reads \System\MaxProxies from the context or System params, without the template
        ''' default, and turns it into a zero-based proxy index from 0 to 9. "3" gives 2, "25" is
        ''' clamped to 10 and gives 9, and "0", a missing value or non-numeric text becomes 1 and
        ''' gives 0.
        ''' </summary>
        Public Shared Function getParamValue_MaxProxies(schemeGUID As String) As Integer
            Dim ret As Integer
            Dim MaxProxies As String = getParamValue(schemeGUID, "\System\MaxProxies", False)
            ret = IIf(IsNumeric(MaxProxies), MaxProxies, 1)
            ret = Math.Max(ret, 1)
            ret = Math.Min(ret, 10)
            ret = ret - 1 'Proxy index at database always starts with 0!
            Return ret
        End Function

    End Class

    Public Class Messages
        Private Shared tableName As String = DB.GetTableName(dbTables.Messages)

        ''' <summary>
        ''' Upserts one message row keyed by messageGUID. As in Params.Save, Deleted is written only
        ''' when saveDeleted is True.
        ''' </summary>
        Public Shared Function Save(messageGUID As String, active As Integer, messageType As Integer, LCID As String, messageId As Integer, ByVal messageXML As String, ByVal deleted As Integer, ByVal saveDeleted As Boolean) As Boolean
            Dim values As New ArrayList
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("GUID", messageGUID))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("active", active))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("messageType", messageType))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("LCID", LCID))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("messageId", messageId))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("messageXML", messageXML))
            If saveDeleted Then values.Add(New HelpersObnorelPublic.SQL2.FieldValue("Deleted", deleted))

            Return HelpersObnorelPublic.SQL2.SaveRow(tableName, values, "GUID", messageGUID)
        End Function

        ''' <summary>
        ''' Loads the non-deleted messages ordered by type, then compares them with the Messages
        ''' table inside App_Data\base_configuration.bin. Any messageType and LCID pair from the
        ''' file with no match in the loaded rows is inserted with a new 32-character GUID, active
        ''' set to 1, and the file's messageId, messageXML and Deleted values. The path comes from
        ''' HttpContext.Current, so this must run inside a web request.
        ''' </summary>
        Private Shared Function getAndCheckMessages() As DataTable
            Dim message_added As Boolean = False

            Dim where As String = "Deleted=0"
            Dim order As String = "MessageType"

            Dim dtM As DataTable = SQL2.SELECT_FROM_TABLE(tableName, "*", order, SQL2.OrderBY.ASC, where)

            'checks if messages from base_configuration-file exists in database
            Dim cfgFullpath As String = String.Format("{0}App_Data\base_configuration.bin", _
                                                       System.Web.HttpContext.Current.Request.PhysicalApplicationPath)
            Dim bytes() As Byte = InOut.FileToByteArray("", cfgFullpath)
            Dim ds As DataSet = Data.DeserializeDataset(bytes, True, "<BASE_CONFIGURATION_KEY>")
            If ds.Tables.Contains(tableName) Then
                Dim dtMessagesCfg As DataTable = ds.Tables(tableName)
                For Each rowMessagesCfg As DataRow In dtMessagesCfg.Rows
                    Dim messageType As MessageTypes = CInt(rowMessagesCfg("messageType"))
                    Dim LCID As String = CStr(rowMessagesCfg("LCID"))
                    Dim where1 As String = String.Format("messageType={0} AND LCID='{1}'", CInt(messageType), LCID)
                    ' dtM holds only non-deleted rows, so a file entry whose only match in the
                    ' database is marked deleted gets a new row. dtM is not updated inside the
                    ' loop, so two file rows with the same type and LCID are both inserted.
                    Dim addedRows As DataRow() = dtM.Select(where1)
                    If addedRows.Length = 0 Then
                        'message does not exists at database -> add it!
                        Save(Common.NewGUID(32), 1, messageType, LCID, rowMessagesCfg("messageId"), rowMessagesCfg("messageXML"), rowMessagesCfg("Deleted"), True)
                        message_added = True
                    End If
                Next
            End If
            ' The table is read again only when something was inserted, so the returned table
            ' includes the new rows as stored.
            If message_added Then dtM = SQL2.SELECT_FROM_TABLE(tableName, "*", order, SQL2.OrderBY.ASC, where)

            Return dtM
        End Function

        ''' <summary>
        ''' Returns the checked messages, with a Boolean boolActive copy of active, together with a
        ''' lookup table of the MessageTypes enum named MessageTypes.
        ''' </summary>
        Public Shared Function getMessages() As DataSet
            Dim dt As DataTable = getAndCheckMessages()
            dt.Columns.Add(New DataColumn("boolActive", GetType(Boolean)))

            For Each row As DataRow In dt.Rows
                row("boolActive") = CBool(row("active"))
            Next

            Dim ds As DataSet = New DataSet
            ds.Tables.Add(dt)
            ds.Tables.Add(Converts.EnumToDataTable(GetType(MessageTypes), True))

            ds.Tables(0).TableName = "Messages"
            ds.Tables(1).TableName = "MessageTypes"

            Return ds
        End Function

        ''' <summary>
        ''' Builds a list for selection controls. The first row is -1 with empty text, followed by
        ''' one row per message row, named after its MessageTypes member. A type stored for several
        ''' LCIDs therefore appears once per LCID. A number with no enum member gets Nothing from
        ''' Enum.GetName.
        ''' </summary>
        Public Shared Function getAvailableMessages() As DataTable 'Lager en liste med alle meldingstyper
            Dim ds As DataSet = getMessages()
            Dim dtR As New DataTable
            dtR.Columns.Add(New DataColumn("messageType", GetType(Integer)))
            dtR.Columns.Add(New DataColumn("Message", GetType(String)))
            Dim rowR As DataRow = dtR.NewRow()
            rowR("messageType") = -1
            rowR("Message") = ""
            dtR.Rows.Add(rowR)
            For Each row As DataRow In ds.Tables("Messages").Rows
                Dim messageType As MessageTypes
                Dim msgTekst As String
                rowR = dtR.NewRow()
                rowR("messageType") = row("messageType")
                messageType = CInt(row("messageType"))
                msgTekst = System.Enum.GetName(GetType(AutoprovConsts.MessageTypes), messageType)
                rowR("Message") = msgTekst
                dtR.Rows.Add(rowR)
            Next
            Return dtR
        End Function
    End Class

    Public Class Forms
        Private Shared tableName As String = DB.GetTableName(dbTables.Forms)

        ''' <summary>
        ''' Upserts one form row keyed by formGUID. Unlike the other Save methods, it writes no
        ''' Deleted value.
        ''' </summary>
        Public Shared Function Save(formGUID As String, isActive As Integer, formType As FormType,
                                     description As String, content As String, width As Integer, height As Integer, positioning As Integer) As Boolean
            Dim values As New ArrayList
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("GUID", formGUID))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("isActive", isActive))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("formType", CInt(formType)))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("description", description))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("content", content))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("width", width))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("height", height))
            values.Add(New HelpersObnorelPublic.SQL2.FieldValue("positioning", positioning))

            Return HelpersObnorelPublic.SQL2.SaveRow(tableName, values, "GUID", formGUID)
        End Function

        ''' <summary>
        ''' Returns the non-deleted forms of one type, with the type compared as an integer.
        ''' </summary>
        Public Shared Function getForms(ByVal formType As FormType) As DataTable
            Dim where As String = String.Format("Deleted=0 AND FormType={0}", CInt(formType))
            Return SQL2.SELECT_FROM_TABLE(tableName, where)
        End Function
    End Class

    Public Class Logs
        Private Shared tableName As String = DB.GetTableName(dbTables.Logs)

        ''' <summary>
        ''' Returns log rows newest first. A given schemeGUID filters on that scheme. Otherwise a
        ''' non-super-admin with a scheme list is limited to those schemes, and a super admin or a
        ''' Nothing list sees every scheme. The GUID columns are replaced by a Scheme description
        ''' and a foundAccount flag before the table is returned.
        ''' </summary>
        Public Shared Function getLogs(schemeGUID As String, accountGUID As String, agentIsSuperAdmin As Boolean, agentSchemes As ArrayList) As DataTable
            Dim columns As String = "schemeGUID, accountGUID, reqLIC, reqLCID, LicenseKey, VersionID, WindowsUser, LocalIP, reqDisplayName, reqUsername, reqAuthUsername, reqPassword, reqIntUsername, reqIntPassword, errorIndex, CreatedDate"

            Dim where As String = ""
            If schemeGUID > "" Then
                where = String.Format("SchemeGUID='{0}'", Replace(schemeGUID, "'", "''"))
            ElseIf (Not agentIsSuperAdmin) And (Not agentSchemes Is Nothing) Then
                where = String.Format("SchemeGUID IN ({0})", Common.ArrayToString(agentSchemes, ",", "'", "'"))
            End If

            Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(tableName, columns, "CreatedDate", SQL2.OrderBY.DESC, where)
            dt.Columns.Add(New DataColumn("Scheme", GetType(String)))
            dt.Columns.Add(New DataColumn("foundAccount", GetType(Boolean)))

            ' The whole schemes table is loaded once and matched to log rows in memory with
            ' DataTable.Select.
            Dim dtS As DataTable = SQL2.GetDataTable("SELECT GUID, Description FROM " & DB.GetTableName(dbTables.Schemes))
            For Each row As DataRow In dt.Rows
                ' The description is filled in only when no scheme filter was given. With a
                ' filter, Scheme stays empty, and a GUID missing from the schemes table is shown
                ' as "unknown!".
                If schemeGUID = "" AndAlso row("schemeGUID") > "" Then
                    Dim foundScheme As DataRow() = dtS.Select("GUID='" & row("schemeGUID") & "'")
                    If foundScheme.Length > 0 Then
                        row("Scheme") = foundScheme(0).Item("Description")
                    Else
                        row("Scheme") = "unknown!"
                    End If
                End If
                ' foundAccount is True when the log row has a non-empty accountGUID.
                row("foundAccount") = (row("accountGUID") > "")
            Next
            dt.Columns.Remove("schemeGUID")
            dt.Columns.Remove("accountGUID")

            Return dt
        End Function
    End Class

    Public Class pollRequests

        ''' <summary>
        ''' Lists poll requests from the last 60 minutes for MySql and OleDB, each with its own date
        ''' literal format, optionally limited to one scheme. A scheme description column replaces
        ''' SchemeGUID before the table is returned.
        ''' </summary>
        Public Shared Function getPolls(schemeGUID As String) As DataTable
            Dim dbType As SQL2.dbTypes
            Dim sql As New StringBuilder
            dbType = SQL2.GetDbType()

            sql.AppendFormat("SELECT PollDate, LICID, SchemeGUID FROM {0}", DB.GetTableName(dbTables.PollRequests))
            Select Case dbType
                Case SQL2.dbTypes.MySql
                    sql.AppendFormat(" WHERE PollDate>'{0}'", Common.MySqlDate(Now.AddMinutes(-60), True))
                Case SQL2.dbTypes.OleDB
                    sql.AppendFormat(" WHERE PollDate>#{0}#", Common.OleDbDate(Now.AddMinutes(-60), True))
                Case SQL2.dbTypes.MSSQL
                    'Date-time conditional part is not implemented for MSSQL
                    sql.Append(" WHERE 1=1")
            End Select

            If schemeGUID > "" Then sql.AppendFormat(" AND SchemeGUID='{0}'", Replace(schemeGUID, "'", "''"))

            Dim dtSchemes As DataTable = Queries2.Schemes.getSchemesList(True, Nothing)
            Dim dt As DataTable = SQL2.GetDataTable(sql.ToString)
            dt.Columns.Add(New DataColumn("scheme", GetType(String)))
            For Each row As DataRow In dt.Rows
                Try
                    ' When no scheme matches, indexing the empty Select result throws, and the
                    ' empty Catch leaves the scheme column blank for that row.
                    row("scheme") = dtSchemes.Select(String.Format("GUID='{0}'", row("SchemeGUID")))(0).Item("Description")
                Catch
                End Try
            Next
            dt.Columns.Remove("SchemeGUID")
            Return dt
        End Function

    End Class

    Partial Public Class Files
        Private Shared dbTable As String = DB.GetTableName(dbTables.Files)

        ''' <summary>
        ''' FileBytes is selected only on request, so plain listings do not load file contents.
        ''' Results are sorted by FileName.
        ''' </summary>
        Public Shared Function GetFiles(ByVal schemeGUID As String, ByVal getFileBytes As Boolean) As DataTable
            Dim columns As String = "GUID, FileName, FileSize, FileDate, CreatedDate"
            If getFileBytes Then
                columns = columns & ", FileBytes"
            End If
            Dim where As String = String.Format("SchemeGUID='{0}'", Replace(schemeGUID, "'", "''"))
            Return SQL2.SELECT_FROM_TABLE(dbTable, columns, "FileName", SQL2.OrderBY.ASC, where)
        End Function

        ''' <summary>
        ''' Fetches a single file row by GUID, FileBytes included, using the same two-argument row
        ''' lookup as GetLastMessage.
        ''' </summary>
        Public Shared Function GetFile(ByVal fileGUID As String) As DataRow
            Dim dbTable As String = DB.GetTableName(dbTables.Files)
            Return SQL2.SELECT_ROW_FROM_TABLE(dbTable, fileGUID)
        End Function

        ''' <summary>
        ''' Returns True when the scheme already has at least one file with exactly this name.
        ''' </summary>
        Public Shared Function FileExists(ByVal schemeGUID As String, ByVal fileName As String) As Boolean
            Dim where As String = String.Format("SchemeGUID='{0}' AND FileName='{1}'", Replace(schemeGUID, "'", "''"), Replace(fileName, "'", "''"))
            Return SQL2.SELECT_COUNT_FROM_TABLE(dbTable, where) > 0
        End Function

    End Class

End Class
