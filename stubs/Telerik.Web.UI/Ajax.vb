' Stand-in for Telerik's RadAjaxManager and RadAjaxLoadingPanel: plain postbacks instead of AJAX.
<ParseChildren(True), PersistChildren(False)>
Public Class RadAjaxManager
    Inherits WebControl
    Implements IPostBackEventHandler

    Private ReadOnly _ajaxSettings As New AjaxSettingsCollection
    Private ReadOnly _clientEvents As New AjaxClientEvents
    Private ReadOnly _responseScripts As New List(Of String)

    Public Event AjaxRequest As EventHandler(Of AjaxRequestEventArgs)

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

    ' Scripts run once the page has loaded again.
    Public ReadOnly Property ResponseScripts As List(Of String)
        Get
            Return _responseScripts
        End Get
    End Property

    ' Client side: $find('<ClientID>').ajaxRequest(argument), or __doPostBack('<UniqueID>', argument),
    ' raises AjaxRequest with that argument.
    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        Page.ClientScript.GetPostBackEventReference(Me, "")
        ClientObjects.Register(Page)
        If _responseScripts.Count > 0 Then
            Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), UniqueID, String.Join(Environment.NewLine, _responseScripts), True)
        End If
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<div id=""{0}"" data-radajaxmanager=""{1}"" style=""display:none""></div>", ClientID, UniqueID)
    End Sub
End Class

' $find(clientID) in the page's script gives a small client object for a combo (get_value, get_text),
' the AJAX manager (ajaxRequest(argument): a postback raising AjaxRequest) or a grid
' (get_masterTableView().rebind(): a postback rebinding it).
Friend Module ClientObjects
    Sub Register(page As Page)
        page.ClientScript.RegisterStartupScript(GetType(ClientObjects), "find",
            "(function(){var f=window.$find;window.$find=function(id){var e=document.getElementById(id);" &
            "if(e&&e.getAttribute('data-radcombobox'))return{get_value:function(){return e.value},get_text:function(){return e.selectedIndex<0?'':e.options[e.selectedIndex].text}};" &
            "if(e&&e.getAttribute('data-radajaxmanager'))return{ajaxRequest:function(a){__doPostBack(e.getAttribute('data-radajaxmanager'),a)},ajaxRequestWithTarget:function(t,a){__doPostBack(t,a)}};" &
            "if(e&&e.getAttribute('data-radgrid'))return{get_masterTableView:function(){return{rebind:function(){__doPostBack(e.getAttribute('data-radgrid'),'RebindGrid')}}}};" &
            "return f?f.apply(this,arguments):null;};})();", True)
    End Sub
End Module

Public Class AjaxRequestEventArgs
    Inherits EventArgs

    Public Sub New(argument As String)
        Me.Argument = argument
    End Sub

    Public Property Argument As String
End Class

Public Class AjaxClientEvents
    Public Property OnRequestStart As String
    Public Property OnResponseEnd As String
End Class

' Which control updates which: kept only as a record, as every request is a full postback.
Public Class AjaxSettingsCollection
    Inherits List(Of AjaxSetting)

    Public Sub AddAjaxSetting(ajaxifiedControl As Control, updatedControl As Control)
        AddAjaxSetting(ajaxifiedControl, updatedControl, Nothing)
    End Sub

    Public Sub AddAjaxSetting(ajaxifiedControl As Control, updatedControl As Control, loadingPanel As RadAjaxLoadingPanel)
        Add(New AjaxSetting With {.AjaxControl = ajaxifiedControl, .UpdatedControl = updatedControl, .LoadingPanel = loadingPanel})
    End Sub
End Class

Public Class AjaxSetting
    Public Property AjaxControl As Control
    Public Property UpdatedControl As Control
    Public Property LoadingPanel As RadAjaxLoadingPanel
End Class

' Its content is shown nowhere: a full postback reloads the page instead.
<ParseChildren(False)>
Public Class RadAjaxLoadingPanel
    Inherits WebControl

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<div id=""{0}"" style=""display:none""></div>", ClientID)
    End Sub
End Class
