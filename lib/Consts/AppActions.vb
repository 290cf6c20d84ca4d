Namespace Consts
    ''' <summary>Rights of the actions of a page (the numbers of Enums.Rights).</summary>
    Public Enum AppActions
        pageSchemes_view = 21
        pageSchemes_edit = 22
        pageSchemes_showContacts = 25
        pageSchemes_showAccounts = 31
        pageSchemes_showParams = 41
        pageSchemes_showParamsEditor = 43
        pageSchemes_showBrandFiles = 81
        pageSchemes_showSetup = 81
    End Enum
End Namespace
