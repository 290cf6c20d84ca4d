' Service types of the autoprovisioning service, as the editor's requests name them.
Namespace AutoprovSharedLibs.Enums.Services
    Public Enum ServiceType
        None = 0
        Queue = 1
        DataCache = 2
        PollAck = 3
        WebSocket = 4
    End Enum
End Namespace
