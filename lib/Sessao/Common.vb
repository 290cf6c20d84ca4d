Namespace Sessao
    Public Class Common
        Public Enum EnumAgentType
            ''' <summary>
            ''' Set to 1, so the default value 0 names no member.
            ''' </summary>
            SuperAdmin = 1
        End Enum
    End Class
End Namespace
