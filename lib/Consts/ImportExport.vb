Namespace Consts
    Public Class ImportExport
        Public Enum ExportType
            WholeDatabase = 0
            Schemes = 1
        End Enum
    End Class
End Namespace
