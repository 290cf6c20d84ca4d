Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

''' <summary>
''' Code-behind of the agents page; its markup is the compiled ASP.editor_system_agents_aspx. The grid
''' lists the agents, adds and edits them in place and deletes them, but never the last super admin.
''' The command row's link toggles hid_showPasswords ("1" shows the passwords) and rebinds the grid.
''' </summary>
Public Class editor_system_agents
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Any value other than "1", including the empty value on first load, masks the passwords. The
    ''' client toggle sets an empty value to "1", "1" to "0" and "0" back to "1", and the rebind
    ''' posts the new value before ItemDataBound reads it.
    ''' </summary>
    Protected WithEvents hid_showPasswords As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents rGrid As Global.Telerik.Web.UI.RadGrid

    ''' <summary>
    ''' Every string field below is filled by LoadGrid on each request, before the grid events that
    ''' read them are raised.
    ''' </summary>
    Protected vars As SessionVars
    Private pRightShow, pRightEdit As Boolean
    Private pt_addNew, pt_edit, pt_delete, pa_delete, pt_noRecords, pt_showPasswords, pa_loginNameUsed, pa_lastSuperAdmin As String

    ''' <summary>
    ''' LoadGrid runs in Init on every request, so the grid has its columns before it handles
    ''' postback commands. The two rights are also kept for ItemCreated and ItemCommand.
    ''' </summary>
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        vars = CType(Session("SessionVariables"), SessionVars)
        ' Response.Redirect ends the request, so nothing below runs without session variables and
        ' an agent GUID.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")
        pRightShow = HelpersObnorelPublic.PageRights.HasRight(vars.agent, Enums.Rights.AgentsShow)
        pRightEdit = HelpersObnorelPublic.PageRights.HasRight(vars.agent, Enums.Rights.AgentsEdit)
        HelpersObnorelPublic.PageRights.HasPageRights(vars.agent, pRightShow, pRightEdit, "You are not allowed to see this page!", Nothing)
        LoadGrid()
    End Sub

    Private Sub LoadGrid()
        Dim rm As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        Dim sPre As String = "editor_builder_system_agents"
        ' h(n) returns the resource string numbered n under the sPre prefix. For example, h(11) to
        ' h(18) are the column headers in the order the columns are added.
        Dim h As Func(Of Integer, String) = Function(n) HelpersObnorelPublic.Resources.GetString(rm, sPre, "", n, True)

        HelpersObnorelPublic.Resources.SetGridStrings(rm, h(1), pt_addNew, pt_edit, "", "", pt_delete, pa_delete, "", "", "", "", "", "", pt_noRecords)
        Helpers.Common.SetPageTitle(h(2))
        pt_showPasswords = h(3)
        pa_loginNameUsed = h(4)
        pa_lastSuperAdmin = h(5)

        rGrid.AutoGenerateColumns = False
        rGrid.AllowPaging = True
        rGrid.PageSize = vars.sys_recordsetCountAgents
        With rGrid.MasterTableView
            ' The GUID key is what ItemCommand reads with GetDataKeyValue for Update and Delete.
            ' Rows being inserted have no key, so they are saved with an empty GUID.
            .DataKeyNames = {"GUID"}
            .EditMode = GridEditMode.InPlace
            .CommandItemDisplay = GridCommandItemDisplay.Top
            .NoMasterRecordsText = pt_noRecords
            ' Hiding the edit and delete columns only hides the buttons. ItemCommand checks
            ' pRightEdit again for posted commands.
            .Columns.Add(New GridEditCommandColumn With {.Visible = pRightEdit, .ButtonType = GridButtonColumnType.ImageButton, .EditText = pt_edit,
                         .EditImageUrl = Consts.URLs.Images.Icons.x16.edit, .UpdateImageUrl = Consts.URLs.Images.Icons.x16.true, .CancelImageUrl = Consts.URLs.Images.Icons.x16.false})
            .Columns.Add(New GridBoundColumn With {.DataField = "LoginName", .HeaderText = h(11)})
            ' The bound column carries the stored password, and ItemDataBound masks it unless
            ' hid_showPasswords is "1".
            .Columns.Add(New GridBoundColumn With {.DataField = "LoginPsw", .HeaderText = h(12)})
            .Columns.Add(New GridBoundColumn With {.DataField = "Firstname", .HeaderText = h(13)})
            .Columns.Add(New GridBoundColumn With {.DataField = "Lastname", .HeaderText = h(14)})
            .Columns.Add(New GridBoundColumn With {.DataField = "Email", .HeaderText = h(15)})
            .Columns.Add(New GridBoundColumn With {.DataField = "Rights", .HeaderText = h(16)})
            ' In edit mode this column yields a Boolean, which ItemCommand turns into 1 or 0 with
            ' CBool.
            .Columns.Add(New GridCheckBoxColumn With {.DataField = "active", .HeaderText = h(17)})
            .Columns.Add(New GridCheckBoxColumn With {.DataField = "isSuperAdmin", .HeaderText = h(18)})
            .Columns.Add(New GridButtonColumn With {.Visible = pRightEdit, .CommandName = "Delete", .ButtonType = GridButtonColumnType.ImageButton,
                         .Text = pt_delete, .ConfirmText = pa_delete, .ImageUrl = Consts.URLs.Images.Icons.x16.delete})
        End With
    End Sub

    Protected Sub rGrid_NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' Raised on every rebind, including the client rebind from the passwords link, so the rows
        ' are bound again and masked or unmasked by the new hidden value.
        rGrid.DataSource = Queries2.Agents.GetAgents(False, "")
    End Sub

    Protected Sub rGrid_ItemCreated(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemCreated
        If TypeOf e.Item Is GridCommandItem Then
            ' The "add new" link of the command row needs the edit right; the passwords link does not.
            If pRightEdit Then CType(e.Item.Cells(0).Controls(0), LinkButton).Text = pt_addNew Else e.Item.Cells(0).Controls.Clear()
            ' The link is appended after the add-new control, or alone when that control was
            ' cleared. {0} is the hidden field, {1} the grid whose client master table is rebound,
            ' and {2} the link text.
            e.Item.Cells(0).Controls.Add(New LiteralControl(String.Format(" | <a href=""#"" onclick=""var h=$('#{0}');h.val(h.val()=='1'?'0':'1');$find('{1}').get_masterTableView().rebind();return false;"">{2}</a>",
                                                                          hid_showPasswords.ClientID, rGrid.ClientID, pt_showPasswords)))
        End If
    End Sub

    Protected Sub rGrid_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is GridDataItem AndAlso e.Item.ItemIndex >= 0 AndAlso hid_showPasswords.Value <> "1" Then
            ' Hidden passwords: the edit box starts empty, and an empty box keeps the password.
            Dim cell As TableCell = CType(e.Item, GridDataItem)("LoginPsw")
            ' In edit mode the bound column's editor is the TextBox at Controls(0). Outside edit
            ' mode the cell text is replaced by eight asterisks.
            If e.Item.IsInEditMode Then CType(cell.Controls(0), TextBox).Text = "" Else cell.Text = "********"
        End If
    End Sub

    Protected Sub rGrid_ItemCommand(sender As Object, e As GridCommandEventArgs) Handles rGrid.ItemCommand
        If Not pRightEdit Then Return
        Dim item As GridEditableItem = TryCast(e.Item, GridEditableItem)
        Select Case e.CommandName
            Case "Update", "PerformInsert"
                ' The insert row has no data key, so new agents get an empty GUID. That GUID also
                ' makes the last Save argument True, and it is passed to IsUsedLoginName.
                Dim agentGUID As String = If(e.CommandName = "Update", CStr(item.GetDataKeyValue("GUID")), "")
                Dim values As New Hashtable
                item.OwnerTableView.ExtractValuesFromItem(values, item)
                Dim loginName As String = CStr(values("LoginName")).Trim
                ' An empty login name and one already in use both show the same pa_loginNameUsed
                ' message.
                If loginName = "" OrElse Queries2.Agents.IsUsedLoginName(agentGUID, loginName) Then
                    ' The row stays in edit mode with what was typed.
                    HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(pa_loginNameUsed, False, 0)
                    e.Canceled = True
                    Return
                End If
                Dim loginPsw As String = CStr(values("LoginPsw"))
                ' loginPsw > "" is True for any non-empty text. When passwords are masked, the
                ' edit box starts empty, so saving without typing passes False for that flag.
                Queries2.Agents.Save(agentGUID, If(CBool(values("active")), 1, 0), If(CBool(values("isSuperAdmin")), 1, 0), CStr(values("Rights")), True, "", False,
                                     loginName, loginPsw, loginPsw > "", CStr(values("Firstname")), CStr(values("Lastname")), CStr(values("Email")), 0, agentGUID = "")
            Case "Delete"
                Dim agentGUID As String = CStr(item.GetDataKeyValue("GUID"))
                ' SetAsDeleted marks the agents row only after TryDeleteAgent returns True.
                ' Otherwise the dialog shows the pa_lastSuperAdmin text.
                If Queries2.Agents.TryDeleteAgent(agentGUID) Then
                    Queries2.Common.SetAsDeleted(AutoprovConsts.dbTables.agents, agentGUID)
                Else
                    HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(pa_lastSuperAdmin, False, 0)
                End If
        End Select
    End Sub
End Class
