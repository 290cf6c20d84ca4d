''' <summary>
''' The login page: checks login name and password against the agents table, keeps the agent in
''' the session and goes on to the schemes.
''' </summary>
Public Class editor_builder_login
    Inherits System.Web.UI.Page

    Protected WithEvents txt_loginName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_loginPsw As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btn_login As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lbl_message As Global.System.Web.UI.WebControls.Label

    Protected Sub btn_login_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_login.Click
        Dim r As DataRow = Nothing
        ' A blank name skips the query, so r stays Nothing and gets the same message as a wrong
        ' password. The password is not trimmed.
        If txt_loginName.Text.Trim <> "" Then r = Queries2.Agents.GetAgent(txt_loginName.Text.Trim, txt_loginPsw.Text)
        If r Is Nothing Then
            lbl_message.Text = "Wrong login name or password!"
            Exit Sub
        End If

        Dim agent As New HelpersObnorelPublic.Structures.Agent
        agent.GUID = r("GUID").ToString
        ' isSuperAdmin 1 makes the agent an admin, and any other value makes it an agent.
        agent.AgentType = If(CInt(r("isSuperAdmin")) = 1, HelpersObnorelPublic.Enums.AgentType.admin, HelpersObnorelPublic.Enums.AgentType.agent)
        agent.Rights = HelpersObnorelPublic.Common.StringToArrayList(r("Rights").ToString, ";", GetType(Integer))
        agent.Schemes = HelpersObnorelPublic.Common.StringToArrayList(r("Schemes").ToString, ";", GetType(String))

        ' Pages read the agent back from this session key and send the user to the error page when
        ' it is missing.
        Session("SessionVariables") = New SessionVars With {.agent = agent}
        ' From /editor/builder/ this resolves to /editor/phone_params/schemes.aspx.
        Response.Redirect("../phone_params/schemes.aspx")
    End Sub
End Class
