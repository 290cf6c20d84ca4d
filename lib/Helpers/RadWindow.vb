Namespace Helpers
    ''' <summary>Scripts that open the editor's pages in the master page's window (radWin_Open).</summary>
    Public Class RadWindow
        ''' <summary>
        ''' When register is set, adds the script function showMessageEditor(isGroup, contactsType,
        ''' schemeGUID, groupGUID, accountGUID, description), which opens the message editor of the
        ''' scheme, group or account.
        ''' </summary>
        Public Shared Sub RegisterShowMessageEditor(register As Boolean)
            If Not register Then Return
            Dim page As UI.Page = CType(HttpContext.Current.Handler, UI.Page)
            HelpersObnorelPublic.Scripts.RegisterClientScriptBlock(String.Format(
                "function showMessageEditor(isGroup, type, sid, gid, aid, desc){{" &
                "radWin_Open('{0}?type=' + type + '&sid=' + sid + '&gid=' + gid + '&aid=' + aid, 'Message: ' + desc, 640, null, null);}}",
                page.ResolveUrl("~/editor/messages/messageEditor.aspx")), "showMessageEditor")
        End Sub
    End Class
End Namespace
