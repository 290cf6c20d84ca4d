Namespace HelpersAutoprov.Queries
    Public Class GlobalQueries

        ''' <summary>The GUID of the first agent row; "" when there is none.</summary>
        Public Shared Function GetFirstAgentGUID() As String
            Dim guid As Object = HelpersObnorelPublic.SQL2.GetScalar(String.Format("SELECT GUID FROM `{0}` LIMIT 1", DB.GetTableName(AutoprovConsts.dbTables.agents)))
            If guid Is Nothing OrElse IsDBNull(guid) Then Return ""
            Return guid.ToString
        End Function

    End Class
End Namespace
