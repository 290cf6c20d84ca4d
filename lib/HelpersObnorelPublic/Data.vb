Namespace HelpersObnorelPublic
    ''' <summary>Conversions between tables, lists, XML and packed data sets.</summary>
    Public Class Data
        ''' <summary>One T per row; each column fills the public property or field of the same name (any case).</summary>
        Public Shared Function DataTableToList(Of T As New)(dt As DataTable) As List(Of T)
            ' Starts with an empty list, so a Nothing table gives an empty list rather than an
            ' exception.
            Dim list As New List(Of T)
            If dt Is Nothing Then Return list
            ' IgnoreCase lets a column named "agentname" fill a property or field declared as
            ' AgentName.
            Const flags As Reflection.BindingFlags = Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase
            For Each row As DataRow In dt.Rows
                Dim item As New T
                For Each col As DataColumn In dt.Columns
                    ' A NULL cell is skipped, so that member keeps whatever value New T gave it.
                    If IsDBNull(row(col)) Then Continue For
                    ' Both the property and the field are looked up anew for every cell. The
                    ' property wins when it is writable; a field of the same name is used only
                    ' otherwise.
                    Dim p As Reflection.PropertyInfo = GetType(T).GetProperty(col.ColumnName, flags)
                    Dim f As Reflection.FieldInfo = GetType(T).GetField(col.ColumnName, flags)
                    If p IsNot Nothing AndAlso p.CanWrite Then
                        ' The cell value goes through ChangeType first, so the stored type need
                        ' not match the member's type.
                        p.SetValue(item, ChangeType(row(col), p.PropertyType), Nothing)
                    ElseIf f IsNot Nothing Then
                        f.SetValue(item, ChangeType(row(col), f.FieldType))
                    End If
                Next
                list.Add(item)
            Next
            Return list
        End Function

        ''' <summary>
        ''' Converts a database value to the member's type. An enum is built from the number: 3 into
        ''' AgentType gives agent. A Boolean taken from a number is True for any non-zero value: a
        ''' TINYINT 1 gives True, 0 gives False. For all other targets, Convert.ChangeType is used
        ''' with the invariant culture, and a Nullable(Of Integer) target is converted to Integer.
        ''' </summary>
        Private Shared Function ChangeType(value As Object, target As Type) As Object
            If target.IsEnum Then Return [Enum].ToObject(target, Convert.ToInt64(value))
            If target Is GetType(Boolean) AndAlso Not TypeOf value Is Boolean Then Return Convert.ToInt64(value) <> 0
            Return Convert.ChangeType(value, If(Nullable.GetUnderlyingType(target), target), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A table with a column per public property of T and a row per item.</summary>
        Public Shared Function ListToDataTable(Of T)(list As List(Of T), tableName As String) As DataTable
            ' Column types use a Nullable's underlying type, because a DataColumn can't hold
            ' Nullable(Of T). For example, Integer? becomes an Integer column.
            Dim dt As New DataTable(tableName)
            ' The same props array gives the column order and the value order of each row, so
            ' values line up with their columns. An empty list gives a table with columns but no
            ' rows.
            Dim props As Reflection.PropertyInfo() = GetType(T).GetProperties()
            For Each p As Reflection.PropertyInfo In props
                dt.Columns.Add(p.Name, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType))
            Next
            For Each item As T In list
                ' A property that returns Nothing becomes DBNull, so the cell is NULL.
                dt.Rows.Add(props.Select(Function(p) If(p.GetValue(item, Nothing), DBNull.Value)).ToArray())
            Next
            Return dt
        End Function

        ''' <summary>Reads XML whose root element has the given name into a T; Nothing when it can't be read.</summary>
        Public Shared Function XMLtoGeneric(Of T)(xml As String, rootName As String, xmlNamespace As String) As T
            ' Any failure, such as malformed XML or a root name or namespace that doesn't match,
            ' returns Nothing. For a value type T this is its default value.
            Try
                ' The XmlRootAttribute replaces the root name and namespace the serializer would
                ' otherwise expect from T.
                Dim s As New Serialization.XmlSerializer(GetType(T), New Serialization.XmlRootAttribute(rootName) With {.Namespace = xmlNamespace})
                Using r As New IO.StringReader(xml)
                    Return CType(s.Deserialize(r), T)
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>The data set as XML with its schema, gzip-compressed when asked, then AES-encrypted with the password when one is given.</summary>
        Public Shared Function SerializeDataset(ds As DataSet, compress As Boolean, password As String) As Byte()
            ' The steps run in a fixed order: XML with schema, then gzip, then AES.
            ' DeserializeDataset undoes them in reverse, so it needs the same compressed flag and
            ' the same password.
            Dim ms As New IO.MemoryStream
            ds.WriteXml(ms, XmlWriteMode.WriteSchema)
            Dim bytes As Byte() = ms.ToArray()
            If compress Then
                Dim zipped As New IO.MemoryStream
                ' The gzip stream is closed at End Using, which writes its last block. Only then
                ' does zipped.ToArray hold the complete data.
                Using z As New IO.Compression.GZipStream(zipped, IO.Compression.CompressionMode.Compress)
                    z.Write(bytes, 0, bytes.Length)
                End Using
                bytes = zipped.ToArray()
            End If
            ' In VB, Nothing compares as an empty string, so both Nothing and "" skip encryption.
            If password > "" Then
                Using aes As Security.Cryptography.Aes = CreateAes(password)
                    bytes = aes.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length)
                End Using
            End If
            Return bytes
        End Function

        Public Shared Function DeserializeDataset(data As Byte(), compressed As Boolean, password As String) As DataSet
            Dim bytes As Byte() = data
            If password > "" Then
                Using aes As Security.Cryptography.Aes = CreateAes(password)
                    ' Decryption comes first because encryption was the last step of
                    ' SerializeDataset.
                    bytes = aes.CreateDecryptor().TransformFinalBlock(bytes, 0, bytes.Length)
                End Using
            End If
            Dim input As IO.Stream = New IO.MemoryStream(bytes)
            ' Decompression is added only when compressed is set. It reads from the decrypted
            ' bytes.
            If compressed Then input = New IO.Compression.GZipStream(input, IO.Compression.CompressionMode.Decompress)
            Dim ds As New DataSet
            ' ReadSchema restores the tables and column types from the schema written by WriteXml
            ' in SerializeDataset.
            ds.ReadXml(input, XmlReadMode.ReadSchema)
            input.Dispose()
            Return ds
        End Function

        ''' <summary>
        ''' Derives a key from the password with a fixed salt and 1000 iterations. The same password
        ''' always gives the same key and IV, which is how DeserializeDataset can decrypt what
        ''' SerializeDataset encrypted.
        ''' </summary>
        Private Shared Function CreateAes(password As String) As Security.Cryptography.Aes
            Dim key As New Security.Cryptography.Rfc2898DeriveBytes(password, Text.Encoding.UTF8.GetBytes("DataSetPackage"), 1000)
            Dim aes As Security.Cryptography.Aes = Security.Cryptography.Aes.Create()
            ' 32 bytes give a 256-bit key. The next GetBytes call continues the same output
            ' stream, so swapping the two calls would change both the key and the IV.
            aes.Key = key.GetBytes(32)
            aes.IV = key.GetBytes(16)
            Return aes
        End Function
    End Class
End Namespace
