Namespace HelpersObnorelPublic.Notification
    ''' <summary>A message in a jQuery UI dialog on the page being served.</summary>
    Public Class DialogBox
        ''' <summary>
        ''' Shows the message (HTML) once the page has loaded: titled "Information" when isOK is set,
        ''' else "Error". With closeAfterSeconds above 0 the dialog closes by itself after that time.
        ''' </summary>
        Public Shared Sub ShowDialogBox(message As String, isOK As Boolean, closeAfterSeconds As Integer)
            Dim page As UI.Page = CType(HttpContext.Current.Handler, UI.Page)
            Dim js As New Text.StringBuilder
            js.Append("$(function(){")
            js.AppendFormat("var d=$('<div></div>').html('{0}').appendTo('body').dialog({{modal:true,title:'{1}',", HttpUtility.JavaScriptStringEncode(message), If(isOK, "Information", "Error"))
            js.Append("buttons:{OK:function(){$(this).dialog('close');}},close:function(){$(this).dialog('destroy').remove();}});")
            If closeAfterSeconds > 0 Then js.AppendFormat("setTimeout(function(){{if(d.dialog('instance'))d.dialog('close');}},{0});", closeAfterSeconds * 1000)
            js.Append("});")
            page.ClientScript.RegisterStartupScript(GetType(DialogBox), message, js.ToString, True)
        End Sub
    End Class
End Namespace
