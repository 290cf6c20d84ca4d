Namespace AutoprovLibs.v2.Queries
    ''' <summary>Requests that the phones of a scheme (or of one group or account of it) reload their poll.</summary>
    Public Class PollReload
        ''' <summary>Adds a reload request; empty group and account GUIDs mean the whole scheme.</summary>
        Public Shared Function SetReloadPoll(schemeGUID As String, groupGUID As String, accountGUID As String, pollTimer As Integer) As Boolean
            Dim fields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("GroupGUID", groupGUID))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("AccountGUID", accountGUID))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("pollTimer", pollTimer))
            Return HelpersObnorelPublic.SQL2.SaveRow(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.pollReload), fields, "GUID", "")
        End Function
    End Class
End Namespace
