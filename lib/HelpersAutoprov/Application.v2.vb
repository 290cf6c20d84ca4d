Namespace HelpersAutoprov
    Partial Public Class Application
        Public Class v2
            ''' <summary>
            ''' Asks the autoprovisioning service (a separate program, not part of this site) to reload
            ''' its data of the given service type. That service is not here, so nothing is reloaded:
            ''' always False.
            ''' </summary>
            Public Shared Function ReloadAutoprovAppicationData(serviceType As AutoprovSharedLibs.Enums.Services.ServiceType) As Boolean
                Return False
            End Function
        End Class
    End Class
End Namespace
