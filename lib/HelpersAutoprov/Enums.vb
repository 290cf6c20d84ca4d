Namespace HelpersAutoprov
    Public Class Enums
        ''' <summary>
        ''' RequestType of a partner's licence request (keys_request_history); 0 and 1 are the
        ''' values AutoprovConsts.RequestType gives the same column.
        ''' </summary>
        Public Enum ServiceRequestType
            AddLicense = 0
            TerminateLicense = 1
            ChangeQuantity = 2
        End Enum
    End Class
End Namespace
