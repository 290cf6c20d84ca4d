Namespace Consts
    ''' <summary>Defaults of the editor's configuration.</summary>
    Public Class ConfigManager
        ''' <summary>
        ''' A Const, so its value is compiled into each assembly that uses it; changing it means
        ''' rebuilding those assemblies too.
        ''' </summary>
        Public Const WRITE_DB_LOGS As Boolean = True
        ''' <summary>
        ''' All six default counts are 20, one constant per list so each can be changed apart.
        ''' </summary>
        Public Const DEFAULT_COUNT_SCHEMES As Integer = 20
        Public Const DEFAULT_COUNT_GROUPS As Integer = 20
        Public Const DEFAULT_COUNT_ACCOUNTS As Integer = 20
        Public Const DEFAULT_COUNT_AGENTS As Integer = 20
        Public Const DEFAULT_COUNT_LOGS As Integer = 20
        Public Const DEFAULT_COUNT_ALL_LOGS As Integer = 20
        Public Const DEFAULT_PAGE_TITLE As String = "Autoprovisioning Cloud"
    End Class
End Namespace
