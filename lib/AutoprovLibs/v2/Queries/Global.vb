Namespace AutoprovLibs.v2.Queries
    ''' <summary>The global IP restrictions (table GlobalIPRestrictions).</summary>
    Public Class [Global]
        Private Shared ReadOnly Property TableName As String
            Get
                Return HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.GlobalIPRestrictions)
            End Get
        End Property

        Public Shared Function Get_Global_IP_Restrictions() As List(Of Structures.DB.Global_IP_Restrictions)
            Dim dt As DataTable = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(TableName, "", "Description")
            Return HelpersObnorelPublic.Data.DataTableToList(Of Structures.DB.Global_IP_Restrictions)(dt)
        End Function

        ''' <summary>The entry with this GUID; an empty one (for a new entry) when there is none.</summary>
        Public Shared Function Get_Global_IP_Restriction(guid As String) As Structures.DB.Global_IP_Restrictions
            Dim row As DataRow = HelpersObnorelPublic.SQL2.SELECT_ROW_FROM_TABLE(TableName, If(guid, ""), "GUID", "")
            If row Is Nothing Then Return New Structures.DB.Global_IP_Restrictions
            Return HelpersObnorelPublic.Data.DataTableToList(Of Structures.DB.Global_IP_Restrictions)(row.Table)(0)
        End Function

        ''' <summary>Updates the entry, or adds it when guid is empty; agentGUID is noted as its creator or last changer.</summary>
        Public Shared Function Save_Global_IP_Restriction(guid As String, description As String, ipAddresses As String, validUntil As Date, agentGUID As String) As Boolean
            Dim fields As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("Description", description))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("IPAddresses", ipAddresses))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("ValidUntil", validUntil))
            If String.IsNullOrEmpty(guid) Then fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("CreatedBy", agentGUID))
            fields.Add(New HelpersObnorelPublic.SQL2.FieldValue("LastChangeBy", agentGUID))
            Return HelpersObnorelPublic.SQL2.SaveRow(TableName, fields, "GUID", guid)
        End Function
    End Class
End Namespace
