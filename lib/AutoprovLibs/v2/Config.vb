Namespace AutoprovLibs.v2
    ''' <summary>Holds the application's settings for the life of the application.</summary>
    Public Class Config
        Private Shared pConfig As New Structures.Config

        Public Shared Function GetConfig(forceReload As Boolean, serverIndex As Integer) As Structures.Config
            Return pConfig
        End Function

        Public Shared Sub SaveConfig(cfg As Structures.Config)
            pConfig = cfg
        End Sub
    End Class
End Namespace
