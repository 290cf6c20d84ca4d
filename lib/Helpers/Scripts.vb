Namespace Helpers
    ''' <summary>Scripts of the editor pages.</summary>
    Public Class Scripts
        Public Enum InputFilterType
            IntegerValues
            Decimals
        End Enum

        ''' <summary>
        ''' Lets the text box with this client id take only digits (Decimals: also "." and ","); a
        ''' startup script, so it also reaches a control rendered by a postback of the grid.
        ''' </summary>
        Public Shared Sub RegisterInputFilterAJAX(clientID As String, filter As InputFilterType)
            Dim chars As String = If(filter = InputFilterType.Decimals, "[0-9.,]", "[0-9]")
            Dim js As String = String.Format("$('#{0}').on('keypress', function(e){{ if (e.which > 31 && !/{1}/.test(String.fromCharCode(e.which))) e.preventDefault(); }});", clientID, chars)
            Dim page As UI.Page = CType(HttpContext.Current.Handler, UI.Page)
            UI.ScriptManager.RegisterStartupScript(page, GetType(Scripts), "inputFilter_" & clientID, js, True)
        End Sub
    End Class
End Namespace
