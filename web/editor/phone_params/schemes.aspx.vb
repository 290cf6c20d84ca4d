Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports AutoprovConsts
Imports AutoprovLibs
Imports Consts
Imports HelpersObnorelTelerik
Imports HelpersObnorelTelerik.RadGrid
Imports HelpersObnorelPublic
Imports HelpersObnorelPublic.Controls
Imports HelpersObnorelPublic.Styles
Imports HelpersObnorelPublic.Enums
Imports HelpersObnorelPublic.Notification
Imports HelpersAutoprov
Imports HelpersAutoprov.Application
Imports HelpersAutoprov.Common

Partial Class editor_phone_params_schemes
    Inherits Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Declarations"
    ''' <summary>
    ''' Per-session state cast from Session("SessionVariables") in _initPage: the signed-in agent,
    ''' language, paths, page size and the scheme filter. NeedDataSource reads its filter and the
    ''' filter handlers replace it.
    ''' </summary>
    Protected vars As SessionVars
    ''' <summary>
    ''' Makes _initPage run its body once per request, whichever caller reaches it first.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' View and edit rights, read in _initPage. Edit also decides whether the add row and the edit,
    ''' duplicate, delete, remove and send-message columns are shown.
    ''' </summary>
    Private _rightShow As Boolean = False
    Private _rightEdit As Boolean = False
    ''' <summary>
    ''' Server license from an application-wide variable. It supplies the brands, the default poll
    ''' timer, the module switches, URLs and the salt key used across the grid code.
    ''' </summary>
    Private _license As ServerLicense.Lic
    ''' <summary>
    ''' Contacts column is shown only when this license module is on and the agent has the contacts
    ''' right.
    ''' </summary>
    Private _enableContacts As Boolean = False
    ''' <summary>
    ''' Enables the two ACS columns of the detail table and widens that table from 30% to 50%.
    ''' </summary>
    Private _enableACSProvisioning As Boolean = False
    ''' <summary>
    ''' Computed from the license customer GUID and the agent type; only this flag decides whether
    ''' the toggle-brand column is shown.
    ''' </summary>
    Private _IsWwwMyProvisioningSuperAdmin As Boolean = False
    Private Const _modalPopUpID As String = "ajax_popup"
    Private Const _modalEditorID As String = "ajax_editor"
    ''' <summary>
    ''' Column definitions for the master table. rGrid_ColumnCreated matches columns against this
    ''' list when the owning table has detail tables.
    ''' </summary>
    Private pGridCols As New List(Of GridColumn)
    ''' <summary>
    ''' Column definitions for the nested detail table, used when the owning table has no detail
    ''' tables.
    ''' </summary>
    Private pGridColsBis As New List(Of GridColumn)
    ''' <summary>
    ''' Command names double as column unique names. ItemCreated, ItemDataBound and ItemCommand look
    ''' cells up by them, and the client AJAX hook in LoadAjax matches the export name inside event
    ''' targets.
    ''' </summary>
    Private Const _commEdit As String = "COMMAND_Edit"
    Private Const _comm_copyGUID As String = "COMMAND_CopyGUID"
    Private Const _commEditExtend As String = "COMMAND_EditExtend"
    Private Const _commToggleBrand As String = "COMMAND_ToggleBrand"
    Private Const _commDuplicate As String = "COMMAND_Duplicate"
    Private Const _commExport As String = "COMMAND_Export"
    Private Const _commDelete As String = "COMMAND_Delete"
    ''' <summary>
    ''' Has no column of its own: ItemCreated gives this command name to the delete button of
    ''' deleted rows.
    ''' </summary>
    Private Const _commRestore As String = "COMMAND_Restore"
    Private Const _commRemove As String = "COMMAND_Remove"
    Private Const _commPollReload As String = "COMMAND_PollReload"
    Private Const _commSendMessage As String = "COMMAND_SendMessage"
    Private Const _commEcho As String = "COMMAND_Echo"
    ''' <summary>
    ''' Data key and field names, listed in DataKeyNames and read back through DataKeyValues and
    ''' GetKeyValue; renaming one breaks those lookups.
    ''' </summary>
    Private Const _i_GUID As String = "GUID"
    Private Const _i_Deleted As String = "Deleted"

    ''' <summary>
    ''' Column unique names for the icon columns. rGridItemDataBound fills each with an image whose
    ''' onclick calls the script function showDetails.
    ''' </summary>
    Private Const _i_showActions As String = "ShowActions"
    Private Const _i_ShowParams As String = "ShowParams"
    Private Const _i_ShowParamsEditor As String = "ShowParamsEditor"
    Private Const _i_ShowAccounts As String = "ShowAccounts"
    Private Const _i_ShowContacts As String = "ShowContacts"
    Private Const _i_ShowLogs As String = "ShowLogs"
    Private Const _i_ShowBrandFiles As String = "ShowBrandFiles"
    Private Const _i_ShowSetup As String = "ShowSetup"
    Private Const _i_ShowStats As String = "ShowStats"
    Private Const _i_ShowStatsDev As String = "ShowStatsDev"

    ''' <summary>
    ''' Field names of scheme data shown as plain columns in the master table.
    ''' </summary>
    Private Const _i_Active As String = "active"
    Private Const _i_Description As String = "Description"
    Private Const _i_DisablePoll As String = "disablePoll"
    Private Const _i_pollTimer As String = "pollTimer"

    ''' <summary>
    ''' ACS fields shown in the detail table only when ACS provisioning is licensed.
    ''' </summary>
    Private Const _i_ACSActive As String = "ACSActive"
    Private Const _i_ACSServer As String = "ACSServer"

    Private Const _i_PriorPoll As String = "priorPoll"
    Private Const _i_pollIndex As String = "pollIndex"
    Private Const _i_brandId As String = "brandId"
    Private Const _i_maxLicences As String = "maxLicences"
    Private Const _i_pollCount As String = "pollCount"
    Private Const _i_validUntil As String = "validUntil"
    Private Const _i_ForceDisplayName As String = "forceDisplayName"
    Private Const _i_ForceUsername As String = "forceUsername"
    Private Const _i_ForceAuthUsername As String = "forceAuthUsername"
    Private Const _i_ForcePassword As String = "forcePassword"
    Private Const _i_fetchUrlSequence As String = "fetchUrlSequence"
    Private Const _i_setupTemplate As String = "SetupTemplate"
    Private Const _i_compiledVersion As String = "CompiledVersion"
    Private Const _i_compiledOn As String = "CompiledOn"
    Private Const _i_hasAlternativeSetupTemplate As String = "hasAlternativeSetupTemplate"
    Private Const _i_SkipLicenseDateCheck As String = "SkipLicenseDateCheck"
    ''' <summary>
    ''' Popup width in pixels for the profile and profile-extend windows. LoadJS writes it into the
    ''' generated showDetails function.
    ''' </summary>
    Private Const pPopupWidthScheme As Integer = 640

    ''' <summary>
    ''' Page title, filled by LoadLabels and passed to SetPageTitle.
    ''' </summary>
    Private _t_pageTitle As String
    Private _t_addNew, _t_edit, _t_setActivated, _t_setDesactivated, _
        _t_delete, _t_duplicate, _a_duplicate, _t_restore, _t_remove, _a_delete, _a_remove, _a_dataSaved, _t_noRecords As String
    Private _t_export, _a_export As String
    Private _t_sendMessage As String
    Private _a_schemeDuplicated As String
    Private _t_PollReload, _a_PollReload As String
    ''' <summary>
    ''' Column header texts, resources 10 to 30. They must be loaded before rGrid_Init builds the
    ''' columns.
    ''' </summary>
    Private _h_active, _h_setupTemplate, _h_compiledVersion, _h_compiledOn, _h_description, _h_phoneId, _h_disablePoll, _
        _h_pollTimer, _h_priorPoll, _h_pollIndex, _h_brandId, _
        _h_ACSActive, _h_ACSServer, _h_fetchUrlSequence, _h_maxLicences, _h_validUntil, _h_force, _h_forceDisplayName, _h_forceUsername, _h_forceAuthUsername, _h_forcePassword As String
    ''' <summary>
    ''' Message strings from resources 37 to 44, loaded by LoadLabels.
    ''' </summary>
    Private _e_checkInput, _e_emptyDescription, _e_emptyPhoneID, _e_invalidmMaxLicences, _
        _e_invalidDate, _e_existingDescription, _e_existingPhoneId, _e_emptyParams As String
    ''' <summary>
    ''' Tooltips for the per-row icon columns. The two poll statistics ones are fixed English text
    ''' rather than resources.
    ''' </summary>
    Private _t_params, _t_paramsEditor, _t_accounts, _t_logs, _t_contacts, _t_brandSetups, _t_pollStats, _t_pollStatsDEV, _t_echo, _t_brandFiles As String
    Private _t_activeScheme, _t_notActiveScheme As String
    Private _t_duplicateSchemesParams, _t_duplicateSchemesParamsGroups, _t_duplicateSchemesParamsGroupsAccounts As String
    Private _t_toggleBrand, _a_toggleBrand As String

    ''' <summary>
    ''' Integer values are written into the generated script (getUrl, getTitle, showDetails) and
    ''' into each row's onclick strings, so server and client agree only while these numbers stay as
    ''' they are.
    ''' </summary>
    Private Enum enuShowDetailTypes As Integer
        scheme = 0
        schemeExtend = 1
        params = 2
        paramsEditor = 3
        accounts = 4
        logs = 5
        contacts = 6
        pollStats = 7
        pollStatsDEV = 8
        brandFiles = 9
        brandSetups = 10
    End Enum

    ''' <summary>
    ''' Values become the radio item values of the duplicate dialog and are compared as strings in
    ''' btn_DuplicateScheme_Click. NotSet is never offered.
    ''' </summary>
    Private Enum enuDuplicateSchemeMethod As Integer
        NotSet = 0
        Schemes_Params = 1
        Schemes_Params_Groups = 2
        Schemes_Params_Groups_Accounts = 3
    End Enum
#End Region

#Region "Init"
    ''' <summary>
    ''' Called from rGrid_Init, which runs before Page_Load. It loads the session, rights, license
    ''' flags and labels that the column definitions depend on.
    ''' </summary>
    Private Sub _initPage()
        If Not _pageInitialized Then
            _pageInitialized = True
            ' Yields Nothing when the session holds no such entry; the next check sends the user
            ' away in that case.
            vars = CType(Session("SessionVariables"), SessionVars)
            ' OrElse keeps vars.agent from being read when vars is Nothing. An agent with an empty
            ' GUID is treated as not signed in.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then
                Response.Redirect("../../editor/builder/error.aspx")
            End If
            With vars.agent
                _rightShow = PageRights.HasRight(vars.agent, AppActions.pageSchemes_view)
                _rightEdit = PageRights.HasRight(vars.agent, AppActions.pageSchemes_edit)
                ' Passes both rights and the denial text to the shared page-rights check before
                ' anything else is built.
                PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!", Nothing)

                _license = CType(GetApplicationGlobalVariable("AppVarName_License"), ServerLicense.Lic)
                ' The result only gates the toggle-brand column in rGrid_Init.
                _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, .AgentType)
                _enableContacts = ServerLicense.ModuleIsenabled(_license, ServerLicense.Enums.Modules.enableContacts)
                _enableACSProvisioning = ServerLicense.ModuleIsenabled(_license, ServerLicense.Enums.Modules.enableACSProvisionning)
            End With
            ' Labels must exist before the columns are defined, because the headers, button texts
            ' and duplicate radio items all come from these fields.
            LoadLabels()
            Helpers.Common.SetPageTitle(_t_pageTitle)
            ' Seeds the session filter on the first request so the first NeedDataSource already
            ' has a filter to pass to getSchemes.
            If Not IsPostBack Then SetFilter()
        End If
    End Sub
#End Region

#Region "Page_Load"
    ''' <summary>
    ''' AJAX settings and the script block are registered on every request. Filter controls are
    ''' filled only on the first request, and their items come back from view state on postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        LoadAjax()
        If Not IsPostBack Then
            LoadObjects()
        End If
        LoadJS()
        ' Registers the message-editor window support; the send-message column calls
        ' showMessageEditor.
        Helpers.RadWindow.RegisterShowMessageEditor(True)
    End Sub

    ''' <summary>
    ''' Writes vars back into the session at the end of each request in which it was loaded.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("Variables") = vars
    End Sub

    ''' <summary>
    ''' Builds the client functions that the grid's onclick strings call: getUrl, getTitle,
    ''' showDetails and showDuplicateScheme, plus a clipboard handler. Everything is registered as
    ''' one script block.
    ''' </summary>
    Private Sub LoadJS()
        Dim t_ajaxRequestArgs, window_JS_WinName As String
        Dim sb As New System.Text.StringBuilder()
        Dim c_newLine As String = Environment.NewLine

        ' Client id of a hidden field on the master page. showDetails writes the grid's UniqueID
        ' into it before opening a window.
        t_ajaxRequestArgs = DirectCast(Master.FindControl("hid_AjaxRequestArgs"), HiddenField).ClientID
        window_JS_WinName = DirectCast(Master.FindControl("rWinManager"), Telerik.Web.UI.RadWindowManager).Windows(0).ClientID()


        ' On document ready, the clipboard library is wired to every element with the class
        ' clipboard. These are the GUID buttons built per row in rGridItemDataBound.
        sb.Append(c_newLine & "$(function(){")
        sb.Append(c_newLine & "    var clipboard = new Clipboard('.clipboard');")
        sb.Append(c_newLine & "    clipboard.on('success', function(e){")
        ' Shows the copied text from the button's data-clipboard-text attribute in a dialog.
        sb.Append(c_newLine & "        akDialogShow('GUID ""<b><i>{0}</i></b>"" copied successfuly to clipboard'.format(e.text), true, 3);")
        sb.Append(c_newLine & "    });")
        ' A button element inside the form submits by default. Preventing the default keeps a copy
        ' click from posting the page back.
        sb.Append(c_newLine & "    $('.clipboard').click(function(e){ e.preventDefault() });")
        ' Braces are doubled because AppendFormat treats single braces as placeholders. Clicking
        ' div_stats opens the overall statistics page at 1600 by 800.
        sb.AppendFormat(c_newLine & "  $('#{0}').click(function(){{ radWin_Open('{1}', '', 1600, 800, null) }});", div_stats.ClientID, Me.ResolveUrl("~/editor/stats/statsAllDEV.aspx"))
        sb.Append(c_newLine & "});")

        ' getUrl maps a detail type number to a page and appends the scheme id. For example, type
        ' 2 with sid g gives params.aspx?sid=g&top_width= followed by the browser window width.
        sb.Append(c_newLine & "function getUrl(type, sid){")
        sb.Append(c_newLine & "    var url = '';")
        ' Types 0 and 1 open the same scheme page; the &type=0 or &type=1 added after the query
        ' string tells them apart. An unmatched type leaves the path empty and only the query
        ' string is returned.
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.scheme), "../../editor/phone_params/scheme.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.schemeExtend), "../../editor/phone_params/scheme.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.params), "../../editor/phone_params/params.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.paramsEditor), "../../editor/phone_params/paramsEditor.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.accounts), "../../editor/phone_params/groups.v2.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.contacts), "../../editor/phone_params/contacts.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.logs), "../../editor/logs/logsScheme.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.brandFiles), "../../editor/phone_params/brandFiles.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.brandSetups), "../../editor/phone_params/setup.aspx")
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.pollStats), Me.ResolveUrl("~/editor/stats/statsPollingScheme.aspx"))
        sb.AppendFormat(c_newLine & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.pollStatsDEV), Me.ResolveUrl("~/editor/stats/statsDEV.aspx"))
        sb.Append(c_newLine & "    url = url + '?sid=' + sid + '&top_width=' + $(window).width();")
        sb.AppendFormat(c_newLine & "if (type=={0}) url += '&type=0';", CInt(enuShowDetailTypes.scheme))
        sb.AppendFormat(c_newLine & "if (type=={0}) url += '&type=1';", CInt(enuShowDetailTypes.schemeExtend))
        sb.Append(c_newLine & "    return url;")
        sb.Append(c_newLine & "}")

        ' getTitle wraps the type's label and the scheme description in two spans. The result is
        ' used as the window title in showDetails.
        sb.Append(c_newLine & "function getTitle(type, desc){")
        sb.Append(c_newLine & "    var title = '';")
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Profile';", CInt(enuShowDetailTypes.scheme))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Profile Extend';", CInt(enuShowDetailTypes.schemeExtend))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Params';", CInt(enuShowDetailTypes.params))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Params editor';", CInt(enuShowDetailTypes.paramsEditor))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Groups/Accounts';", CInt(enuShowDetailTypes.accounts))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Contacts';", CInt(enuShowDetailTypes.contacts))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Logs';", CInt(enuShowDetailTypes.logs))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Brand files';", CInt(enuShowDetailTypes.brandFiles))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Setup builder';", CInt(enuShowDetailTypes.brandSetups))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Poll statistics';", CInt(enuShowDetailTypes.pollStats))
        sb.AppendFormat(c_newLine & "if (type=={0}) title = 'Whole poll statistics';", CInt(enuShowDetailTypes.pollStatsDEV))
        sb.Append(c_newLine & "    title = ""<span class='subTitle2'>""+ title +""</span><span class='description2'>""+ desc +""</span>"";")
        sb.Append(c_newLine & "    return title;")
        sb.Append(c_newLine & "}")

        ' showDetails handles the accounts type on its own. It opens a named browser window sized
        ' from the screen, e.g. an available width of 1920 and height of 1040 give 1840 by 820 at
        ' top 160. Because the window name is fixed, later clicks load into the same window.
        sb.Append(c_newLine & "function showDetails(type, sid, desc){")
        sb.AppendFormat(c_newLine & "  if (type=={0}) {{", CInt(enuShowDetailTypes.accounts))
        sb.Append(c_newLine & "            let specs = [];")
        sb.Append(c_newLine & "            specs.push('width=' + (screen.availWidth - 80));")
        sb.Append(c_newLine & "            specs.push('height=' + (screen.availHeight - 160 - 60));")
        sb.Append(c_newLine & "            specs.push('top=160');")
        sb.Append(c_newLine & "            specs.push('left=30');")
        sb.Append(c_newLine & "            specs.push('menubar=0');")
        sb.Append(c_newLine & "            specs.push('location=0');")
        sb.Append(c_newLine & "            specs.push('titlebar=0');")
        sb.Append(c_newLine & "            specs.push('resizable=1');")
        sb.Append(c_newLine & "            specs.push('scrollbars=yes');")
        sb.Append(c_newLine & "            specs.push('status=1');")
        sb.AppendFormat(c_newLine & "      let popup = window.open('{0}?sid=' + sid, 'popup_groups_account', specs.join(','));", "../../editor/phone_params/groups.v2.aspx")
        sb.Append(c_newLine & "            popup.focus();")
        sb.Append(c_newLine & "            return;")
        sb.Append(c_newLine & "        }")
        ' Every other type opens in a RadWindow. The default width is the page width minus 60;
        ' profile, profile-extend and brand files use 640 and setup builder uses 520.
        sb.Append(c_newLine & "    let width = $(window).width() - 60;")
        sb.AppendFormat(c_newLine & "if (type=={0}) width = {1};", CInt(enuShowDetailTypes.scheme), pPopupWidthScheme)
        sb.AppendFormat(c_newLine & "if (type=={0}) width = {1};", CInt(enuShowDetailTypes.schemeExtend), pPopupWidthScheme)
        sb.AppendFormat(c_newLine & "if (type=={0}) width = 640;", CInt(enuShowDetailTypes.brandFiles))
        sb.AppendFormat(c_newLine & "if (type=={0}) width = 520;", CInt(enuShowDetailTypes.brandSetups))
        ' Stores the grid's UniqueID in the master page hidden field before the window opens.
        sb.AppendFormat(c_newLine & "$('#{0}').val('{1}');", t_ajaxRequestArgs, rGrid.UniqueID)

        sb.AppendFormat(c_newLine & "radWin_Open(getUrl(type, sid), getTitle(type, desc), width, null, $('#{0}'));", rGrid.ClientID)
        sb.Append(c_newLine & "}")

        ' showDuplicateScheme puts the scheme GUID in hid_ExportSchemeGUID and the description in
        ' the dialog. It then opens the jQuery UI dialog registered in LoadObjects, whose button
        ' posts back to btn_DuplicateScheme_Click.
        sb.Append(c_newLine & "function showDuplicateScheme(sid, desc){")
        sb.AppendFormat(c_newLine & "  $('#{0}').val(sid);", hid_ExportSchemeGUID.ClientID)
        sb.AppendFormat(c_newLine & "  $('#{0}').html(desc);", td_DuplicateSchemeDesc.ClientID)
        sb.AppendFormat(c_newLine & "  $('#{0}').dialog('open')", tbl_DuplicateScheme.ClientID)
        sb.Append(c_newLine & "}")

        ' Registered through ScriptManager under a fixed key, so the block is also emitted on AJAX
        ' partial postbacks and only once per page.
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "js_editor_phone_params_schemes", sb.ToString, True)
    End Sub

    ''' <summary>
    ''' Makes the grid update itself through the master page's AJAX manager, with its loading panel.
    ''' It also hooks the request start so exports bypass AJAX.
    ''' </summary>
    Private Sub LoadAjax()
        Dim rAjax As Telerik.Web.UI.RadAjaxManager = DirectCast(Master.FindControl("rAjaxManager"), Telerik.Web.UI.RadAjaxManager)
        Dim rAjaxLoadPnl As Telerik.Web.UI.RadAjaxLoadingPanel = DirectCast(Master.FindControl("rAjaxLoadPanel"), Telerik.Web.UI.RadAjaxLoadingPanel)
        rAjax.AjaxSettings.AddAjaxSetting(rGrid, rGrid, rAjaxLoadPnl)
        rAjax.ClientEvents.OnRequestStart = "rAjaxManager_OnRequestStart"

        Dim sb As New System.Text.StringBuilder
        sb.Append("function rAjaxManager_OnRequestStart(ajaxManager, eventArgs) {")
        ' A file download cannot be delivered through a partial AJAX update. Any event target
        ' containing the export command name is therefore sent as a full postback, so the
        ' attachment written in rGrid_ItemCommand reaches the browser.
        sb.AppendFormat("   if (eventArgs.get_eventTarget().indexOf('{0}') >= 0)", _commExport)
        sb.Append("             eventArgs.set_enableAjax(false);")
        sb.Append("}")
        Scripts.RegisterClientScriptBlock(sb.ToString, "")
    End Sub

    ''' <summary>
    ''' Reads every label from the page's resource set in the session language, by numeric index.
    ''' Only the poll statistics tooltips and the duplicate options are fixed English text.
    ''' </summary>
    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager
        Dim pagename, et, gridText As String

        rm = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        pagename = "editor_builder_phone_params_schemes"
        et = ""

        gridText = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 1, False)
        ' Resource 1 is one text that SetGridStrings spreads over the thirteen grid strings passed
        ' by reference.
        HelpersObnorelPublic.Resources.SetGridStrings(rm, gridText, _t_addNew, _t_edit, _t_duplicate, _a_duplicate, _t_delete, _a_delete, _t_restore, _t_remove, _a_remove, _t_setActivated, _t_setDesactivated, _a_dataSaved, _t_noRecords)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, False, btn_FilterSet)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, False, btn_FilterClear)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, True, lbl_FilterBrandId)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, True, lbl_FilterAgents)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, True, lbl_FilterDescription)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, True, lbl_FilterSchemeGUID)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, True, lbl_FilterSkipLicenseDateCheck)
        HelpersObnorelPublic.Resources.GetControlString(rm, pagename, et, True, lbl_FilterDeleted)

        _t_pageTitle = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 2, True)
        _h_active = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 10, True)
        _h_description = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 11, True)
        _h_phoneId = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 12, True)
        _h_disablePoll = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 13, True)
        _h_pollTimer = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 14, True)
        _h_priorPoll = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 15, True)
        _h_pollIndex = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 16, True)
        _h_brandId = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 17, True)
        _h_ACSActive = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 18, True)
        _h_ACSServer = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 19, True)
        _h_maxLicences = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 20, True)
        _h_validUntil = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 21, True)
        _h_force = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 22, True)
        _h_forceDisplayName = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 23, True)
        _h_forceUsername = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 24, True)
        _h_forceAuthUsername = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 25, True)
        _h_forcePassword = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 26, True)
        _h_fetchUrlSequence = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 27, True)
        _h_setupTemplate = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 28, True)
        _h_compiledVersion = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 29, True)
        _h_compiledOn = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 30, True)

        _t_export = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 31, False)
        _a_export = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 32, False)
        _t_sendMessage = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 33, False)
        _t_PollReload = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 34, False)
        _a_PollReload = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 35, False)
        _a_schemeDuplicated = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 36, False)

        _e_checkInput = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 37, False)
        _e_emptyDescription = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 38, False)
        _e_emptyPhoneID = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 39, False)
        _e_existingDescription = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 40, False)
        _e_existingPhoneId = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 41, False)
        _e_emptyParams = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 42, False)
        _e_invalidDate = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 43, False)
        _e_invalidmMaxLicences = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 44, False)

        _t_toggleBrand = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 47, False)
        _a_toggleBrand = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 48, False)

        _t_params = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 50, False)
        _t_paramsEditor = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 51, False)
        _t_accounts = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 52, False)
        _t_contacts = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 53, False)
        _t_logs = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 54, False)
        _t_brandSetups = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 55, False)
        _t_brandFiles = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 56, False)
        _t_activeScheme = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 57, False)
        _t_notActiveScheme = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 58, False)
        _t_echo = HelpersObnorelPublic.Resources.GetString(rm, pagename, et, 59, False)
        ' Fixed English text, also used as tooltips in rGridItemDataBound.
        _t_pollStats = "Poll statistics"
        _t_pollStatsDEV = "Whole poll statistics"

        ' Texts of the three duplicate radio items added in LoadObjects.
        _t_duplicateSchemesParams = "Schemes & params"
        _t_duplicateSchemesParamsGroups = "Schemes, params & groups"
        _t_duplicateSchemesParamsGroupsAccounts = "Schemes, params, groups & accounts"
    End Sub
#End Region

#Region "LoadObjects"
    ''' <summary>
    ''' Runs only on the first request. It fills the filter controls, the agent lists and the
    ''' duplicate dialog; on later requests they keep their state through view state.
    ''' </summary>
    Private Sub LoadObjects()
        setBrandButton()

        hid_AlphaIndex.Value = Request.QueryString("alphaIndex")

        Dim dt As DataTable
        ' Brand toggle, deleted filter and skip-date filter appear only when the license enables
        ' branding and the agent type is exactly admin. And evaluates both sides.
        div_Brands.Visible = _license.enableBranding And vars.agent.AgentType = AgentType.admin
        div_filterDeleted.Visible = _license.enableBranding And vars.agent.AgentType = AgentType.admin

        div_filterSkipLicenseDateCheck.Visible = _license.enableBranding And vars.agent.AgentType = AgentType.admin

        td_agents.Visible = False
        div_FilterAgents.Visible = False
        ' Agent lists are built only for agent types ordered below AgentCOPTweaked, and only when
        ' the query returns rows. Both lists start with a blank item meaning no agent chosen.
        If vars.agent.AgentType < AgentType.AgentCOPTweaked Then
            dt = Queries2.Agents.GetAgents_NamesList()
            If dt.Rows.Count > 0 Then
                td_agents.Visible = True
                div_FilterAgents.Visible = True

                With dd_Agents
                    ' Picking an agent posts back at once and runs dd_Agents_SelectedIndexChanged.
                    .AutoPostBack = True
                    .DataSource = dt
                    .DataTextField = "Name"
                    .DataValueField = _i_GUID
                    .DataBind()
                    .Items.Insert(0, New ListItem("", ""))
                End With

                With dd_FilterAgents
                    .DataSource = dt
                    .DataTextField = "Name"
                    .DataValueField = _i_GUID
                    .DataBind()
                    .Items.Insert(0, New ListItem("", ""))
                End With
            End If
        End If

        ' Value 0 is the blank "any brand" item. It is followed by enabled license brands only,
        ' keyed by brand id. SetFilter converts the posted value with CInt, and ResetFilterValues
        ' selects 0 again.
        With dd_FilterBrandId
            .Items.Add(New ListItem("", CStr(0)))
            For Each lb As ServerLicense.LicBrand In _license.Brands.FindAll(Function(x) x.Enabled)
                .Items.Add(New ListItem(lb.BrandName, CStr(lb.BrandID)))
            Next
        End With
        ' Values 1 to 3 come from enuDuplicateSchemeMethod. The first item is preselected so the
        ' dialog always posts a method.
        With rad_DuplicateScheme
            .CellPadding = 0
            .CellSpacing = 0
            .Items.Add(New ListItem(_t_duplicateSchemesParams, CStr(enuDuplicateSchemeMethod.Schemes_Params)))
            .Items.Add(New ListItem(_t_duplicateSchemesParamsGroups, CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups)))
            .Items.Add(New ListItem(_t_duplicateSchemesParamsGroupsAccounts, CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts)))
            .Items(0).Selected = True
        End With
        tbox_FilterSchemeGUID.Width = Unit.Pixel(200)
        btn_FilterSet.ImageUrl = URLs.Images.Icons.x16.filter
        btn_FilterClear.ImageUrl = URLs.Images.Icons.x16.filter_
        btn_DuplicateScheme.ImageUrl = URLs.Images.Icons.x32.duplicate

        ' Turns the duplicate table into a jQuery UI dialog, passing the form's client id and the
        ' duplicate label as its title.
        jQueryUI.RegisterDialogControl(tbl_DuplicateScheme.ClientID, Form.ClientID, _t_duplicate, False, "")
    End Sub

    ''' <summary>
    ''' Icon and alternate text follow vars.FilterSchemes.IsBrand. The text names the mode a click
    ''' will switch to. Nothing changes while the brand controls are hidden.
    ''' </summary>
    Private Sub setBrandButton()
        If div_Brands.Visible Then
            If vars.FilterSchemes.IsBrand Then
                btn_Brands.ImageUrl = URLs.Images.Icons.x16.brandX
                btn_Brands.AlternateText = "Click to show auto-provisioning schemes"
            Else
                btn_Brands.ImageUrl = URLs.Images.Icons.x16.brand_
                btn_Brands.AlternateText = "Click to show brand schemes"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips only IsBrand in the session filter and keeps the other filter values. The rebind makes
    ''' NeedDataSource reload with the new mode.
    ''' </summary>
    Protected Sub btn_Brands_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_Brands.Click
        vars.FilterSchemes.IsBrand = Not vars.FilterSchemes.IsBrand
        setBrandButton()
        rGrid.Rebind()
    End Sub

    Protected Sub dd_Agents_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_Agents.SelectedIndexChanged
        ' Takes the raw posted value rather than the control's SelectedValue; an empty value comes
        ' from the blank first item.
        hid_AgentGUID.Value = Request.Form(dd_Agents.UniqueID)
        rGrid.Rebind()
    End Sub 'dd_Agents_SelectedIndexChanged

    ''' <summary>
    ''' The filter must be replaced before Rebind, because Rebind triggers NeedDataSource, which
    ''' reads vars.FilterSchemes.
    ''' </summary>
    Private Sub btn_FilterSet_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_FilterSet.Click
        SetFilter()
        rGrid.Rebind()
    End Sub

    ''' <summary>
    ''' Clears the controls and resets the session filter before rebinding, in the same order as the
    ''' set button.
    ''' </summary>
    Private Sub btn_FilterClear_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_FilterClear.Click
        ResetFilterValues()
        rGrid.Rebind()
    End Sub

    ''' <summary>
    ''' Builds a new session filter from posted form values. IsBrand is kept from the current filter
    ''' and the alpha index comes from the query string.
    ''' </summary>
    Private Sub SetFilter()
        Dim _alphaIndex, _description, _schemeGUID, _onlyThisAgentGUID As String
        Dim _brandId As Integer
        Dim _SkipLicenseDateCheck As Structures.Schemes.Filter.SkipLicenseDateCheckValues
        Dim _isBrand, _isSuperAdmin, _deleted As Boolean

        _isBrand = vars.FilterSchemes.IsBrand
        _alphaIndex = Request.QueryString("alphaIndex")
        ' Posted brand value: 0 for the blank item, otherwise a license brand id.
        _brandId = CInt(Request.Form(dd_FilterBrandId.UniqueID))
        _description = Request.Form(tbox_FilterDescription.UniqueID)
        _schemeGUID = Request.Form(tbox_FilterSchemeGUID.UniqueID)
        ' -1 means no skip-date filter. Ticking the box switches it to True; an unticked box does
        ' not filter on false.
        _SkipLicenseDateCheck = -1 'not checked
        _deleted = GetCheckBoxValue(cbox_FilterDeleted) = 1
        ' Agent types ordered at or below admin count as super admin. Only they get the agent
        ' filter; others keep an empty agent GUID.
        _isSuperAdmin = vars.agent.AgentType <= AgentType.admin
        _onlyThisAgentGUID = String.Empty

        If GetCheckBoxValue(cbox_FilterSkipLicenseDateCheck) = 1 Then _SkipLicenseDateCheck = enuNinjaTools.TrueFalse.True

        If _isSuperAdmin Then
            _onlyThisAgentGUID = Request.Form(dd_FilterAgents.UniqueID)
        End If

        ' AllowedSchemeGUIDs is a new ArrayList copied from the agent's scheme list, so the filter
        ' does not share the agent's list object.
        With vars
            .FilterSchemes = New Structures.Schemes.Filter With {
                .IsBrand = _isBrand,
                .AlphaIndex = _alphaIndex,
                .SchemeGUID = _schemeGUID,
                .Description = _description,
                .BrandId = _brandId,
                .IsSuperAdmin = _isSuperAdmin,
                .AllowedSchemeGUIDs = New ArrayList(vars.agent.Schemes),
                .OnlyThisAgentGUID = _onlyThisAgentGUID,
                .SkipLicenseDateCheck = _SkipLicenseDateCheck,
                .Deleted = _deleted
            }
        End With
    End Sub

    ''' <summary>
    ''' Clears the visible filter controls and replaces the session filter with one carrying only
    ''' the brand mode, alpha index, super-admin flag and allowed schemes. The other filter members
    ''' keep their defaults.
    ''' </summary>
    Private Sub ResetFilterValues()
        tbox_FilterDescription.Text = String.Empty
        tbox_FilterSchemeGUID.Text = String.Empty
        cbox_FilterSkipLicenseDateCheck.Checked = False
        cbox_FilterDeleted.Checked = False

        SetSelectedItem(dd_FilterBrandId, CStr(0))
        SetSelectedItem(dd_FilterAgents, "")

        Dim _isSuperAdmin, _isBrand As Boolean
        Dim _alphaIndex As String

        _isSuperAdmin = vars.agent.AgentType <= AgentType.admin
        _isBrand = vars.FilterSchemes.IsBrand
        _alphaIndex = Request.QueryString("alphaIndex")

        With vars
            .FilterSchemes = New Structures.Schemes.Filter With {
                .IsBrand = _isBrand,
                .AlphaIndex = _alphaIndex,
                .IsSuperAdmin = _isSuperAdmin,
                .AllowedSchemeGUIDs = New ArrayList(vars.agent.Schemes)
            }
        End With
    End Sub

    'Duplicate scheme
    Protected Sub btn_DuplicateScheme_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_DuplicateScheme.Click
        ' Handles the duplicate dialog's button. The scheme GUID comes from the hidden field that
        ' showDuplicateScheme filled on the client.
        Dim sGUID As String

        sGUID = Request.Form(hid_ExportSchemeGUID.UniqueID)
        ' In VB a string comparison treats Nothing as empty, so this is false for both a missing
        ' and an empty value and true for any non-empty GUID.
        If sGUID > "" Then
            Dim bAccounts As Boolean
            Dim bGroups As Boolean
            Dim cScheme As String

            cScheme = ""
            bGroups = False
            bAccounts = False
            ' "2" gives groups without accounts and "3" gives groups and accounts. "1" or any
            ' unmatched value leaves both False, which copies the scheme and its params only.
            Select Case Request.Form(rad_DuplicateScheme.UniqueID)
                Case CStr(enuDuplicateSchemeMethod.Schemes_Params)
                    bGroups = False
                    bAccounts = False
                Case CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups)
                    bGroups = True
                    bAccounts = False
                Case CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts)
                    bGroups = True
                    bAccounts = True
            End Select
            ' Whatever cScheme holds after a successful call is what gets added to the agent's
            ' scheme list below.
            If Queries2.Schemes.duplicateScheme(sGUID, cScheme, bGroups, bAccounts) Then
                ' For AgentCOPTweaked agents the new scheme is added to the in-memory list, which
                ' SetFilter copies into AllowedSchemeGUIDs. The list is also saved as a
                ' semicolon-separated string.
                If vars.agent.AgentType = AgentType.AgentCOPTweaked Then
                    vars.agent.Schemes.Add(cScheme)
                    Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersObnorelPublic.Common.ArrayToString(vars.agent.Schemes, ";"))
                End If

                DialogBox.ShowDialogBox(_a_schemeDuplicated, True, 3)
            End If
            ' Cleared so the GUID is not posted again. The grid is rebound whether or not the copy
            ' succeeded.
            hid_ExportSchemeGUID.Value = ""
            rGrid.Rebind()
        End If
    End Sub
#End Region

#Region "RadGrid"
    ''' <summary>
    ''' Runs at control init, before Page_Load, and rebuilds the column set on every request. That
    ''' is why _initPage is called here first.
    ''' </summary>
    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As EventArgs) Handles rGrid.Init
        Dim ir_showLogs, ir_showStats, ir_showStatsDev, ir_showCopyGUID As Boolean

        _initPage()

        SetGeneralSettings(rGrid, True, "Default", 0, 0)
        HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()
        ImgFolder = URLs.Images.FolderPath
        ImgURLEdit = "ico16_edit.png"
        ImgURLUpdate = "ico16_update.png"
        ImgURLCancel = "ico16_cancel.png"

        ' Logs, both statistics columns and the copy-GUID column are always shown; the other icon
        ' columns depend on rights or license values.
        ir_showLogs = True
        ir_showStats = True
        ir_showStatsDev = True
        ir_showCopyGUID = True
        Dim pSchemeShowParams As Boolean = PageRights.HasRight(vars.agent, AppActions.pageSchemes_showParams)
        Dim pSchemeShowParamsEditor As Boolean = PageRights.HasRight(vars.agent, AppActions.pageSchemes_showParamsEditor)
        Dim pSchemeShowAccounts As Boolean = PageRights.HasRight(vars.agent, AppActions.pageSchemes_showAccounts)
        Dim pSchemeShowBrandFiles As Boolean = PageRights.HasRight(vars.agent, AppActions.pageSchemes_showBrandFiles)
        Dim pSchemeShowBrandSetups As Boolean = PageRights.HasRight(vars.agent, AppActions.pageSchemes_showSetup)
        ' Contacts needs both the license module and the contacts right.
        Dim pSchemeShowContacts As Boolean = _enableContacts And PageRights.HasRight(vars.agent, AppActions.pageSchemes_showContacts)

        Dim l_enablePollTimer As Boolean
        Dim ir_allowDisablePoll As Boolean = _license.allowDisablePolling
        Dim show_columnBrandId As Boolean
        Dim ir_showFetchURL As Boolean
        Dim ir_showXWCGEchos As Boolean
        Dim ir_allowToggleBrand As Boolean

        ' White labels require more than one brand with the second one enabled. AndAlso keeps
        ' Item(1) from being read when there is only one brand, e.g. a count of 1 gives False
        ' without indexing.
        Dim brandCount As Integer = _license.Brands.Count
        Dim whiteLabels As Boolean = brandCount > 1 AndAlso _license.Brands.Item(1).Enabled

        l_enablePollTimer = _license.activatePollTimer
        show_columnBrandId = whiteLabels
        ' Or evaluates both sides. The fetch column shows for the PHP server type or whenever a
        ' fallback provisioning URL is set.
        ir_showFetchURL = _license.serverType = ServerLicense.Enums.ServerType.App_PHP Or _license.fallbackAutoprovURL > ""
        ir_showXWCGEchos = _license.enableXWCGEchos
        ir_allowToggleBrand = _IsWwwMyProvisioningSuperAdmin

        ' Columns render in the order added. Each entry pairs a unique name with the condition
        ' computed above; the names are reused as cell indexers when items are created and bound.
        pGridCols.Add(New GridColumn(_commEdit, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowParams, pSchemeShowParams, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowParamsEditor, pSchemeShowParamsEditor, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowAccounts, pSchemeShowAccounts, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowContacts, pSchemeShowContacts, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowLogs, ir_showLogs, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowBrandFiles, pSchemeShowBrandFiles, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowSetup, pSchemeShowBrandSetups, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowStats, ir_showStats, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_ShowStatsDev, ir_showStatsDev, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_comm_copyGUID, ir_showCopyGUID, "", 1, HorizontalAlign.NotSet, HorizontalAlign.Center))
        pGridCols.Add(New GridColumn(_i_Active, True, _h_active, 1))
        pGridCols.Add(New GridColumn(_i_brandId, show_columnBrandId, _h_brandId, 50, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_setupTemplate, True, _h_setupTemplate, 70, HorizontalAlign.NotSet, HorizontalAlign.NotSet))

        pGridCols.Add(New GridColumn(_commEditExtend, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_compiledVersion, True, _h_compiledVersion, 70, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_compiledOn, True, _h_compiledOn, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_Description, True, _h_description, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_DisablePoll, ir_allowDisablePoll, _h_disablePoll, 1))
        pGridCols.Add(New GridColumn(_i_pollTimer, True, _h_pollTimer, 1, HorizontalAlign.NotSet, HorizontalAlign.Right))
        pGridCols.Add(New GridColumn(_i_PriorPoll, True, _h_priorPoll, 1))
        pGridCols.Add(New GridColumn(_i_pollIndex, True, _h_pollIndex, 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        ' Image-button form, taking the label strings and the icon file name. The reload column
        ' appears only when the license activates the poll timer.
        pGridCols.Add(New GridColumn(_commPollReload, l_enablePollTimer, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_PollReload, _a_PollReload, "ico16_reload.png"))
        pGridCols.Add(New GridColumn(_commSendMessage, _rightEdit, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_i_maxLicences, True, _h_maxLicences, 0, HorizontalAlign.Center, HorizontalAlign.Center))
        pGridCols.Add(New GridColumn(_i_validUntil, True, _h_validUntil, 0, HorizontalAlign.Center, HorizontalAlign.Center))
        pGridCols.Add(New GridColumn(_i_SkipLicenseDateCheck, True, "", 1, HorizontalAlign.Center, HorizontalAlign.Center))
        pGridCols.Add(New GridColumn(_i_fetchUrlSequence, ir_showFetchURL, _h_fetchUrlSequence, 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_commEcho, ir_showXWCGEchos, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_commToggleBrand, ir_allowToggleBrand, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_toggleBrand, _a_toggleBrand, ""))
        pGridCols.Add(New GridColumn(_commDuplicate, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridCols.Add(New GridColumn(_commExport, True, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_export, _a_export, "ico16_export.png"))
        pGridCols.Add(New GridColumn(_commDelete, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))
        pGridCols.Add(New GridColumn(_commRemove, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_remove, _a_remove, "ico16_remove.png"))
        ' Creates the master table's columns from pGridCols.
        RenderTableView(rGrid.MasterTableView, pGridCols)

        With rGrid.MasterTableView
            ' Each key here is read later: GUID in every command, Deleted in ItemCreated, the
            ' alternative-template flag and skip flag in data binding, and pollTimer in the
            ' poll-reload command.
            .DataKeyNames = New String() {_i_GUID, _i_Deleted, _i_hasAlternativeSetupTemplate, _i_pollTimer, _i_SkipLicenseDateCheck}
            ' The add row is shown only to agents with edit rights.
            .CommandItemDisplay = CType(IIf(_rightEdit, Telerik.Web.UI.GridCommandItemDisplay.Top, Telerik.Web.UI.GridCommandItemDisplay.None), Telerik.Web.UI.GridCommandItemDisplay)
            .EditFormSettings.ColumnNumber = 3
            .EditMode = Telerik.Web.UI.GridEditMode.InPlace
            .AllowPaging = True
            .PagerStyle.Mode = Telerik.Web.UI.GridPagerMode.NextPrevAndNumeric
            .PagerStyle.Position = Telerik.Web.UI.GridPagerPosition.Top
            ' Client load mode renders detail tables with the page, so expanding a row needs no
            ' postback.
            .HierarchyLoadMode = Telerik.Web.UI.GridChildLoadMode.Client
        End With

        rGrid.ClientSettings.Selecting.AllowRowSelect = True

        'modify "bis" grid for extra columns
        Dim subTable As New Telerik.Web.UI.GridTableView(rGrid)
        ' Nested table holding the extra per-scheme fields. The relation below links it to its
        ' parent row by GUID.
        rGrid.MasterTableView.DetailTables.Add(subTable)
        With subTable
            .DataKeyNames = New String() {_i_GUID}
            .CommandItemDisplay = Telerik.Web.UI.GridCommandItemDisplay.None
            ' 50% wide when the ACS columns are present, otherwise 30%.
            .Width = Unit.Percentage(CDbl(IIf(_enableACSProvisioning, 50, 30)))
        End With

        pGridColsBis.Add(New GridColumn(_i_ACSActive, _enableACSProvisioning, _h_ACSActive, 1))
        pGridColsBis.Add(New GridColumn(_i_ACSServer, _enableACSProvisioning, _h_ACSServer, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pGridColsBis.Add(New GridColumn(_i_ForceDisplayName, True, _h_forceDisplayName, 1))
        pGridColsBis.Add(New GridColumn(_i_ForceUsername, True, _h_forceUsername, 1))
        pGridColsBis.Add(New GridColumn(_i_ForceAuthUsername, True, _h_forceAuthUsername, 1))
        pGridColsBis.Add(New GridColumn(_i_ForcePassword, True, _h_forcePassword, 1))
        RenderTableView(subTable, pGridColsBis)

        ' Master GUID equals detail GUID, so each row's detail shows the same scheme's extra
        ' fields.
        Dim relationFields As New Telerik.Web.UI.GridRelationFields()
        relationFields.MasterKeyField = _i_GUID
        relationFields.DetailKeyField = _i_GUID
        subTable.ParentTableRelation.Add(relationFields)
    End Sub

    ''' <summary>
    ''' Telerik asks for data on the first load and after each Rebind. The source list is built from
    ''' the session filter plus license defaults: poll timer, brands and the skip-date setting.
    ''' </summary>
    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        Dim dtSourceData As List(Of AutoprovLibs.v2.Structures.DB.Scheme)
        Dim spath_schemesVersions As String

        ' Path.Combine with "Setups\" yields the setups folder under the software folder, ending
        ' in a separator.
        spath_schemesVersions = System.IO.Path.Combine(vars.sys_softwareFolderPath, "Setups\")

        dtSourceData = Queries2.SchemesV2.getSchemes(vars.FilterSchemes, _license.pollTimer, _license.Brands, _license.skipLicenseDateCheck, spath_schemesVersions)
        rGrid.DataSource = dtSourceData

        ' Page size comes from the session on every data request.
        rGrid.PageSize = vars.sys_recordsetCountSchemes
    End Sub

    ''' <summary>
    ''' Fires for columns of both tables. Only the master table has detail tables, which picks the
    ''' matching definition list.
    ''' </summary>
    Protected Sub rGrid_ColumnCreated(sender As Object, e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        If e.OwnerTableView.HasDetailTables Then
            RenderColumnCreated(pGridCols, e.OwnerTableView.Columns, True)
        Else
            RenderColumnCreated(pGridColsBis, e.OwnerTableView.Columns, True)
        End If
    End Sub

    ''' <summary>
    ''' ItemCreated runs whenever items are built, including from view state on postbacks, so the
    ''' button changes here are redone each request. The restore command therefore still reaches
    ''' ItemCommand.
    ''' </summary>
    Protected Sub rGrid_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemCreated
        If e.Item.OwnerTableView.HasDetailTables Then
            If TypeOf e.Item Is Telerik.Web.UI.GridCommandItem Then
                ' The add button calls showDetails with type 0 and an empty sid, which opens the
                ' scheme page with an empty id.
                Dim onClick As String = String.Format("showDetails({0}, '', '');", CInt(enuShowDetailTypes.scheme))
                RenderCommandRow(CType(e.Item, Telerik.Web.UI.GridCommandItem), _t_addNew, onClick, "ico32_add.png")
            ElseIf TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
                Dim item As Telerik.Web.UI.GridDataItem = DirectCast(e.Item, Telerik.Web.UI.GridDataItem)
                ' Works only on rows that carry a data index.
                If item.ItemIndex > -1 Then
                    ' On a deleted row the delete button becomes restore: client attributes are
                    ' cleared, and icon, command and tooltip are swapped. The row also gets a
                    ' deleted style.
                    If CBool(GetKeyValue(item, _i_Deleted)) Then 'deleted
                        Dim btn_Delete As ImageButton = DirectCast(item(_commDelete).Controls(0), ImageButton)
                        btn_Delete.Attributes.Clear()
                        btn_Delete.ImageUrl = URLs.Images.Icons.x16.restore
                        btn_Delete.CommandName = _commRestore
                        btn_Delete.ToolTip = _t_restore
                        item.CssClass = "rgRow rgRowDeleted"
                    Else
                        ' Remove stays visible only on deleted rows, so a scheme has to be deleted
                        ' before it can be removed.
                        Dim btn_Delete As ImageButton = DirectCast(item(_commRemove).Controls(0), ImageButton)
                        btn_Delete.Visible = False
                    End If

                    Dim btn_ToggleBrand As ImageButton = DirectCast(item(_commToggleBrand).Controls(0), ImageButton)
                    ' The icon follows the page's brand mode, not the row's data.
                    btn_ToggleBrand.ImageUrl = CStr(IIf(vars.FilterSchemes.IsBrand, URLs.Images.Icons.x16.brand_, URLs.Images.Icons.x16.brandX))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Master rows get full formatting; detail rows go to an empty handler.
    ''' </summary>
    Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            If e.Item.OwnerTableView.HasDetailTables Then
                rGridItemDataBound(CType(e.Item, Telerik.Web.UI.GridDataItem))
            Else
                rGridItemDataBoundBis(CType(e.Item, Telerik.Web.UI.GridDataItem))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Data-changing commands set bReset, which triggers a rebind, the service reloads and a
    ''' confirmation. Rows without an index leave the GUID empty.
    ''' </summary>
    Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim sGUID As String = ""
        Dim bReset As Boolean = False

        If Not e.Item Is Nothing Then
            If e.Item.ItemIndex > -1 Then
                sGUID = CStr(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_GUID))
            End If
        End If

        Select Case e.CommandName
            Case "InitInsert"
                ' Clears any row edit state when the insert command starts.
                e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()
            Case _commPollReload
                ' Reads the raw pollTimer data key, not the cell, because rGridItemDataBound
                ' rewrites the cell text with a trailing quote mark.
                Dim pollTimer As Integer = CInt(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_pollTimer))
                AutoprovLibs.v2.Queries.PollReload.SetReloadPoll(sGUID, "", "", pollTimer)
                DialogBox.ShowDialogBox(_a_PollReload, True, 3)
            ' Has nothing to do here: the duplicate cell runs showDuplicateScheme on the client,
            ' and the copy happens in btn_DuplicateScheme_Click.
            Case _commDuplicate
            ' Exports the scheme into a DataSet, serializes it with the given key, and sends it as
            ' an attachment. The file is named export_scheme_, an empty segment, then a
            ' yyyyMMdd_HHmmss timestamp and .bin. This works only because LoadAjax forces a full
            ' postback for export.
            Case _commExport
                Dim sPath As String = ""
                Dim ds As New DataSet

                Queries2.ImportExport.ExportSchemes(ds, sGUID)
                Dim rBYTE() As Byte = HelpersObnorelPublic.Data.SerializeDataset(ds, True, "<SERIALIZATION_KEY>")
                ' An empty byte array sends no file and leaves the page as it was.
                If rBYTE.Length > 0 Then
                    Dim fileName As String = "export_scheme_" & sPath & "_" & Format(Now, "yyyyMMdd_HHmmss") & ".bin"
                    HTTP.ResponseBYTE(rBYTE, fileName, HTTP.ResponseType.attachment, Nothing)
                End If
            Case _commToggleBrand
                ' Toggle, delete, restore and remove each return a success flag. Delete and
                ' restore only flag the scheme row, while remove calls its own removal query.
                bReset = Queries2.Schemes.ToggleIsBrand(sGUID)
            Case _commDelete
                bReset = Queries2.Common.SetAsDeleted(dbTables.tblScheme, sGUID, _i_GUID)
            Case _commRestore
                bReset = Queries2.Common.SetAsRestored(dbTables.tblScheme, sGUID, _i_GUID)
            Case _commRemove
                bReset = Queries2.Schemes.RemoveScheme(sGUID)
        End Select

        If bReset Then
            ' Rebinds first, then asks the poll-ack and websocket services to reload. Each
            ' successful reload adds a line to the confirmation message.
            e.Item.OwnerTableView.OwnerGrid.Rebind()
            If HelpersAutoprov.Application.v2.ReloadAutoprovAppicationData(AutoprovSharedLibs.Enums.Services.ServiceType.PollAck) Then
                _a_dataSaved += "<br>Poll data reloaded... OK"
            End If
            If HelpersAutoprov.Application.v2.ReloadAutoprovAppicationData(AutoprovSharedLibs.Enums.Services.ServiceType.WebSocket) Then
                _a_dataSaved += "<br>Profiles reloaded... OK"
            End If
            DialogBox.ShowDialogBox(_a_dataSaved, True, 3)
        End If
    End Sub

    ''' <summary>
    ''' Detail rows need no per-row formatting.
    ''' </summary>
    Private Sub rGridItemDataBoundBis(dItem As Telerik.Web.UI.GridDataItem)

    End Sub

    ''' <summary>
    ''' Formats each master row: copy button, inverted poll flag, poll timer, poll index and brand
    ''' text, icon onclick strings, echo link, licence columns, build info and flag markers.
    ''' </summary>
    Private Sub rGridItemDataBound(dItem As Telerik.Web.UI.GridDataItem)
        Dim schemeGUID As String
        Dim _description As String
        Dim v_onclick_editForm As String
        Dim v_onclick_duplicate As String
        Dim v_onclick_sendMessage As String
        Dim v_image As String
        Dim params(5) As String
        Dim v_maxLicences As Integer
        Dim v_validUntil As Date
        Dim v_pollTimer As Integer
        Dim v_pollIndex As AutoprovConsts.Polls
        Dim btn_copyGUID As HtmlGenericControl
        Dim cbox_DisablePoll As CheckBox
        Dim c_brandId As Integer
        Dim _skipLicenseDateCheck As Boolean

        ' GUID and skip flag come from the data keys, not from cell text.
        schemeGUID = CStr(dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex)(_i_GUID))
        _skipLicenseDateCheck = CBool(dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex)(_i_SkipLicenseDateCheck))

        ' The cell and the scripts that show the description as HTML get it as text.
        dItem(_i_Description).Text = HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(dItem(_i_Description).Text))
        ' The line above encodes the description exactly once: "A & B" and "A &amp; B" both end as
        ' "A &amp; B". This line escapes quotes and backslashes so the text fits inside the
        ' single-quoted script arguments below.
        _description = HttpUtility.JavaScriptStringEncode(dItem(_i_Description).Text)
        ' CDate and CInt throw if the cell text is not a date or an integer, so every row must
        ' supply both.
        v_validUntil = CDate(dItem(_i_validUntil).Text)
        v_maxLicences = CInt(dItem(_i_maxLicences).Text)

        ' A button with the class clipboard is picked up by the handler from LoadJS. Its data
        ' attribute holds the GUID that gets copied.
        btn_copyGUID = New HtmlGenericControl("button")
        With btn_copyGUID
            .InnerHtml = _i_GUID
            .Attributes.Add("class", "clipboard")
            .Attributes.Add("data-clipboard-text", schemeGUID)
            .Style.Add("font-size", "80%")
        End With
        dItem(_comm_copyGUID).Controls.Add(btn_copyGUID)

        ' The checkbox is inverted for display, so a stored false shows as ticked. The type check
        ' skips cells whose first control is not a checkbox.
        If dItem(_i_DisablePoll).HasControls AndAlso TypeOf dItem(_i_DisablePoll).Controls(0) Is CheckBox Then
            cbox_DisablePoll = CType(dItem(_i_DisablePoll).Controls(0), CheckBox)
            cbox_DisablePoll.Checked = Not cbox_DisablePoll.Checked
        End If

        v_pollTimer = 0
        ' Empty, unparseable or zero text falls back to the license poll timer. For example, an
        ' empty cell with a license value of 300 displays 300 followed by a double-quote
        ' character.
        Integer.TryParse(dItem(_i_pollTimer).Text, v_pollTimer)
        If v_pollTimer = 0 Then v_pollTimer = _license.pollTimer
        dItem(_i_pollTimer).Text = String.Format("{0}""", v_pollTimer)

        ' -1 marks no value and shows a blank. Enum.TryParse also accepts numbers outside the
        ' enum; GetName then returns Nothing, which leaves the cell text empty.
        v_pollIndex = -1
        If Not [Enum].TryParse(Of AutoprovConsts.Polls)(dItem(_i_pollIndex).Text, v_pollIndex) Then v_pollIndex = -1
        If v_pollIndex = -1 Then
            dItem(_i_pollIndex).Text = "&nbsp;"
        Else
            dItem(_i_pollIndex).Text = [Enum].GetName(GetType(AutoprovConsts.Polls), v_pollIndex)
        End If

        c_brandId = 0
        ' A numeric brand id is replaced by the license brand name when one matches; otherwise the
        ' original text stays.
        If Integer.TryParse(dItem(_i_brandId).Text, c_brandId) Then
            Dim objLicBrand As ServerLicense.LicBrand = _license.Brands.Find(Function(x) x.BrandID = c_brandId)
            If Not objLicBrand Is Nothing Then
                dItem(_i_brandId).Text = objLicBrand.BrandName
            End If
        End If
        ' Colors the brand cell when its text contains either of two words.
        If HelpersObnorelPublic.Common.StringsContains(dItem(_i_brandId).Text, "juggler") Then
            dItem(_i_brandId).Style.Add("color", "steelblue")
        ElseIf HelpersObnorelPublic.Common.StringsContains(dItem(_i_brandId).Text, "ninja") Then
            dItem(_i_brandId).Style.Add("color", "mediumseagreen")
        End If

        ' Builds a format string, not a finished call. {{0}} becomes {0} and is filled with each
        ' column's detail type below, and braces in the description are doubled to survive that
        ' second pass. For example, GUID g and description A{1} give "showDetails({0}, 'g',
        ' 'A{{1}}')" and then, for type 2, "showDetails(2, 'g', 'A{1}')".
        v_onclick_editForm = String.Format("return showDetails({{0}}, '{0}', '{1}')", schemeGUID, _description.Replace("{", "{{").Replace("}", "}}"))
        ' Formatted only once, so the description needs no brace doubling here.
        v_onclick_duplicate = String.Format("showDuplicateScheme('{0}', '{1}')", schemeGUID, _description)

        ' The echo link is the license provisioning URL, xwcg.aspx and a query string with base,
        ' SIP user and SIP password parameters plus an echo flag. Each %%token%% is then replaced
        ' by a test value encrypted with the license salt key.
        Dim fetchURL As String
        Dim qs As New System.Text.StringBuilder
        HelpersAutoprov.Software.BuildFetchUrlQS(qs, AutoprovConsts.Software.FetchURL.Names.Base, AutoprovConsts.Software.FetchURL.Values.Base)
        HelpersAutoprov.Software.BuildFetchUrlQS(qs, AutoprovConsts.Software.FetchURL.Names.SipUserData, AutoprovConsts.Software.FetchURL.Values.SipUserData)
        HelpersAutoprov.Software.BuildFetchUrlQS(qs, AutoprovConsts.Software.FetchURL.Names.SipUserPwd, AutoprovConsts.Software.FetchURL.Values.SipUserPwd)
        qs.Append("&echo")

        ' The page name is appended directly, so the license URL must already end with a
        ' separator.
        fetchURL = _license.autoprovURL
        fetchURL += "xwcg.aspx"
        fetchURL += qs.ToString
        fetchURL = fetchURL.Replace("%%winuser%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_winuser", _license.saltKey))
        fetchURL = fetchURL.Replace("%%winworkgroup%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_workgroup", _license.saltKey))
        fetchURL = fetchURL.Replace("%%windomain%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_domain", _license.saltKey))
        fetchURL = fetchURL.Replace("%%wincomputername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_computername", _license.saltKey))
        fetchURL = fetchURL.Replace("%%winlocalip%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("192.168.0.99", _license.saltKey))
        ' Both license id tokens get a new random GUID for each row.
        fetchURL = fetchURL.Replace("%%license_id%%", HelpersAutoprov.HelpersNinjaTools.EncryptString(Guid.NewGuid().ToString(), _license.saltKey))
        fetchURL = fetchURL.Replace("%%oldlicense_id%%", HelpersAutoprov.HelpersNinjaTools.EncryptString(Guid.NewGuid().ToString(), _license.saltKey))
        fetchURL = fetchURL.Replace("%%lcid%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("1033", _license.saltKey))
        fetchURL = fetchURL.Replace("%%intusername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_intuser", _license.saltKey))
        fetchURL = fetchURL.Replace("%%intpassword%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_intpass", _license.saltKey))
        fetchURL = fetchURL.Replace("%%userid%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_user", _license.saltKey))
        fetchURL = fetchURL.Replace("%%authusername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_authuser", _license.saltKey))
        fetchURL = fetchURL.Replace("%%displayname%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_display", _license.saltKey))
        fetchURL = fetchURL.Replace("%%password%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_pass", _license.saltKey))
        ' Only the tag token carries this row's real data, the scheme GUID.
        fetchURL = fetchURL.Replace("%%tagstr%%", HelpersAutoprov.HelpersNinjaTools.EncryptString(schemeGUID, _license.saltKey))

        ' Image used as the echo link's content.
        v_image = String.Format("<img src=""{0}"" alt=""{1}"" border=""0"" />", URLs.Images.Icons.x16.download, _t_echo)

        ' Every icon column gets the same onclick template with its own detail type; for example
        ' the params cell calls showDetails with 2.
        dItem(_commEdit).Text = HTML.ImageTag(URLs.Images.Icons.x16.edit, _t_edit, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.scheme)), "")
        dItem(_commEditExtend).Text = HTML.ImageTag(URLs.Images.Icons.x16.compile, _t_edit, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.schemeExtend)), "")
        dItem(_i_ShowParams).Text = HTML.ImageTag(URLs.Images.Icons.x16.params, _t_params, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.params)), "")
        dItem(_i_ShowParamsEditor).Text = HTML.ImageTag(URLs.Images.Icons.x16.paramsEditor, _t_paramsEditor, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.paramsEditor)), "")
        dItem(_i_ShowAccounts).Text = HTML.ImageTag(URLs.Images.Icons.x16.accounts, _t_accounts, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.accounts)), "")
        dItem(_i_ShowContacts).Text = HTML.ImageTag(URLs.Images.Icons.x16.contacts, _t_contacts, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.contacts)), "")
        dItem(_i_ShowLogs).Text = HTML.ImageTag(URLs.Images.Icons.x16.logs, _t_logs, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.logs)), "")
        dItem(_i_ShowBrandFiles).Text = HTML.ImageTag(URLs.Images.Icons.x16.folder, _t_brandFiles, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.brandFiles)), "")
        dItem(_i_ShowSetup).Text = HTML.ImageTag(URLs.Images.Icons.x16.setup, _t_brandSetups, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.brandSetups)), "")
        dItem(_i_ShowStats).Text = HTML.ImageTag(URLs.Images.Icons.x16.clock, _t_pollStats, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.pollStats)), "")
        dItem(_i_ShowStatsDev).Text = HTML.ImageTag(URLs.Images.Icons.x16.stats, _t_pollStatsDEV, String.Format(v_onclick_editForm, CInt(enuShowDetailTypes.pollStatsDEV)), "")
        ' Opens the echo URL in a new browser tab.
        dItem(_commEcho).Text = HTML.LinkTag(fetchURL, v_image, "", HTML.LinkTarget._blank)
        dItem(_commDuplicate).Text = HTML.ImageTag(URLs.Images.Icons.x16.duplicate, _t_duplicate, v_onclick_duplicate, "")

        ' Zero or a negative value shows an infinity sign in place of a number.
        If v_maxLicences > 0 Then
            dItem(_i_maxLicences).Text = CStr(v_maxLicences)
        Else
            dItem(_i_maxLicences).Text = "&infin;"
        End If

        ' Dates in or before 1899 count as unset and show a blank. Dates earlier than today get
        ' the alert class.
        If v_validUntil.Year > 1899 Then
            dItem(_i_validUntil).Text = HelpersObnorelPublic.Common.FormatDate(v_validUntil, False)
            dItem(_i_validUntil).CssClass = CStr(IIf(v_validUntil < Today, "lbl_alert", ""))
        Else
            dItem(_i_validUntil).Text = "&nbsp;"
        End If

        ' Six values fill placeholders {0} to {5}: false, the contacts scheme type, the GUID, two
        ' empty strings and the escaped description.
        params = {"false", CStr(enuContactsType.scheme), schemeGUID, "", "", _description}
        v_onclick_sendMessage = String.Format("showMessageEditor({0}, {1}, '{2}', '{3}', '{4}', '{5}')", params)
        dItem(_commSendMessage).Text = HTML.ImageTag(URLs.Images.Icons.x16.sendMessage, _t_sendMessage, v_onclick_sendMessage, "")

        'set schemebuild version & compiled date
        Helpers.BrandSetups.NoVersionInfoText = "---/---"
        ' Formats are set on Helpers.BrandSetups, the build lookup runs for this scheme, and
        ' BuildInfo and BuildDate are read back straight after. These steps must stay in this
        ' order for each row.
        Helpers.BrandSetups.VersionInfoFormat = "{0}/{1}"
        Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, schemeGUID, True)
        dItem(_i_compiledVersion).Text = Helpers.BrandSetups.BuildInfo
        dItem(_i_compiledOn).Text = HelpersObnorelPublic.Common.FormatDate(Helpers.BrandSetups.BuildDate, True)

        ' Schemes flagged with an alternative setup template show an alert marker in place of the
        ' template name; the rest keep their text in a fixed color.
        If CBool(GetKeyValue(dItem, _i_hasAlternativeSetupTemplate)) Then
            dItem(_i_setupTemplate).Text = "*Alt.Setup"
            dItem(_i_setupTemplate).CssClass = "lbl_alert"
        Else
            dItem(_i_setupTemplate).Style.Add("color", "darkmagenta")
        End If

        ' Shows an icon only when the skip-date key is true; otherwise the cell is empty.
        If _skipLicenseDateCheck Then
            dItem(_i_SkipLicenseDateCheck).Text = HTML.ImageTag(URLs.Images.Icons.x16.billing_true, "", "", "")
        Else
            dItem(_i_SkipLicenseDateCheck).Text = ""
        End If

    End Sub

#End Region

End Class
