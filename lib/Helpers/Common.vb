Namespace Helpers
    ''' <summary>Helpers of the editor pages.</summary>
    Public Class Common
        ''' <summary>Sets the title of the page being served.</summary>
        Public Shared Sub SetPageTitle(title As String)
            CType(HttpContext.Current.Handler, UI.Page).Title = title
        End Sub
    End Class
End Namespace
