Namespace HelpersObnorelPublic
    Public Class Structures
        ''' <summary>The logged-in agent: its GUID, type, rights and the schemes it may see.</summary>
        Public Class Agent
            Public Property GUID As String = ""
            Public Property AgentType As Enums.AgentType = Enums.AgentType.agent
            Public Property Rights As New ArrayList
            Public Property Schemes As New ArrayList
        End Class
    End Class
End Namespace
