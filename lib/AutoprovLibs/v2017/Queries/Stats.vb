Namespace AutoprovLibs.v2017.Queries
    Public Class Stats
        ''' <summary>
        ''' The licence counters of every scheme that has licence keys (allSchemes), or of the schemes
        ''' whose GUIDs are listed, ordered by scheme description.
        ''' </summary>
        Public Shared Function GetLicenseCounters(allSchemes As Boolean, schemeGUIDs As ArrayList) As List(Of Structures.StatsLicensesCounters)
            Dim values As New ArrayList
            Dim sql As New Text.StringBuilder
            sql.Append("SELECT sch.Description AS SchemeDescription, COUNT(*) AS LicensesQty, SUM(lic.LicenseCounter) AS LicensesSum")
            ' The LEFT JOIN keeps keys whose scheme row is missing; such keys still form their own
            ' group per SchemeGUID, with a null SchemeDescription.
            sql.AppendFormat(" FROM `{0}` AS lic LEFT JOIN `{1}` AS sch ON sch.GUID = lic.SchemeGUID", HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.keys_licenseCodes), HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.schemes))
            sql.Append(" WHERE lic.Deleted = 0")
            If Not allSchemes Then
                If schemeGUIDs IsNot Nothing Then values.AddRange(schemeGUIDs)
                ' An empty GUID list returns no rows at once instead of building "IN ()", which is
                ' not valid SQL.
                If values.Count = 0 Then Return New List(Of Structures.StatsLicensesCounters)
                ' One placeholder per GUID, in the order of values: three GUIDs give "IN
                ' (@p0,@p1,@p2)".
                sql.AppendFormat(" AND lic.SchemeGUID IN ({0})", String.Join(",", Enumerable.Range(0, values.Count).Select(Function(i) "@p" & i)))
            End If
            ' Grouping by SchemeGUID as well as the description keeps two schemes with the same
            ' description apart; in MySQL, null descriptions sort first.
            sql.Append(" GROUP BY lic.SchemeGUID, sch.Description ORDER BY sch.Description")
            Return HelpersObnorelPublic.Data.DataTableToList(Of Structures.StatsLicensesCounters)(HelpersObnorelPublic.SQL2.GetDataTable(sql, values))
        End Function
    End Class
End Namespace
