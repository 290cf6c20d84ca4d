Namespace Sessao
    Public Class Common
        Public Enum EnumAgentType
            Agent = 0
            SuperAdmin = 1
        End Enum
    End Class
End Namespace
