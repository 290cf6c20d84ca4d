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
    End Class
End Namespace
