''' <summary>
''' Defines numbered permission codes in which most areas pair a view right with a modify right one
''' higher, such as AgentsShow 11 and AgentsEdit 12.
''' </summary>
Public Module Enums
    Public Enum Rights
        ''' <summary>
        ''' Zero is the value a Rights variable holds before it is assigned, so it stands for no
        ''' right.
        ''' </summary>
        NotSet = 0
        AgentsShow = 11
        AgentsEdit = 12
        SchemesShow = 21
        SchemesEdit = 22
        ContactsShow = 25
        ContactsEdit = 26
        AccountsShow = 31
        AccountsEdit = 32
        GroupsShow = 33
        GroupsEdit = 34
        GroupParamsShow = 35
        GroupParamsEdit = 36
        ParamsShow = 41
        ParamsEdit = 42
        ParamsEditorShow = 43
        ParamsEditorEdit = 44
        ParamsErrorsShow = 45
        ParamsErrorsEdit = 46
        MessagesShow = 51
        MessagesEdit = 52
        FormsShow = 55
        FormsEdit = 56
        LogsShow = 61
        ''' <summary>
        ''' For logs the slot above the view code is a delete right rather than an edit right.
        ''' </summary>
        LogsDelete = 62
        AllLogsShow = 65
        AllLogsDelete = 66
        ''' <summary>
        ''' Poll statistics have only a view code, with no matching modify code.
        ''' </summary>
        PollStatsShow = 67
        ''' <summary>
        ''' Import and export have only a modify code, with no matching view code.
        ''' </summary>
        ImportExportEdit = 72
        SoftwareShow = 81
        SoftwareEdit = 82
        ConfigurationShow = 91
        ConfigurationEdit = 92
        LicenseShow = 95
        LicenseEdit = 96
        GlobalIPRestrictionsShow = 97
        GlobalIPRestrictionsEdit = 98

        ''' <summary>
        ''' The license-management codes start at 121, leaving the values 99 to 120 unused.
        ''' </summary>
        LicenseKeysShow = 121
        LicenseKeysEdit = 122
        LicenseCalculationShow = 131
        LicenseCalculationEdit = 132
        LicensePricingShow = 135
        LicensePricingEdit = 136
        LicenseAPIIPRestrictionsShow = 137
        LicenseAPIIPRestrictionsEdit = 138
    End Enum
End Module
