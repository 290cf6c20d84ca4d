Namespace HelpersObnorelPublic
    Public Class Enums
        Public Enum Language
            English = 0
        End Enum

        Public Enum RamdomType
            AnyChar = 1
        End Enum

        ''' <summary>Lower is more: admin is a super admin.</summary>
        Public Enum AgentType
            admin = 1
            AgentCOPTweaked = 2
            agent = 3
        End Enum
    End Class
End Namespace
