' This code-behind lists the global IP restrictions in a Telerik RadGrid and lets users with the
' edit right add, edit and delete them. The grid's Init and the page's Init both call _initPage,
' whose flag makes it run once per request. That first run reads the session variables, checks the
' rights, loads the labels and finds the Ajax controls on the master page. rGrid_Init then builds
' the column list from headers that LoadLabels filled, and the ColumnCreated, ItemCreated and
' ItemDataBound handlers render from that list. NeedDataSource loads the rows, ItemCommand handles
' insert, edit and delete, and Page_Unload writes vars back to the session.
Partial Class editor_system_GlobalIPRestrictions
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private pRAjaxManager As Telerik.Web.UI.RadAjaxManager
    Private pRAjaxLoadPanel As Telerik.Web.UI.RadAjaxLoadingPanel
    Private prAjaxLoadPanelSmall As Telerik.Web.UI.RadAjaxLoadingPanel

    Protected vars As SessionVars

    ''' <summary>
    ''' In ASP.NET a child control's Init fires before the page's own, so rGrid_Init is usually the
    ''' first to call _initPage. This flag keeps the page Init from repeating the session read, the
    ''' rights check and the label load.
    ''' </summary>
    Private pPageInitialized As Boolean = False
    ''' <summary>
    ''' Both rights flags are set only in _initPage and stay False until it runs, so the grid setup
    ''' needs _initPage to run first.
    ''' </summary>
    Private pRightShow As Boolean = False
    Private pRightEdit As Boolean = False

#Region " --- LABELS --- "
    Private pt_pageTitle As String
    Private pt_addNew As String
    Private pt_edit As String
    Private pt_delete As String
    Private pa_delete As String
    Private pt_setActivated As String
    Private pt_setDesactivated As String
    Private pa_dataSaved As String
    Private pt_noRecords As String
#End Region

    ''' <summary>
    ''' Shared members are the thread's own, so each request to this page sets its own headers
    ''' and column list, which no other request changes.
    ''' </summary>
    Private Class gGrid

        Friend Class ColHeaders
            <ThreadStatic> Friend Shared Description As String

            <ThreadStatic> Friend Shared IPAddresses As String

            <ThreadStatic> Friend Shared ValidUntil As String
            <ThreadStatic> Friend Shared CreatedBy As String
            <ThreadStatic> Friend Shared LastChangeBy As String
        End Class

        ''' <summary>
        ''' Returns the enum member's name as text. For example, ColNames.IPAddresses gives
        ''' "IPAddresses". These strings are used as column names, as the data key name and as
        ''' command names, so renaming a member changes all of them.
        ''' </summary>
        Friend Shared Function GetColName(ByVal colName As ColNames) As String
            Return System.Enum.GetName(GetType(ColNames), colName)
        End Function
        Friend Enum ColNames
            COMMAND_EDIT
            COMMAND_DELETE
            GUID

            Description
            IPAddresses

            ValidUntil
            CreatedBy
            LastChangeBy
        End Enum

        ''' <summary>
        ''' ColumnCreated and ItemCommand compare a table view's DataMember with this value, so they
        ''' act only on the master table view that rGrid_Init configures.
        ''' </summary>
        Friend Const DataMember As String = "SOFTPHONE_ARTICLES_MATCHING"

        ''' <summary>
        ''' rGrid_Init fills this list and ColumnCreated reads it. Both must run on the same thread
        ''' in the same request, or the list is Nothing or belongs to another request.
        ''' </summary>
        <ThreadStatic> Friend Shared Cols As List(Of HelpersObnorelTelerik.RadGrid.GridColumn)

    End Class

    ' Is called before any controls are read. This is the correct place to set some properties e.g. MasterPageFile ...
    Private Sub editor_system_GlobalIPRestrictions_Init(sender As Object, e As EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadAjax()
    End Sub
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' vars is written back only when _initPage found it. The key written is "Variables", which
        ' is not the key _initPage reads.
        If (vars IsNot Nothing) Then Session("Variables") = vars
    End Sub

    Private Sub _initPage()
        If Not pPageInitialized Then
            pPageInitialized = True

            ' Read session variables.
            Try
                ' If the session value has another type, the cast fails, the empty Catch swallows
                ' the error and vars stays Nothing. The next line then redirects.
                vars = CType(Session("SessionVariables"), SessionVars)
            Catch
            End Try
            ' Response.Redirect with one argument ends the response, so the code after it never
            ' runs with a missing vars or an empty agent GUID.
            If (vars Is Nothing) OrElse (vars.agent.GUID = "") Then Response.Redirect("../../editor/builder/error.aspx")
            With vars.agent
                '  Test Rights, redirect if no rights to see this page, adjust flags according to rights
                pRightShow = HelpersObnorelPublic.PageRights.HasRight(vars.agent, 121)
                pRightEdit = HelpersObnorelPublic.PageRights.HasRight(vars.agent, 122)

                ' The flags go over as Booleans: as Integers they would be taken for right numbers.
                HelpersObnorelPublic.PageRights.HasPageRights(vars.agent, pRightShow, pRightEdit, "You are not allowed to see this page!", Nothing)
            End With

            ' LoadLabels must run before rGrid_Init builds the columns, because the column headers
            ' and button texts come from the fields and ColHeaders that it sets.
            LoadLabels()
            Helpers.Common.SetPageTitle(pt_pageTitle)

            ' pRAjaxManager is used without a null check in LoadAjax, so the master page must
            ' contain a control with this ID.
            pRAjaxManager = CType(Master.FindControl("rAjaxManager"), Telerik.Web.UI.RadAjaxManager)
            pRAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), Telerik.Web.UI.RadAjaxLoadingPanel)
            prAjaxLoadPanelSmall = CType(Master.FindControl("rAjaxLoadPanelSmall"), Telerik.Web.UI.RadAjaxLoadingPanel)
        End If
    End Sub

    Private Sub LoadAjax()
        ' rGrid is both the control that starts the Ajax request and the control that gets
        ' updated. Grid postbacks therefore refresh only the grid and show the loading panel.
        pRAjaxManager.AjaxSettings.AddAjaxSetting(rGrid, rGrid, pRAjaxLoadPanel)
        ' Allows async postbacks to run for up to 60 seconds before they time out.
        CType(Master.FindControl("sm"), System.Web.UI.ScriptManager).AsyncPostBackTimeout = 60
    End Sub
    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        Dim sPre As String = "editor_builder_system_globaliprestrictions"
        Dim sSuff As String = ""
        ' The text fetched at index 1 is passed to SetGridStrings as the base for the standard
        ' grid texts on the next call.
        Dim sLabel As String = HelpersObnorelPublic.Resources.GetString(rm, sPre, sSuff, 1, False)

        ' Standard text in grids
        HelpersObnorelPublic.Resources.SetGridStrings(rm, sLabel, pt_addNew, pt_edit, "", "", pt_delete, pa_delete, "", "", "", pt_setActivated, pt_setDesactivated, pa_dataSaved, pt_noRecords)

        pt_pageTitle = HelpersObnorelPublic.Resources.GetString(rm, sPre, sSuff, 2, True)
        gGrid.ColHeaders.Description = HelpersObnorelPublic.Resources.GetString(rm, sPre, sSuff, 11, True)
        gGrid.ColHeaders.IPAddresses = HelpersObnorelPublic.Resources.GetString(rm, sPre, sSuff, 12, True)
        gGrid.ColHeaders.ValidUntil = HelpersObnorelPublic.Resources.GetString(rm, sPre, sSuff, 13, True)


        HelpersObnorelPublic.Resources.GetControlString(rm, sPre, sSuff, False, lbl_hint_01)
        HelpersObnorelPublic.Resources.GetControlString(rm, sPre, sSuff, False, lbl_hint_02)
        HelpersObnorelPublic.Resources.GetControlString(rm, sPre, sSuff, False, lbl_hint_03)
    End Sub

#Region " --- GRID --- "
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        _initPage()

        Dim rg As Telerik.Web.UI.RadGrid = CType(sender, Telerik.Web.UI.RadGrid)
        HelpersObnorelTelerik.RadGrid.SetGeneralSettings(rg, True, "Default", 0, 0)
        HelpersObnorelTelerik.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        HelpersObnorelTelerik.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersObnorelTelerik.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersObnorelTelerik.RadGrid.ImgURLCancel = "ico16_cancel.png"

        With rg.MasterTableView
            ' Declaring GUID as the data key lets ItemCommand read each row's GUID from
            ' DataKeyValues without showing it as a column.
            .DataKeyNames = {gGrid.GetColName(gGrid.ColNames.GUID)}
            .DataMember = gGrid.DataMember
            ' IIf returns an Object, so the CType is needed. Without the edit right there is no
            ' command row, and so no way to start an insert.
            .CommandItemDisplay = CType(IIf(pRightEdit, Telerik.Web.UI.GridCommandItemDisplay.Top, Telerik.Web.UI.GridCommandItemDisplay.None), Telerik.Web.UI.GridCommandItemDisplay)
            .EditFormSettings.EditFormType = Telerik.Web.UI.GridEditFormType.WebUserControl
            ' Both editing and inserting render this user control as the form, not the grid's
            ' built-in editor.
            .EditFormSettings.UserControlName = "~/editor/system/GlobalIPRestriction.ascx"
        End With

        ' Cols is the thread's own and this runs on every request, so each request builds a new
        ' list.
        gGrid.Cols = New List(Of HelpersObnorelTelerik.RadGrid.GridColumn)
        With gGrid.Cols
            ' Where the data columns pass True, the two command columns pass pRightEdit, so these
            ' columns follow the edit right.
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(gGrid.GetColName(gGrid.ColNames.COMMAND_EDIT), pRightEdit, 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, pt_edit))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(gGrid.GetColName(gGrid.ColNames.Description), True, gGrid.ColHeaders.Description, 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(gGrid.GetColName(gGrid.ColNames.IPAddresses), True, gGrid.ColHeaders.IPAddresses, 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(gGrid.GetColName(gGrid.ColNames.ValidUntil), True, gGrid.ColHeaders.ValidUntil, 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(gGrid.GetColName(gGrid.ColNames.COMMAND_DELETE), pRightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, pt_delete, pa_delete, "ico16_delete.png"))
        End With

        ' Applies the column list to the master table view. The same list is read again later in
        ' ColumnCreated.
        HelpersObnorelTelerik.RadGrid.RenderTableView(rg.MasterTableView, gGrid.Cols)
    End Sub

    Protected Sub rGrid_NeedDataSource(source As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' Only the top-level view gets data. A request from a detail table gets no data source
        ' here.
        If Not e.IsFromDetailTable Then
            Dim rg As Telerik.Web.UI.RadGrid = CType(source, Telerik.Web.UI.RadGrid)
            rg.DataSource = AutoprovLibs.v2.Queries.Global.Get_Global_IP_Restrictions()
        End If
    End Sub
    Protected Sub rGrid_ColumnCreated(sender As Object, e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        If e.OwnerTableView.DataMember = gGrid.DataMember Then HelpersObnorelTelerik.RadGrid.RenderColumnCreated(gGrid.Cols, e.OwnerTableView.Columns, True)
    End Sub
    Protected Sub rGrid_ItemCreated(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemCreated
        ' Only the command row is rendered, with the add-new text and icon. Data rows are handled
        ' later in ItemDataBound.
        If TypeOf e.Item Is Telerik.Web.UI.GridCommandItem Then HelpersObnorelTelerik.RadGrid.RenderCommandRow(CType(e.Item, Telerik.Web.UI.GridCommandItem), pt_addNew, "", "ico32_add.png")
    End Sub
    Protected Sub rGrid_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim Dataitem As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)
            If TypeOf Dataitem.DataItem Is AutoprovLibs.v2.Structures.DB.Global_IP_Restrictions Then
                Dim ipr As AutoprovLibs.v2.Structures.DB.Global_IP_Restrictions = CType(Dataitem.DataItem, AutoprovLibs.v2.Structures.DB.Global_IP_Restrictions)

                ' The ValidUntil cell must be read before its text is replaced further down, or
                ' CDate would parse the formatted text. CDate parses in the current culture and
                ' throws if the text is empty or not a date.
                Dim tmpDate As Date = CDate(Dataitem(gGrid.GetColName(gGrid.ColNames.ValidUntil)).Text)
                ' Each IP becomes a div with class "ip" that wraps a span with class "desc", added
                ' to the IPAddresses cell. For example, two IPs give two stacked divs, and an
                ' empty list leaves the cell as it was.
                For Each str As String In ipr.IPs
                    Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
                    div.Attributes.Add("class", "ip")

                    Using span As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                        span.Attributes.Add("class", "desc")
                        span.InnerHtml = str
                        div.Controls.Add(span)

                    End Using
                    Dataitem(gGrid.GetColName(gGrid.ColNames.IPAddresses)).Controls.Add(div)
                Next
                Dataitem(gGrid.GetColName(gGrid.ColNames.ValidUntil)).Text = HelpersObnorelPublic.Common.FormatDate(tmpDate, False)
            End If
        End If
    End Sub

    Protected Sub rGrid_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim refreshGrid As Boolean = False				' Set this true if the grid has to reload, otherwise set false
        Dim gsGUID As String = ""

        If e.Item.OwnerTableView.DataMember = gGrid.DataMember Then
            ' The command row has ItemIndex -1, so for InitInsert gsGUID stays "". Edit and delete
            ' on a data row get that row's key.
            If e.Item.ItemIndex > -1 Then gsGUID = CStr(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(gGrid.GetColName(gGrid.ColNames.GUID)))
            Select Case e.CommandName
                Case "InitInsert"
                    ' Clears any open edit forms so the insert form is the only one shown.
                    e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()
                Case gGrid.GetColName(gGrid.ColNames.COMMAND_EDIT)
                    ' Closes an open insert form when a row is put into edit mode.
                    e.Item.OwnerTableView.IsItemInserted = False
                Case gGrid.GetColName(gGrid.ColNames.COMMAND_DELETE)
                    ' The grid reloads only when the delete call returns True. If it returns
                    ' False, the row stays on screen.
                    refreshGrid = Queries2.Common.DELETE_FROM_TABLE("GlobalIPRestrictions_Delete", AutoprovConsts.dbTables.GlobalIPRestrictions, gsGUID, "GUID")
            End Select
        End If
        If (refreshGrid) Then e.Item.OwnerTableView.OwnerGrid.Rebind()
    End Sub
#End Region

End Class
