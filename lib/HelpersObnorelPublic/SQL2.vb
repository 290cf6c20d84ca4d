Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace HelpersObnorelPublic

    ''' <summary>
    ''' Database access on MariaDB/MySQL. Each call opens and closes its own connection. Reads that
    ''' fail give an empty DataTable, Nothing or 0; writes that fail give False.
    ''' </summary>
    Public Class SQL2

        ''' <summary>
        ''' MSSQL has the same value as SQLSERVER. GetDbType returns only mySQL, or -1.
        ''' </summary>
        Public Enum dbTypes
            mySQL
            OLEDB
            SQLITE
            SQLSERVER
            MSSQL = SQLSERVER
        End Enum

        ' Ascending, OnCreateDate and AutoIncrementing_Asc order ascending on the given field;
        ' NoCustom gives no order.
        Public Enum OrderBY
            ''' <summary>
            ''' The aliases share the values of ASC and None, so SelectSql treats them exactly like
            ''' those.
            ''' </summary>
            ASC
            DESC
            None
            Ascending = ASC
            OnCreateDate = ASC
            AutoIncrementing_Asc = ASC
            NoCustom = None
        End Enum

        ''' <summary>
        ''' One column and its value. SaveRows compares Field with keyField ignoring case.
        ''' </summary>
        Public Class FieldValue
            Public Field As String
            Public Value As Object
            Public Sub New(ByVal name As String, ByVal value As Object)
                Field = name
                Me.Value = value
            End Sub
        End Class

        Public Class DB_Connection
            Public Property Name As String
            Public Property ConnectionString As String
        End Class

        ''' <summary>
        ''' Every call opens its own connection from this one shared string.
        ''' </summary>
        Public Shared Property ConnectionString As String
        ''' <summary>
        ''' Log writes a row only when WriteDbLogs is set and DbLogsTableName is not empty.
        ''' </summary>
        Public Shared WriteDbLogs As Boolean
        Public Shared DbLogsTableName As String
        ''' <summary>
        ''' Shared by all callers. Log writes whatever value was assigned to it last.
        ''' </summary>
        Public Shared CallerFunction As String

#Region "Connection"
        Public Shared Function GetDbType() As dbTypes
            ' -1 lies outside the enum and marks a missing connection string. Any non-empty string
            ' counts as MySQL.
            If String.IsNullOrEmpty(ConnectionString) Then Return CType(-1, dbTypes)
            Return dbTypes.mySQL
        End Function

        Public Shared Function DbIsAccessible() As Boolean
            Try
                ' Open throwing, for a bad string or an unreachable server, gives False. A
                ' connection that did open is closed at once at End Using.
                Using cn As MySqlConnection = Open()
                    Return True
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The caller owns the opened connection and must dispose it.
        ''' </summary>
        Private Shared Function Open() As MySqlConnection
            Dim cn As New MySqlConnection(ConnectionString)
            cn.Open()
            Return cn
        End Function
#End Region

#Region "Reading"
        Public Shared Function GetDataTable(ByVal sql As Object) As DataTable
            ' An empty value list, so Command adds no parameters.
            Return GetDataTable(sql, New Object() {})
        End Function

        ''' <summary>As GetDataTable, the values being the parameters @p0, @p1, ...</summary>
        Public Shared Function GetDataTable(ByVal sql As Object, ByVal values As IList) As DataTable
            Dim dt As New DataTable
            ' A database that can't be reached throws (Global.asax shows its error page); a failing query gives an empty table.
            Using cn As MySqlConnection = Open(), cmd As MySqlCommand = Command(cn, sql.ToString, values), da As New MySqlDataAdapter(cmd)
                Try
                    ' Only MySqlException is caught, so a failing query gives an empty table with
                    ' no columns.
                    da.Fill(dt)
                Catch ex As MySqlException
                    Diagnostics.Trace.TraceError("SQL2: {0} [{1}]", ex.Message, sql)
                End Try
            End Using
            Return dt
        End Function

        ''' <summary>Runs several statements; their results become tables named from tableNames, in order.</summary>
        Public Shared Function GetDataSet(ByVal sql As Object, ByVal tableNames() As String) As DataSet
            Dim ds As New DataSet
            Try
                ' Unlike GetDataTable, an unreachable database is caught here too. It gives a data
                ' set with no tables.
                Using cn As MySqlConnection = Open(), da As New MySqlDataAdapter(sql.ToString, cn)
                    da.Fill(ds)
                End Using
            Catch ex As Exception
                Diagnostics.Trace.TraceError("SQL2: {0} [{1}]", ex.Message, sql)
            End Try
            ' When fewer results come back than names, empty tables are added for the rest, so
            ' lookups by name still find a table. For example, 3 names and 2 results: two tables
            ' are renamed and one empty table is added. Results beyond the names keep their
            ' default names.
            For i As Integer = 0 To tableNames.Length - 1
                If i < ds.Tables.Count Then ds.Tables(i).TableName = tableNames(i) Else ds.Tables.Add(tableNames(i))
            Next
            Return ds
        End Function

        ''' <summary>The values of the first column.</summary>
        Public Shared Function GetArrayList(ByVal sql As Object) As ArrayList
            Dim list As New ArrayList
            For Each r As DataRow In GetDataTable(sql).Rows
                ' A NULL becomes Nothing.
                list.Add(If(IsDBNull(r(0)), Nothing, r(0)))
            Next
            Return list
        End Function

        Public Shared Function GetScalar(ByVal sql As Object) As Object
            Dim dt As DataTable = GetDataTable(sql)
            ' Nothing both for no rows and for a NULL first cell.
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return Nothing
            Return dt.Rows(0)(0)
        End Function

        Public Shared Function SELECT_FROM_TABLE(ByVal table As String, ByVal where As Object, Optional ByVal orderBy As String = "") As DataTable
            ' orderBy goes in as given, unquoted, so it may list several fields.
            Return GetDataTable("SELECT * FROM " & Q(table) & W(where) & If(String.IsNullOrEmpty(orderBy), "", " ORDER BY " & orderBy))
        End Function

        ''' <summary>limit 0 means all rows.</summary>
        Public Shared Function SELECT_FROM_TABLE(ByVal table As String, ByVal fields As String, ByVal orderField As String, ByVal order As OrderBY, ByVal where As Object, Optional ByVal limit As Integer = 0) As DataTable
            Return GetDataTable(SelectSql(table, fields, orderField, order, where) & If(limit > 0, " LIMIT " & limit, ""))
        End Function

        Public Shared Function SELECT_FROM_TABLE(ByVal table As String, ByVal fields As String, ByVal orderField As String, ByVal order As OrderBY, ByVal where As Object, ByVal offset As Integer, ByVal count As Integer) As DataTable
            ' MySQL's LIMIT offset, count: offset 20 with count 10 gives rows 21 to 30.
            Return GetDataTable(SelectSql(table, fields, orderField, order, where) & String.Format(" LIMIT {0}, {1}", offset, count))
        End Function

        Public Shared Function SELECT_FROM_TABLE_LIMIT_0(ByVal table As String) As DataTable
            ' LIMIT 0 returns no rows, but the adapter still builds the columns. The result is an
            ' empty table with the table's structure.
            Return GetDataTable("SELECT * FROM " & Q(table) & " LIMIT 0")
        End Function

        ''' <summary>The row whose keyField equals keyValue; fields "" means all.</summary>
        Public Shared Function SELECT_ROW_FROM_TABLE(ByVal table As String, ByVal keyValue As Object, ByVal keyField As String, ByVal fields As String) As DataRow
            Dim dt As New DataTable
            Try
                ' The key value is sent as parameter @p0. An unreachable database is caught as
                ' well and gives Nothing.
                Using cn As MySqlConnection = Open(), cmd As MySqlCommand = Command(cn, String.Format("SELECT {0} FROM {1} WHERE {2}=@p0 LIMIT 1", If(fields = "", "*", fields), Q(table), Q(keyField)), New Object() {keyValue})
                    Using da As New MySqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            Catch ex As Exception
                Diagnostics.Trace.TraceError("SQL2: {0} [{1}]", ex.Message, table)
            End Try
            Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        End Function

        Public Shared Function SELECT_ROW_FROM_TABLE(ByVal table As String, ByVal where As Object, ByVal isWhere As Boolean) As DataRow
            ' LIMIT 1 reads at most one row. Nothing when none match.
            Dim dt As DataTable = GetDataTable("SELECT * FROM " & Q(table) & W(where) & " LIMIT 1")
            Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        End Function

        Public Shared Function SELECT_ROW_FROM_TABLE(ByVal table As String, ByVal guid As String) As DataRow
            ' Looks the row up by its GUID column.
            Return SELECT_ROW_FROM_TABLE(table, guid, "GUID", "")
        End Function

        ''' <summary>The first value found, converted to theType; Nothing when there is none.</summary>
        Public Shared Function SELECT_SCALAR_FROM_TABLE(ByVal table As String, ByVal field As String, ByVal where As Object, ByVal theType As Type) As Object
            Return SELECT_SCALAR_FROM_TABLE("SELECT " & Q(field) & " FROM " & Q(table) & W(where) & " LIMIT 1", theType)
        End Function

        Public Shared Function SELECT_SCALAR_FROM_TABLE(ByVal sql As String, ByVal theType As Type) As Object
            Dim v As Object = GetScalar(sql)
            ' Returned without conversion: Nothing, a value already of theType, any value when
            ' theType is Nothing, and a byte array (BLOB).
            If v Is Nothing OrElse theType Is Nothing OrElse theType.IsInstanceOfType(v) OrElse TypeOf v Is Byte() Then Return v
            If theType Is GetType(String) Then Return v.ToString
            ' Convert.ChangeType uses the current culture here. For example, a Long 5 with theType
            ' Integer gives 5.
            Return Convert.ChangeType(v, theType)
        End Function

        Public Shared Function SELECT_COUNT_FROM_TABLE(ByVal table As String, ByVal where As Object) As Integer
            ' A failing query gives Nothing, which becomes 0. MySQL returns COUNT(*) as a 64-bit
            ' number, which CInt narrows.
            Return CInt(If(GetScalar("SELECT COUNT(*) FROM " & Q(table) & W(where)), 0))
        End Function
#End Region

#Region "Writing"
        Public Shared Function ExecuteCommand(ByVal sql As Object) As Boolean
            Return Run(sql.ToString, New Object() {})
        End Function

        Public Shared Function DELETE_FROM_TABLE(ByVal table As String, ByVal keyValue As Object, ByVal keyField As String) As Boolean
            Return Run(String.Format("DELETE FROM {0} WHERE {1}=@p0", Q(table), Q(keyField)), New Object() {keyValue})
        End Function

        Public Shared Function DELETE_FROM_TABLE(ByVal table As String, ByVal where As Object) As Boolean
            Return Run("DELETE FROM " & Q(table) & W(where), New Object() {})
        End Function

        Public Shared Function CLEAR_TABLE(ByVal table As String) As Boolean
            ' No WHERE clause, so every row is deleted.
            Return Run("DELETE FROM " & Q(table), New Object() {})
        End Function

        ''' <summary>
        ''' Updates the row whose keyField equals keyValue, or inserts it when there is none. An
        ''' empty keyValue inserts a new row with a new 32-hex GUID. insertOnly inserts without
        ''' looking for the row. fields is an ArrayList or List(Of FieldValue), or an object whose
        ''' public properties are the columns.
        ''' </summary>
        Public Shared Function SaveRow(ByVal table As String, ByVal fields As Object, ByVal keyField As String, ByVal keyValue As Object, Optional ByVal insertOnly As Boolean = False) As Boolean
            Dim row As New List(Of FieldValue)
            ' Collections are read as FieldValue items. Any other object gives one FieldValue per
            ' public property, with the property name as the column.
            If TypeOf fields Is IEnumerable Then
                row.AddRange(CType(fields, IEnumerable).Cast(Of FieldValue))
            Else
                For Each p As Reflection.PropertyInfo In fields.GetType.GetProperties
                    row.Add(New FieldValue(p.Name, p.GetValue(fields, Nothing)))
                Next
            End If
            ' A Nothing keyValue is treated as a String key, so SaveRows creates a GUID for it. A
            ' key of 0 is not empty ("0"), so it is looked up.
            Dim keyType As Type = If(keyValue Is Nothing, GetType(String), keyValue.GetType)
            Return SaveRows(table, New List(Of List(Of FieldValue)) From {row}, keyField, keyValue, keyType, insertOnly, 0)
        End Function

        ''' <summary>Saves each row as SaveRow does, its key taken from its keyField value.</summary>
        Public Shared Function SaveMultiRows(ByVal table As String, ByVal rows As List(Of List(Of FieldValue)), ByVal keyField As String, ByVal keyType As Type, ByVal insertOnly As Boolean, ByRef rowsSaved As Integer) As Boolean
            ' keyValue Nothing makes SaveRows take each row's own keyField value.
            Return SaveRows(table, rows, keyField, Nothing, keyType, insertOnly, rowsSaved)
        End Function

        Public Shared Function UpdateMultiRows(ByVal table As String, ByVal rows As List(Of List(Of FieldValue)), ByVal keyField As String, ByVal keyType As Type, ByRef rowsSaved As Integer) As Boolean
            ' A row whose key is not found is inserted, not skipped.
            Return SaveRows(table, rows, keyField, Nothing, keyType, False, rowsSaved)
        End Function

        ''' <summary>
        ''' All rows share one connection without a transaction. If one row throws, the earlier rows
        ''' stay saved, rowsSaved counts them, and the result is False. Log runs only when every row
        ''' succeeded.
        ''' </summary>
        Private Shared Function SaveRows(ByVal table As String, ByVal rows As List(Of List(Of FieldValue)), ByVal keyField As String, ByVal keyValue As Object, ByVal keyType As Type, ByVal insertOnly As Boolean, ByRef rowsSaved As Integer) As Boolean
            rowsSaved = 0
            Dim sqls As New List(Of String)
            Try
                Using cn As MySqlConnection = Open()
                    For Each row As List(Of FieldValue) In rows
                        ' The key column is kept out of the column list. It goes into the WHERE
                        ' clause, or is added last on insert.
                        Dim others As List(Of FieldValue) = row.FindAll(Function(f) Not String.Equals(f.Field, keyField, StringComparison.OrdinalIgnoreCase))
                        Dim key As Object = keyValue
                        Dim keyFv As FieldValue = row.Find(Function(f) String.Equals(f.Field, keyField, StringComparison.OrdinalIgnoreCase))
                        ' An explicit keyValue takes precedence over the row's own key field.
                        If IsEmpty(key) AndAlso keyFv IsNot Nothing Then key = keyFv.Value
                        Dim exists As Boolean = False
                        If IsEmpty(key) Then
                            ' An empty key with a non-String keyType stays empty. The INSERT then
                            ' leaves out the key column, so the database assigns it (for example,
                            ' auto-increment).
                            If keyType Is GetType(String) Then key = Guid.NewGuid.ToString("N")
                        ElseIf Not insertOnly Then
                            ' The existence check costs one query per row. It is skipped when
                            ' insertOnly is set, so those rows are always inserted.
                            Using cmd As MySqlCommand = Command(cn, String.Format("SELECT COUNT(*) FROM {0} WHERE {1}=@p0", Q(table), Q(keyField)), New Object() {key})
                                exists = CInt(cmd.ExecuteScalar()) > 0
                            End Using
                        End If
                        ' Values are taken before the key is appended: the other columns are
                        ' @p0..@p(n-1) and the key is @pn.
                        Dim values As List(Of Object) = others.ConvertAll(Function(f) f.Value)
                        Dim sql As String
                        If exists Then
                            ' A row that holds only its key has nothing to update. It is skipped
                            ' and not counted.
                            If others.Count = 0 Then Continue For
                            ' For example, others Name and Age with key ID give "UPDATE `t` SET
                            ' `Name`=@p0, `Age`=@p1 WHERE `ID`=@p2".
                            sql = String.Format("UPDATE {0} SET {1} WHERE {2}=@p{3}", Q(table),
                                                String.Join(", ", others.Select(Function(f, i) Q(f.Field) & "=@p" & i)), Q(keyField), others.Count)
                        Else
                            If Not IsEmpty(key) Then others.Add(New FieldValue(keyField, key))
                            sql = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", Q(table),
                                                String.Join(", ", others.Select(Function(f) Q(f.Field))),
                                                String.Join(", ", others.Select(Function(f, i) "@p" & i)))
                        End If
                        ' With an empty key on insert, nothing is appended, so the column list and
                        ' the values both lack the key.
                        If exists OrElse Not IsEmpty(key) Then values.Add(key)
                        Using cmd As MySqlCommand = Command(cn, sql, values)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Each distinct statement is logged once. 100 rows with the same columns
                        ' produce one log entry.
                        If Not sqls.Contains(sql) Then sqls.Add(sql)
                        rowsSaved += 1
                    Next
                    Log(cn, String.Join("; ", sqls))
                End Using
                Return True
            Catch ex As Exception
                Diagnostics.Trace.TraceError("SQL2: {0} [{1}]", ex.Message, table)
                Return False
            End Try
        End Function

        Private Shared Function Run(ByVal sql As String, ByVal values As IList) As Boolean
            Try
                Using cn As MySqlConnection = Open(), cmd As MySqlCommand = Command(cn, sql, values)
                    cmd.ExecuteNonQuery()
                    ' Logged only after the statement succeeds, on the same connection.
                    Log(cn, sql)
                End Using
                Return True
            Catch ex As Exception
                Diagnostics.Trace.TraceError("SQL2: {0} [{1}]", ex.Message, sql)
                Return False
            End Try
        End Function

        Private Shared Sub Log(ByVal cn As MySqlConnection, ByVal sql As String)
            If Not WriteDbLogs OrElse String.IsNullOrEmpty(DbLogsTableName) Then Return
            Try
                ' The empty Catch means a failing log insert never turns a successful write into a
                ' failure. Now is local time.
                Using cmd As MySqlCommand = Command(cn, "INSERT INTO " & Q(DbLogsTableName) & " (`CallerFunction`, `SqlText`, `CreatedDate`) VALUES (@p0, @p1, @p2)", New Object() {CallerFunction, sql, Now})
                    cmd.ExecuteNonQuery()
                End Using
            Catch
            End Try
        End Sub
#End Region

#Region "SQL text"
        ''' <summary>Values become the parameters @p0, @p1, ...</summary>
        Private Shared Function Command(ByVal cn As MySqlConnection, ByVal sql As String, ByVal values As IList) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cn)
            For i As Integer = 0 To values.Count - 1
                ' A Nothing value is sent as DBNull, which is SQL NULL.
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Private Shared Function SelectSql(ByVal table As String, ByVal fields As String, ByVal orderField As String, ByVal order As OrderBY, ByVal where As Object) As String
            ' fields goes in unquoted, so it can hold a list of fields or expressions.
            Dim sql As String = "SELECT " & If(String.IsNullOrEmpty(fields), "*", fields) & " FROM " & Q(table) & W(where)
            ' No ORDER BY when order is None or orderField is empty. Every value other than DESC
            ' sorts ascending.
            If order <> OrderBY.None AndAlso Not String.IsNullOrEmpty(orderField) Then
                sql &= " ORDER BY " & Q(orderField) & If(order = OrderBY.DESC, " DESC", " ASC")
            End If
            Return sql
        End Function

        ''' <summary>Backquotes a plain name; "t1 AS a, t2 AS b", "lic.Field" and expressions stay as given.</summary>
        Private Shared Function Q(ByVal name As String) As String
            ' "users" becomes `users`. "db.users", or anything else with a non-word character, is
            ' left as given.
            If Regex.IsMatch(name, "^\w+$") Then Return "`" & name & "`"
            Return name
        End Function

        ''' <summary>" WHERE ..." from a String or StringBuilder, or from an ArrayList whose items are ANDed; "" when empty.</summary>
        Private Shared Function W(ByVal where As Object) As String
            Dim s As String
            If TypeOf where Is IList Then
                ' Each item is parenthesized so an OR inside stays grouped: {"a=1 OR b=2", "c=3"}
                ' gives "(a=1 OR b=2) AND (c=3)". An empty list gives no WHERE.
                s = String.Join(" AND ", CType(where, IList).Cast(Of Object).Select(Function(x) "(" & x.ToString & ")"))
            Else
                s = If(where Is Nothing, "", where.ToString)
            End If
            ' An empty or whitespace-only condition gives no WHERE clause, so the statement
            ' applies to all rows.
            Return If(s.Trim = "", "", " WHERE " & s)
        End Function

        Private Shared Function IsEmpty(ByVal v As Object) As Boolean
            ' Nothing, DBNull and any value whose text is "" count as empty. 0 does not.
            Return v Is Nothing OrElse IsDBNull(v) OrElse v.ToString = ""
        End Function
#End Region

    End Class

End Namespace
