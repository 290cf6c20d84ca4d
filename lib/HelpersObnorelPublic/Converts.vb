Namespace HelpersObnorelPublic
    Public Class Converts
        ''' <summary>A table of the enum's members: column "value" (first) and column "name".</summary>
        Public Shared Function EnumToDataTable(enumType As Type, sortByValue As Boolean) As DataTable
            Dim dt As New DataTable(enumType.Name)
            dt.Columns.Add("value", GetType(Integer))
            dt.Columns.Add("name", GetType(String))
            For Each v As Object In [Enum].GetValues(enumType)
                dt.Rows.Add(CInt(v), [Enum].GetName(enumType, v))
            Next
            If sortByValue Then dt.DefaultView.Sort = "value ASC" : dt = dt.DefaultView.ToTable()
            Return dt
        End Function

        ''' <summary>The local time of a Unix time stamp in milliseconds (as JavaScript gives it, e.g. File.lastModified).</summary>
        Public Shared Function UnixTimeStamp2Date(milliseconds As Double) As Date
            Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(milliseconds).ToLocalTime()
        End Function
    End Class
End Namespace
