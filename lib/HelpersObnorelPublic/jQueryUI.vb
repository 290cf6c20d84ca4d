Namespace HelpersObnorelPublic
    ''' <summary>jQuery UI widgets on the page being served.</summary>
    Public Class jQueryUI
        ''' <summary>
        ''' Makes the element a modal jQuery UI dialog kept inside the form (so its controls post
        ''' back); it opens at once when autoOpen is set. options (JavaScript, e.g. "width:400") are
        ''' added to the dialog's options.
        ''' </summary>
        Public Shared Sub RegisterDialogControl(elementId As String, formId As String, title As String, autoOpen As Boolean, options As String)
            Scripts.RegisterClientScriptBlock(String.Format("$(function(){{$('#{0}').dialog({{autoOpen:{1},modal:true,width:'auto',title:'{2}'{3}}}).parent().appendTo($('#{4}'));}});",
                elementId, If(autoOpen, "true", "false"), HttpUtility.JavaScriptStringEncode(title), If(options = "", "", "," & options), formId), "")
        End Sub
    End Class
End Namespace
