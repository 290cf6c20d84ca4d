' Stand-in for Telerik's RadWindowManager and RadWindow: hidden divs the page's own script can use as popups.
<ParseChildren(True), PersistChildren(False)>
Public Class RadWindowManager
    Inherits WebControl

    Private ReadOnly _windows As New List(Of RadWindow)

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property Windows As List(Of RadWindow)
        Get
            Return _windows
        End Get
    End Property

    ' The windows join the control tree so that their ClientIDs are those of the page.
    Protected Overrides Sub CreateChildControls()
        For Each w In _windows
            Controls.Add(w)
        Next
    End Sub

    Protected Overrides Sub OnInit(e As EventArgs)
        MyBase.OnInit(e)
        EnsureChildControls()
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<div id=""{0}"" style=""display:none"">", ClientID)
        RenderChildren(writer)
        writer.Write("</div>")
    End Sub
End Class

<ParseChildren(True), PersistChildren(False)>
Public Class RadWindow
    Inherits WebControl

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        If ID Is Nothing Then writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
        AddAttributesToRender(writer)
        writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
        writer.RenderBeginTag(HtmlTextWriterTag.Div)
        writer.RenderEndTag()
    End Sub
End Class
