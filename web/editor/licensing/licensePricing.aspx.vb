Imports System.Text
Imports AutoprovLibs.v2
Imports HelpersAutoprov
Imports HelpersObnorelPublic
Imports HelpersObnorelTelerik
Imports Telerik.Web.UI

Partial Class editor_licensing_licensePricing
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Page Objects & Variables"
    ''' <summary>
    ''' Session state for the current agent, read from Session("SessionVariables") in _initPage; the
    ''' page redirects to the error page when it is missing or the agent GUID is blank.
    ''' </summary>
    Protected vars As SessionVars

    ''' <summary>
    ''' Guard flag so that _initPage runs its body once per page instance, even though both
    ''' rGrid_Init and Page_Init call it.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    Private _rAjaxManager As RadAjaxManager
    Private _rAjaxLoadPanel, _rAjaxLoadPanelSmall As RadAjaxLoadingPanel

    ''' <summary>
    ''' Both rights are set in _initPage and need licensing enabled in the server license as well as
    ''' the matching page right for the agent.
    ''' </summary>
    Private _rightShow As Boolean = False
    Private _rightEdit As Boolean = False
    Private _license As AutoprovLibs.ServerLicense.Lic
    Private _IsWwwMyProvisioningSuperAdmin As Boolean = False
#End Region

#Region "Grid OBJECTS"
    ' Grid
    Private pGridCols As New List(Of HelpersObnorelTelerik.RadGrid.GridColumn)

    ' Labels
    Private Const pc_edit As String = "COMMAND_Edit", pc_delete As String = "COMMAND_Delete"

    ' Captions
    Private Const pi_GUID As String = "GUID"

    ''' <summary>
    ''' These names serve three purposes: data field names for the grid, keys for the column list,
    ''' and keys for column editors in rGrid_ItemDataBound.
    ''' </summary>
    Private Const pi_CustomerGUID As String = "CustomerGUID", pi_SchemeGUID As String = "SchemeGUID"

    Private Const pi_CalculationStart As String = "CalculationStart"

    Private Const pi_LowerQuantityLimit As String = "LowerQuantityLimit", pi_UnitPrice As String = "UnitPrice"
    ' Header names
    Private ph_CalculationStart, ph_UnitPrice, ph_LowerQuantityLimit As String
    ''' <summary>
    ''' Delete column texts, filled by LoadLabels before rGrid_Init passes them to the delete button
    ''' column.
    ''' </summary>
    Private pt_delete, pa_delete As String
#End Region

#Region "Page METHODS"
    ''' <summary>
    ''' Loads session, license and rights, sets labels and script, and fetches the master page's
    ''' Ajax manager and loading panels, which LoadAjax needs on every request.
    ''' </summary>
    Private Sub _initPage()
        If Not _pageInitialized Then
            _pageInitialized = True
            vars = CType(Session("SessionVariables"), SessionVars)
            ' Response.Redirect ends the response by default, so nothing below runs without valid
            ' session vars.
            If (vars Is Nothing OrElse vars.agent.GUID = "") Then Response.Redirect("../../editor/builder/error.aspx")
            _license = DirectCast(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)
            With vars.agent
                _rightShow = _license.Licensing.Enabled And PageRights.HasRight(vars.agent, Consts.PageRight.SHOWPAGE_editor_licensing_licensePricing)
                _rightEdit = _license.Licensing.Enabled And PageRights.HasRight(vars.agent, Consts.PageRight.EDITPAGE_editor_licensing_licensePricing)
                PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!", Nothing)
                _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsGlobalAldeVanSuperAdmin(_license.customerGUID, .AgentType)
            End With
            ' Must run before the grid columns are built, because the column headers and delete
            ' texts read the fields set here.
            LoadLabels()
            LoadJS()
            _rAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
            _rAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
            _rAjaxLoadPanelSmall = CType(Master.FindControl("rAjaxLoadPanelSmall"), RadAjaxLoadingPanel)
        End If
    End Sub

#End Region

#Region "Page EVENTS"
    ''' <summary>
    ''' Child controls initialize before the page, so rGrid_Init has usually called _initPage
    ''' already; the flag keeps this second call harmless.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        _initPage()
        ' Rebuilt on every request, including postbacks, because controls added at run time are
        ' not kept between requests.
        LodaSchemes()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        LoadAjax()
    End Sub

    Private Sub LoadLabels()
        ph_CalculationStart = "Calculation start"
        ph_UnitPrice = "Unit price"
        ph_LowerQuantityLimit = "Lower qty limit"
        pt_delete = "Delete"
        pa_delete = "Do you want to delete this pricing"
    End Sub

    Private Sub LoadAjax()
        ' A click on the hidden dummy button refreshes the grid and the scheme hidden field
        ' through Ajax, with the loading panel showing over the grid.
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_dummy, rGrid, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_dummy, hid_schemeGUID, Nothing)

        ' The grid's own commands (edit, insert, delete, paging) update only the grid.
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rGrid, rGrid, _rAjaxLoadPanel)
    End Sub

    ''' <summary>
    ''' Builds a plain table with one row per pricing scheme, holding the customer and scheme text,
    ''' and tags each row with the two GUIDs that the client script copies into the hidden fields.
    ''' </summary>
    Private Sub LodaSchemes()
        Dim ex As Exception = Nothing
        Dim ls As List(Of AutoprovLibs.v2.Structures.LicenseCalculationScheme) = Queries2.Licensing.GetLicensePricingSchemes(ex)
        If ex IsNot Nothing Then
            ' On a query error the message replaces the scheme list and no table is added.
            div_licenseSchemes.InnerHtml = ex.Message
            Return
        End If

        Dim tbl As New System.Web.UI.WebControls.Table
        div_licenseSchemes.Controls.Add(tbl)
        For Each s As AutoprovLibs.v2.Structures.LicenseCalculationScheme In ls
            HelpersObnorelPublic.HTML.AddTD(tbl, True, s.CustomerDesc)
            HelpersObnorelPublic.HTML.AddTD(tbl, False, s.SchemeDesc)
            ' Takes the last row after the two cells are added, so this relies on the two AddTD
            ' calls leaving this scheme's row last in the table.
            Dim tr As System.Web.UI.WebControls.TableRow = tbl.Rows(tbl.Rows.Count - 1)
            tr.Attributes.Add("customerGUID", s.CustomerGUID)
            tr.Attributes.Add("schemeGUID", s.SchemeGUID)
        Next
    End Sub

    ''' <summary>
    ''' Builds a jQuery handler for clicks on scheme rows. It copies the row's GUID attributes into
    ''' the hidden fields and clicks btn_dummy, which posts back and rebinds the grid for that
    ''' scheme. It also shows the pricing area and marks the row as selected. In AppendFormat,
    ''' doubled braces "{{" produce a literal "{".
    ''' </summary>
    Private Sub LoadJS()
        Dim sb As New StringBuilder, nl As String = Environment.NewLine
        sb.Append(nl & "$(function(){")
        sb.AppendFormat(nl & "  $('#{0} > table tr').click(function(){{", div_licenseSchemes.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').val($(this).attr('customerGUID'));", hid_customerGUID.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').val($(this).attr('schemeGUID'));", hid_schemeGUID.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').click();", btn_dummy.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').show();", div_licensePricing.ClientID)
        sb.Append(nl & "            $('.selected').removeClass('selected');")
        sb.Append(nl & "            $(this).addClass('selected');")
        sb.Append(nl & "        });")
        sb.Append(nl & "")
        sb.Append(nl & "});")
        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "js_editor_licensing_licensePricing")
    End Sub

#End Region

#Region "Grid EVENTS"
    ''' <summary>
    ''' This runs before Page_Init, so _initPage is called here first; the rights and header labels
    ''' must exist before the columns are defined.
    ''' </summary>
    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
        _initPage()
        HelpersObnorelTelerik.RadGrid.SetGeneralSettings(rGrid, True, "Default", 360, 0)
        HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()
        HelpersObnorelTelerik.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        HelpersObnorelTelerik.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersObnorelTelerik.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersObnorelTelerik.RadGrid.ImgURLCancel = "ico16_cancel.png"

        With rGrid.MasterTableView
            ' The GUID key is read back per row in rGrid_ItemCommand through DataKeyValues.
            .DataKeyNames = {pi_GUID}
            ' The top command bar, which holds the add button, is shown only to agents with edit
            ' rights.
            .CommandItemDisplay = IIf(_rightEdit, GridCommandItemDisplay.Top, GridCommandItemDisplay.None)
            .EditMode = GridEditMode.InPlace
            .GroupLoadMode = GridGroupLoadMode.Server
            .GroupsDefaultExpanded = True

        End With

        ' Column order: three hidden key columns, the edit button, the three visible data columns,
        ' then the delete button.
        With pGridCols
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pi_GUID, False, "", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pi_CustomerGUID, False, "", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pi_SchemeGUID, False, "", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pc_edit, True, 1, GridButtonColumnType.ImageButton, ""))

            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pi_CalculationStart, True, ph_CalculationStart, 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pi_LowerQuantityLimit, True, ph_LowerQuantityLimit, 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pi_UnitPrice, True, ph_UnitPrice, 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(pc_delete, True, "", 1, GridButtonColumnType.ImageButton, pt_delete, pa_delete, "ico16_delete.png"))
        End With

        ' Rows are grouped by their CalculationStart value, and the group header shows it as
        ' MM/yyyy. Saves from this page set dates to day 1, so each month forms one group.
        Dim g As New GridGroupByExpression
        Dim g1 As New GridGroupByField
        g1.FieldName = pi_CalculationStart
        g1.HeaderText = ph_CalculationStart
        g1.FormatString = "{0:MM/yyyy}"

        g.GroupByFields.Add(g1)
        g.SelectFields.Add(g1)
        rGrid.MasterTableView.GroupByExpressions.Add(g)

        HelpersObnorelTelerik.RadGrid.RenderTableView(rGrid.MasterTableView, pGridCols)

    End Sub
    ''' <summary>
    ''' Uses the GUIDs that the client click script wrote into the hidden fields, so the grid shows
    ''' prices for the scheme row last clicked.
    ''' </summary>
    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        rGrid.DataSource = Queries2.Licensing.GetLicensePricing(hid_customerGUID.Value, hid_schemeGUID.Value)
    End Sub
    Protected Sub rGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        HelpersObnorelTelerik.RadGrid.RenderColumnCreated(pGridCols, e.OwnerTableView.Columns, True)
    End Sub

    Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is GridDataItem Then
            Dim item As GridDataItem = CType(e.Item, GridDataItem)
            If item.IsInEditMode Then
                Dim edititem As GridEditableItem = item
                Dim editManager As GridEditManager = edititem.EditManager

                ' LOWER QUANTITY LIMIT
                With CType(editManager.GetColumnEditor(pi_LowerQuantityLimit), GridTextBoxColumnEditor).TextBoxControl
                    .Columns = 4 : .MaxLength = 6
                    ' The ItemIndex guard skips the insert row, whose index is below 0 and which
                    ' has no stored number to convert. Existing values are shown to 3 decimals.
                    If item.ItemIndex > -1 Then .Text = Formatting.FormatDouble(CDbl(.Text), 3)
                    Helpers.Scripts.RegisterInputFilterAJAX(.ClientID, Helpers.Scripts.InputFilterType.IntegerValues)
                End With

                ' UNIT PRICE
                With CType(editManager.GetColumnEditor(pi_UnitPrice), GridTextBoxColumnEditor).TextBoxControl
                    .Columns = 4 : .MaxLength = 6
                    ' The unit price takes decimal input, while the quantity limit above only
                    ' accepts whole numbers.
                    If item.ItemIndex > -1 Then .Text = Formatting.FormatDouble(CDbl(.Text), 3)
                    Helpers.Scripts.RegisterInputFilterAJAX(.ClientID, Helpers.Scripts.InputFilterType.Decimals)
                End With

                ' CALCULATION START
                With CType(editManager.GetColumnEditor(pi_CalculationStart), GridTextBoxColumnEditor).TextBoxControl
                    ' The plain text box is hidden and replaced by a month picker in the same
                    ' container. Its ID matches pi_CalculationStart, so rGrid_ItemCommand reads
                    ' its posted value under the item's UniqueID plus "$CalculationStart".
                    .Visible = False
                    Dim n As New RadMonthYearPicker : .Parent.Controls.Add(n)
                    With n
                        .ID = pi_CalculationStart
                        .RegisterWithScriptManager = True
                        .Skin = "Default"
                        .DateInput.DisplayDateFormat = "MM/yyyy"
                        .DateInput.MinDate = New Date(2013, 1, 1)
                        .DateInput.Enabled = False
                        .Width = System.Web.UI.WebControls.Unit.Pixel(120)
                    End With
                    ' Dates with a year of 1899 or earlier leave the picker empty instead of
                    ' preselecting them.
                    If item.ItemIndex > -1 AndAlso CDate(.Text).Year > 1899 Then n.SelectedDate = CDate(.Text)
                End With

            Else
                ' In display mode the start date shows as month/year only, for example 03/2014.
                item.Item(pi_CalculationStart).Text = Format(CDate(item.Item(pi_CalculationStart).Text), "MM/yyyy")
                item.Item(pi_UnitPrice).Text = Formatting.FormatDouble(CDbl(item.Item(pi_UnitPrice).Text), 3)
            End If
        End If
    End Sub
    Protected Sub rGrid_ItemCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim pGUID As String = ""
        Dim Rebind As Boolean = False
        If e.Item IsNot Nothing AndAlso e.Item.ItemIndex > -1 Then
            ' Only existing rows have a data key; for the insert row pGUID keeps its initial
            ' value, which is passed on to SaveLicensePricing.
            pGUID = CStr(DirectCast(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)(pi_GUID))
        End If
        Select Case e.CommandName
            Case "InitInsert"
                ' Opening the insert row closes any row in edit mode, and the pc_edit case below
                ' closes the insert row, so only one editor is open at a time.
                e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()
            Case pc_edit
                e.Item.OwnerTableView.IsItemInserted = False
            Case "PerformInsert", "Update"
                Dim newValues As New Hashtable
                e.Item.OwnerTableView.ExtractValuesFromItem(newValues, CType(e.Item, GridEditableItem))

                ' This fallback month is used when the picker value is missing or cannot be
                ' converted, because the Catch ignores that failure.
                Dim tmpMonth As New DateTime(2000, 1, 1)
                Try
                    Dim tp As New RadCalendar
                    tp.SelectedDate = CDate(Request.Form(e.Item.UniqueID & "$CalculationStart"))
                    tmpMonth = tp.SelectedDate
                    ' The date is cut to the first of its month, for example 15 March 2014 becomes
                    ' 1 March 2014, which keeps the grouping by month.
                    tmpMonth = New DateTime(tmpMonth.Year, tmpMonth.Month, 1)
                Catch
                End Try

                Dim UnitPrice As Double = HelpersObnorelPublic.Common.StringToDouble(CStr(newValues(pi_UnitPrice)))
                ' The limit is parsed as a double, then CInt rounds it to even at .5, so 2.5
                ' becomes 2 and 3.5 becomes 4.
                Dim LowerQuantityLimit As Integer = CInt(HelpersObnorelPublic.Common.StringToDouble(CStr(newValues(pi_LowerQuantityLimit))))

                ' The grid is refreshed only if the save returns True; otherwise it is left as it
                ' is.
                Rebind = Queries2.Licensing.SaveLicensePricing(pGUID, hid_customerGUID.Value, hid_schemeGUID.Value, "", tmpMonth, LowerQuantityLimit, UnitPrice)
            Case pc_delete
                Rebind = Queries2.Common.DELETE_FROM_TABLE("", AutoprovConsts.dbTables.LicensePricing, pGUID, pi_GUID)
        End Select
        If Rebind Then
            e.Item.OwnerTableView.OwnerGrid.Rebind()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Clicked only by the client script after a scheme row is chosen; the rebind raises
    ''' NeedDataSource with the new hidden field values.
    ''' </summary>
    Protected Sub btn_dummy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_dummy.Click
        rGrid.Rebind()
    End Sub
End Class
