' Stand-in for Telerik's RadAjaxManager and RadAjaxLoadingPanel: plain postbacks instead of AJAX.
<ParseChildren(True), PersistChildren(False)>
Public Class RadAjaxManager
    Inherits WebControl

    Private ReadOnly _ajaxSettings As New AjaxSettingsCollection
    Private ReadOnly _clientEvents As New AjaxClientEvents

    Public ReadOnly Property AjaxSettings As AjaxSettingsCollection
        Get
            Return _ajaxSettings
        End Get
    End Property

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property ClientEvents As AjaxClientEvents
        Get
            Return _clientEvents
        End Get
    End Property

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<div id=""{0}"" style=""display:none""></div>", ClientID)
    End Sub
End Class

' $find(clientID) in the page's script gives a small client object for a combo (get_value) or a grid
' (get_masterTableView().rebind(): a postback rebinding it).
Friend Module ClientObjects
    Sub Register(page As Page)
        page.ClientScript.RegisterStartupScript(GetType(ClientObjects), "find",
            "(function(){var f=window.$find;window.$find=function(id){var e=document.getElementById(id);" &
            "if(e&&e.getAttribute('data-radcombobox'))return{get_value:function(){return e.value}};" &
            "if(e&&e.getAttribute('data-radgrid'))return{get_masterTableView:function(){return{rebind:function(){__doPostBack(e.getAttribute('data-radgrid'),'RebindGrid')}}}};" &
            "return f?f.apply(this,arguments):null;};})();", True)
    End Sub
End Module

Public Class AjaxClientEvents
    Public Property OnRequestStart As String
End Class

' Which control updates which: nothing to do, as every request is a full postback.
Public Class AjaxSettingsCollection
    Public Sub AddAjaxSetting(ajaxifiedControl As Control, updatedControl As Control, loadingPanel As RadAjaxLoadingPanel)
    End Sub
End Class

' Its content is shown nowhere: a full postback reloads the page instead.
<ParseChildren(False)>
Public Class RadAjaxLoadingPanel
    Inherits WebControl

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<div id=""{0}"" style=""display:none""></div>", ClientID)
    End Sub
End Class
