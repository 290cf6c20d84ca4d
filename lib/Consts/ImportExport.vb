Namespace Consts
    Public Class ImportExport
        ''' <summary>
        ''' WholeDatabase, 0, is the only member and the enum's default value.
        ''' </summary>
        Public Enum ExportType
            WholeDatabase = 0
        End Enum
    End Class
End Namespace
