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

    ' Client side: __doPostBack('<UniqueID>', argument) raises AjaxRequest with that argument.
    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        Page.ClientScript.GetPostBackEventReference(Me, "")
        If _responseScripts.Count > 0 Then
            Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), UniqueID, String.Join(Environment.NewLine, _responseScripts), True)
        End If
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<div id=""{0}"" style=""display:none""></div>", ClientID)
    End Sub
End Class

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
