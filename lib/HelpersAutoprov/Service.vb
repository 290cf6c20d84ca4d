Namespace HelpersAutoprov
    Public Class Service
        ''' <summary>The service a request is addressed to, from its "service" query value (None when absent).</summary>
        Public Shared Function GetServiceType() As AutoprovSharedLibs.Enums.Services.ServiceType
            Dim result As AutoprovSharedLibs.Enums.Services.ServiceType = AutoprovSharedLibs.Enums.Services.ServiceType.None
            Dim value As String = HttpContext.Current.Request.QueryString("service")
            If value > "" AndAlso Not IsNumeric(value) Then [Enum].TryParse(value, True, result)
            Return result
        End Function
    End Class
End Namespace
