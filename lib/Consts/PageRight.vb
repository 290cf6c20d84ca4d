Namespace Consts
    ''' <summary>Page rights by page (the numbers of Enums.Rights).</summary>
    Public Enum PageRight
        SHOWPAGE_editor_licensing_licensePricing = 135
        EDITPAGE_editor_licensing_licensePricing = 136
    End Enum
End Namespace
