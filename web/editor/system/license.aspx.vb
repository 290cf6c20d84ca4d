' Renders the server license held in an application variable as an HTML table, and lets users with
' the edit right upload a replacement license file or download the stored one. Init reads the
' session object, redirects when it is missing, works out the show and edit rights, then loads
' labels, the page title and a client script. Load builds the license markup on the first request
' only, using licenseInfoAppend and the draw helpers, which all share the two CSS class names that
' LoadJS styles in the browser. An upload saves the file, swaps the application-wide license
' object under a lock, reloads the data cache and shows a dialog that sends the user to the login
' page.
Imports System.Text

#Region "Code-behind class"
Public Class editor_system_license
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lbl_licenseInfo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btn_downloadLicense As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbl_Upload As Global.System.Web.UI.WebControls.Label
    Protected WithEvents upl_Upload As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents btn_Load As Global.System.Web.UI.WebControls.Button
    Protected WithEvents tbl_upload As Global.System.Web.UI.HtmlControls.HtmlTable

    ''' <summary>
    ''' Session object read in Page_Init and written back to the session in Page_Unload.
    ''' </summary>
    Protected vars As SessionVars
    ''' <summary>
    ''' Set once in Page_Init; _rightEdit decides whether the upload table is visible and the Load
    ''' button is enabled.
    ''' </summary>
    Private _rightShow, _rightEdit As Boolean
    Private _t_pageTitle As String
    ''' <summary>
    ''' These class names are written into the server-built rows and also targeted by the script
    ''' from LoadJS, so changing a value here changes both sides together.
    ''' </summary>
    Private _css_license_info_name As String = "lic_nfo_name"
    Private _css_license_info_value As String = "lic_nfo_value"

#Region "VB - Web generated code"
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Order matters here: the session check runs before anything reads vars.agent, and LoadLabels
    ''' must run before SetPageTitle because it fills _t_pageTitle.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        vars = CType(Session("SessionVariables"), SessionVars)
        If IsNothing(vars) OrElse vars.agent.GUID = "" Then
            ' Redirect with only a URL ends the response, so the rights checks below are not
            ' reached for a missing or empty session.
            Response.Redirect("../../editor/builder/error.aspx")
        End If
        With vars.agent
            _rightShow = HelpersObnorelPublic.PageRights.HasRight(vars.agent, Enums.Rights.LicenseShow)
            _rightEdit = HelpersObnorelPublic.PageRights.HasRight(vars.agent, Enums.Rights.LicenseEdit)
            HelpersObnorelPublic.PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!", Nothing)
        End With
        Me.LoadLabels()
        Helpers.Common.SetPageTitle(_t_pageTitle)
        Me.LoadJS()
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The license markup and control settings are built only on the first request; on
        ' postbacks they are kept through view state, if it is enabled.
        If Not Page.IsPostBack Then
            LoadObjects()
            LoadLicense()
        End If
    End Sub
    ''' <summary>
    ''' Writes the session object back whenever Init found one.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        If Not vars Is Nothing Then
            Session("Variables") = vars
        End If
    End Sub

    ''' <summary>
    ''' Builds a jQuery ready block that styles the holder div and the name and value cells after
    ''' the page loads, then registers it in the page header.
    ''' </summary>
    Private Sub LoadJS()
        Dim _helper As New StringBuilder
        Dim nl As String = Environment.NewLine

        _helper.Append(nl & "$(document).ready(function(){")

        _helper.Append(nl & "    $('.div_holder').css({ 'width':'860px', 'padding':'10px', 'margin':'10px', 'border':'solid 1px gray', '-webkit-border-radius':'7px', '-moz-border-radius':'7px', 'border-radius':'7px','background':'#ddd' });")

        ' Doubled braces are escaped braces for AppendFormat, so "lic_nfo_name" yields
        ' $('.lic_nfo_name').css({ 'padding-left':'8px', ... }).
        _helper.AppendFormat(nl & "  $('.{0}').css({{ 'padding-left':'8px', 'padding-right':'4px', 'font-weight':'bold' }})", _css_license_info_name)
        _helper.AppendFormat(nl & "  $('.{0}').css({{ 'padding-left':'16px' }})", _css_license_info_value)
        _helper.Append(nl & "});")

        HelpersObnorelPublic.Scripts.RegisterBlockHeader(_helper.ToString, "")
    End Sub
    Private Sub LoadLabels()
        ' Resource manager chosen by the session language; one key feeds the title and all three
        ' controls below.
        Dim _resourceManager As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        Dim _resourceKey As String

        _resourceKey = "editor_builder_system_licenseInfo"
        _t_pageTitle = HelpersObnorelPublic.Resources.GetString(_resourceManager, _resourceKey, "", 2, False)
        HelpersObnorelPublic.Resources.GetControlString(_resourceManager, _resourceKey, "", True, lbl_Upload)
        HelpersObnorelPublic.Resources.GetControlString(_resourceManager, _resourceKey, "", False, btn_Load)
        HelpersObnorelPublic.Resources.GetControlString(_resourceManager, _resourceKey, "", False, btn_downloadLicense)
    End Sub

    Private Sub LoadObjects()
        ' The accept attribute only filters the browser's file picker; btn_Load_Click checks the
        ' extension again on the server.
        upl_Upload.Attributes.Add("accept", "*.lic")
        upl_Upload.Attributes.Add("size", "70")

        ' The click handler returns false while the file input is empty, which cancels the
        ' postback in the browser.
        btn_Load.OnClientClick = String.Format("return $('#{0}').val().length>0", upl_Upload.ClientID)
        btn_downloadLicense.ImageUrl = Consts.URLs.Images.Icons.x48.downloadfile

        ' Users without the edit right see the license but neither the upload table nor an enabled
        ' Load button.
        tbl_upload.Visible = _rightEdit
        btn_Load.Enabled = _rightEdit
    End Sub
    ''' <summary>
    ''' Builds the whole license report as one HTML string in _sb and puts it into lbl_licenseInfo;
    ''' each info line goes through licenseInfoAppend as a two-cell row.
    ''' </summary>
    Private Sub LoadLicense()
        Dim _license As AutoprovLibs.ServerLicense.Lic
        Dim _sb As New System.Text.StringBuilder

        ' Reads the object that btn_Load_Click stores under the same key after an upload.
        _license = HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License")

        _sb.Append("<b><u><i>License information:</i></u></b>")
        _sb.Append("<br /><br />")

        ' Or evaluates all four tests, and any single one selects the demo text; for example seats
        ' = -1 shows the demo notice even when both CPU ids are set. The local CPU ids, joined
        ' with ";", are printed so the machine can be identified.
        If _license.cpuID = "" Or _license.holderCpuID = "" Or _license.seats < 0 Or _license.pollTimer < 0 Then
            _sb.AppendFormat("<span class=""isDemo"">{0}</span>", "DEMO&nbsp;VERSION")
            _sb.Append("<br /><i><span style=""color:red"">License is not valid or can't be found!</span></i>")
            _sb.AppendFormat("<br /><span style=""color:red;font-size:9px"">(CPU id: {0})</span>", HelpersObnorelPublic.Common.ArrayToString(HelpersObnorelPublic.Common.GetCPUID, ";"))
        Else
            ' Seats are shown as a plain number (25 shows "25"), except 0, which is displayed as
            ' an unlimited license.
            Dim _seats As String = _license.seats
            Dim _cpuID As String
            Dim _licenseDate As String
            Dim _pollTimer As String

            If _license.seats = 0 Then
                _seats = "<span style=""color:green"">Unlimited license</span>"
            End If

            _cpuID = ""
            ' The icon and its tooltip follow the result of IsValidCpuId for the licensed and
            ' holder CPU ids.
            If HelpersAutoprov.Common.IsValidCpuId(_license.cpuID, _license.holderCpuID) Then
                _cpuID = String.Format("<img src=""{0}"" title=""Authorised CPU"">", Consts.URLs.Images.Icons.x16.[true])
            Else
                _cpuID = String.Format("<img src=""{0}"" title=""Blocked CPU"">", Consts.URLs.Images.Icons.x16.[false])
            End If

            _licenseDate = "~"
            ' A license date earlier than one year before the application's compilation date is
            ' shown in red, any later date in green; the text is the same formatted date in both
            ' cases.
            If _license.licenseDate < AutoprovConsts.Intern.Application.CompilationDate.AddYears(-1) Then
                _licenseDate = "<span style=""color:red"">" & HelpersObnorelPublic.Common.FormatDate(_license.licenseDate, False) & "</span>"
            Else
                _licenseDate = "<span style=""color:green"">" & HelpersObnorelPublic.Common.FormatDate(_license.licenseDate, False) & "</span>"
            End If

            ' The value is followed by an encoded double quote, so 30 shows as 30"; when polling
            ' is not activated the number is replaced by a "false" icon.
            _pollTimer = String.Format("{0}&quot;", _license.pollTimer)
            If Not _license.activatePollTimer Then
                _pollTimer = String.Format("<img src=""{0}"" title=""PollTimer not activated"">", Consts.URLs.Images.Icons.x16.[false])
            End If


            ' Opens the outer table that is closed just before the Else ends; every
            ' licenseInfoAppend call and the demo row add one row to it.
            _sb.Append("<table cellpadding=0 cellspacing=0 border=0>")
            If _license.isDemoLicense Then
                _sb.AppendFormat("<tr><td colspan=""2"" style=""font:bold 24px arial;color:red;"">{0}</td></tr>", "DEMO&nbsp;VERSION")
            End If
            If _license.enableBranding Then
                Dim _branding As String = String.Format("<img src=""{0}"" title=""Branding enabled"">", Consts.URLs.Images.Icons.x16.[true])
                Me.licenseInfoAppend(_sb, "Enable branding", _branding)
            End If
            If _license.enableSignSoftware Then
                Dim _branding As String = String.Format("<img src=""{0}"" title=""Branding sign software"">", Consts.URLs.Images.Icons.x16.[true])
                Me.licenseInfoAppend(_sb, "Enable sign software", _branding)
            End If
            Me.licenseInfoAppend(_sb, "CPU ID checked", _cpuID)
            ' The server type row appears only for fallback servers, or for primary servers with
            ' fallback enabled; primary server addresses are listed only for fallback servers.
            If _license.serverType = AutoprovLibs.ServerLicense.Enums.ServerType.Fallback Or (_license.serverType = AutoprovLibs.ServerLicense.Enums.ServerType.Primary And _license.enableFallback) Then
                Me.licenseInfoAppend(_sb, "Server type", [Enum].GetName(GetType(AutoprovLibs.ServerLicense.Enums.ServerType), _license.serverType))
                If _license.serverType = AutoprovLibs.ServerLicense.Enums.ServerType.Fallback Then
                    Me.licenseInfoAppend(_sb, "Primary servers", "")
                    ' Rows with an empty name leave the name column blank, which places a nested
                    ' table under the heading row just added.
                    Me.licenseInfoAppend(_sb, "", drawLicPrimaryServers(_license.PrimaryServers))
                End If
            End If
            Me.licenseInfoAppend(_sb, "Number of seats", _seats)
            Me.licenseInfoAppend(_sb, "License date", _licenseDate)
            If _license.allowDisablePolling Then
                Dim _allowDisablePolling As String = String.Format("<img src=""{0}"" title=""Allow disable polling"">", Consts.URLs.Images.Icons.x16.[true])
                Me.licenseInfoAppend(_sb, "Allow disable polling", _allowDisablePolling)
            End If
            Me.licenseInfoAppend(_sb, "Poll timer", _pollTimer)
            Me.licenseInfoAppend(_sb, "Salt key", _license.saltKey)
            Me.licenseInfoAppend(_sb, "Autoprov. URL", _license.autoprovURL)
            If _license.enableFallback Then
                Me.licenseInfoAppend(_sb, "Autoprov. fallback URL", _license.fallbackAutoprovURL)
            End If

            If _license.Licensing.Enabled Then
                Dim _sbLicensing As New Text.StringBuilder
                Dim _sbLicensingIPs As New Text.StringBuilder
                Dim _licRequestURL As String

                ' IIf evaluates both arms, so RequestURL is read even when the internal request is
                ' used.
                _licRequestURL = IIf(_license.Licensing.UseInternRequest = True, "Use intern license request", _license.Licensing.RequestURL)

                _sbLicensing.Append("<table cellpadding=""0"" cellspacing=""0"">")
                _sbLicensing.AppendFormat("<tr><td><img src=""{0}"" /></td><td style=""padding-left:8px"">{1}</td></tr>", Consts.URLs.Images.Icons.x16.[true], _licRequestURL)
                _sbLicensing.Append("</table>")
                Me.licenseInfoAppend(_sb, "Licensing", _sbLicensing.ToString)

                ' Each remote IP gets an empty 16px first cell so the address lines up under the
                ' text beside the icon in the row above.
                If _license.Licensing.RequestRemoteIPs.Count > 0 Then
                    _sbLicensingIPs.Append("<table cellpadding=""0"" cellspacing=""0"">")
                    For Each _remoteIP As String In _license.Licensing.RequestRemoteIPs
                        _sbLicensingIPs.AppendFormat("<tr><td style=""width:16px""></td><td style=""padding-left:8px;font-weight:bold"">{0}</td></tr>", _remoteIP)
                    Next
                    _sbLicensingIPs.Append("</table>")
                    Me.licenseInfoAppend(_sb, "", _sbLicensingIPs.ToString)
                End If
            End If

            ' The brands heading and table are always written, so an empty brand list gives an
            ' empty table.
            Me.licenseInfoAppend(_sb, "Brands", "")
            Dim _brands As New Text.StringBuilder
            _brands.Append("<table cellpadding='0' cellspacing='0'>")
            For Each _brand As AutoprovLibs.ServerLicense.LicBrand In _license.Brands
                _brands.Append(drawLicBrandTR(_brand))
            Next
            _brands.Append("</table>")
            Me.licenseInfoAppend(_sb, "", _brands.ToString)

            ' The modules section is shown only if at least one module is enabled; the scan stops
            ' at the first enabled one, yet drawLicModules then lists every module, enabled or
            ' not.
            Dim _modulesEnabled As Boolean = False
            For Each _module As AutoprovLibs.ServerLicense.LicModule In _license.Modules
                If _module.Enabled Then
                    _modulesEnabled = True
                    Exit For
                End If
            Next

            If _modulesEnabled Then
                Me.licenseInfoAppend(_sb, "Modules", "")
                Me.licenseInfoAppend(_sb, "", drawLicModules(_license.Modules))
                ' An empty row acts as a spacer after the nested table.
                Me.licenseInfoAppend(_sb, "", "")
            End If
            Me.licenseInfoAppend(_sb, "Params", "")
            Me.licenseInfoAppend(_sb, "", drawLicParams(_license.Params))
            Me.licenseInfoAppend(_sb, "", "")

            ' Both lists are tested for Nothing before Count, as the license may leave them unset.
            If Not _license.dalmeTro Is Nothing AndAlso _license.dalmeTro.Count > 0 Then
                Me.licenseInfoAppend(_sb, "dalmeTro Licensing Redirections", "")
                Dim _sbDalmeTro As New Text.StringBuilder
                _sbDalmeTro.Append("<table cellpadding='0' cellspacing='0'>")
                For Each _dalmeTro As AutoprovLibs.ServerLicense.LicDalmetro In _license.dalmeTro
                    _sbDalmeTro.Append(drawLicDalmetroTR(_dalmeTro))
                Next
                _sbDalmeTro.Append("</table>")
                Me.licenseInfoAppend(_sb, "", _sbDalmeTro.ToString)
                Me.licenseInfoAppend(_sb, "", "")
            End If

            If Not _license.skipLicenseDateCheck Is Nothing AndAlso _license.skipLicenseDateCheck.Count > 0 Then
                Me.licenseInfoAppend(_sb, "Skip license date check<br>and set LicenseDate to NOW()", "")
                Dim _sbSkipLicenseDateCheck As New Text.StringBuilder
                _sbSkipLicenseDateCheck.Append("<table cellpadding='0' cellspacing='0'>")
                For Each _skipLicenseDateCheck As AutoprovLibs.ServerLicense.LicSkipLicenseDateCheck In _license.skipLicenseDateCheck
                    _sbSkipLicenseDateCheck.Append(drawLicSkipLicenseDateCheckTR(_skipLicenseDateCheck))
                Next
                _sbSkipLicenseDateCheck.Append("</table>")
                Me.licenseInfoAppend(_sb, "", _sbSkipLicenseDateCheck.ToString)
                Me.licenseInfoAppend(_sb, "", "")
            End If

            ' Shows this machine's CPU ids in both branches, so they can be compared with the
            ' licensed ones.
            Me.licenseInfoAppend(_sb, "CPU-ID", HelpersObnorelPublic.Common.ArrayToString(HelpersObnorelPublic.Common.GetCPUID, ";"))
            ' In VB string comparison Nothing counts as an empty string, so the row is skipped for
            ' both Nothing and "".
            If _license.serverGUID > "" Then
                Me.licenseInfoAppend(_sb, "Server-GUID", _license.serverGUID)
            End If
            _sb.Append("</table>")
        End If
        ' The label writes its Text as is, so the built markup is rendered as HTML.
        lbl_licenseInfo.Text = _sb.ToString
    End Sub
    ''' <summary>
    ''' Adds one name/value row to the outer table; for example ("Number of seats", "25") gives a
    ''' name cell "Number of seats&amp;nbsp;:" and a value cell "25", while an empty name gives a
    ''' single &amp;nbsp; with no colon.
    ''' </summary>
    Private Sub licenseInfoAppend(ByRef licInfo As Text.StringBuilder, ByVal infoName As String, ByVal infoValue As String)
        infoName = IIf(infoName = "", "&nbsp;", String.Format("{0}&nbsp;:", infoName))
        licInfo.Append("<tr>")
        licInfo.AppendFormat("<td class='{0}'>{1}</td>", _css_license_info_name, infoName)
        licInfo.AppendFormat("<td class='{0}'>{1}</td>", _css_license_info_value, infoValue)
        licInfo.Append("</tr>")
    End Sub
    ''' <summary>
    ''' One table row per brand for the brands table: an enabled icon, then labelled ID, name and
    ''' template URL cells.
    ''' </summary>
    Private Function drawLicBrandTR(ByVal brand As AutoprovLibs.ServerLicense.LicBrand) As String
        Dim _sb As New System.Text.StringBuilder

        _sb.Append("<tr>")
        ' true_false is a format string filled with Boolean.ToString, so "True" or "False" picks
        ' the icon.
        _sb.AppendFormat("<td><img src=""{0}""></td>", String.Format(Consts.URLs.Images.Icons.x16.true_false, brand.Enabled.ToString))
        _sb.AppendFormat("<td class='{0}'>BID:</td>", _css_license_info_name)
        _sb.AppendFormat("<td>{0}</td>", brand.BrandID)
        _sb.AppendFormat("<td class='{0}'>Name:</td>", _css_license_info_name)
        _sb.AppendFormat("<td>{0}</td>", brand.BrandName)
        _sb.AppendFormat("<td class='{0}'>URL:</td>", _css_license_info_name)
        _sb.AppendFormat("<td>{0}</td>", brand.TemplateURL)
        _sb.Append("</tr>")

        Return _sb.ToString
    End Function
    ''' <summary>
    ''' Builds a server Table control with two rows per primary server, first the enabled icon and
    ''' URL, then a blank cell and the GUID in parentheses, and returns it rendered as an HTML
    ''' string.
    ''' </summary>
    Private Function drawLicPrimaryServers(ByVal primaryServers As Generic.List(Of AutoprovLibs.ServerLicense.LicPrimaryServer)) As String
        Dim _table As New Web.UI.WebControls.Table
        Dim _tableRow As Web.UI.WebControls.TableRow = Nothing
        Dim _tableCell As Web.UI.WebControls.TableCell = Nothing

        For Each _primaryServer As AutoprovLibs.ServerLicense.LicPrimaryServer In primaryServers
            _tableRow = New Web.UI.WebControls.TableRow
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = String.Format("<img src=""{0}"">", String.Format(Consts.URLs.Images.Icons.x16.true_false, _primaryServer.Enabled.ToString))
            _tableRow.Cells.Add(_tableCell)
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = _primaryServer.AutoprovURL
            _tableCell.Style.Add("padding-left", "16px")
            _tableRow.Cells.Add(_tableCell)
            _table.Rows.Add(_tableRow)

            _tableRow = New Web.UI.WebControls.TableRow
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = "&nbsp;"
            _tableRow.Cells.Add(_tableCell)
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = String.Format("({0})", _primaryServer.ServerGUID)
            _tableCell.Style.Add("padding-left", "16px")
            _tableRow.Cells.Add(_tableCell)
            _table.Rows.Add(_tableRow)
        Next
        With _table
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Return HelpersObnorelPublic.HTML.RenderControl(_table)
    End Function
    ''' <summary>
    ''' One row per module, with the enabled icon and the module name; rendered to a string like the
    ''' primary server table.
    ''' </summary>
    Private Function drawLicModules(ByVal licModules As Generic.List(Of AutoprovLibs.ServerLicense.LicModule)) As String
        Dim _table As New Web.UI.WebControls.Table
        Dim _tableRow As Web.UI.WebControls.TableRow = Nothing
        Dim _tableCell As Web.UI.WebControls.TableCell = Nothing

        For Each _module As AutoprovLibs.ServerLicense.LicModule In licModules
            _tableRow = New Web.UI.WebControls.TableRow
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = String.Format("<img src=""{0}"">", String.Format(Consts.URLs.Images.Icons.x16.true_false, _module.Enabled.ToString))
            _tableRow.Cells.Add(_tableCell)
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = _module.Name
            _tableCell.Style.Add("padding-left", "4px")
            _tableRow.Cells.Add(_tableCell)
            _table.Rows.Add(_tableRow)
        Next
        With _table
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Return HelpersObnorelPublic.HTML.RenderControl(_table)
    End Function
    Private Function drawLicParams(ByVal licParams As Generic.List(Of AutoprovLibs.ServerLicense.LicParam)) As String
        Dim _table As New Web.UI.WebControls.Table
        Dim _tableRow As Web.UI.WebControls.TableRow = Nothing
        Dim _tableCell As Web.UI.WebControls.TableCell = Nothing
        ' Params named here are shown as a true/false icon when their value is numerically 0 or 1;
        ' every other param, and these with other values, show the raw value. Name matching is
        ' exact and case-sensitive.
        Dim _boolParams As String() = New String() {"\OutlookPlugin\IsLicensed", "\Tapi\Enabled", "\P2PEncryption\Enabled", "\DesktopSharing\Enabled", "\System\Codecs\1080", "\System\Videocodecs\1001", "\System\Videocodecs\1002"}
        Dim _paramValue As String

        For Each _param As AutoprovLibs.ServerLicense.LicParam In licParams
            _paramValue = _param.Value
            ' IsNumeric runs first, and AndAlso stops there for non-numeric text, because
            ' comparing a string with 0 converts it to a number and would otherwise throw. For
            ' "\Tapi\Enabled" with value "1", CType gives True and the icon is filled with "True".
            If [Array].IndexOf(_boolParams, _param.Name) > -1 AndAlso IsNumeric(_paramValue) AndAlso (_paramValue = 0 Or _paramValue = 1) Then _paramValue = String.Format("<img src=""{0}"">", String.Format(Consts.URLs.Images.Icons.x16.true_false, CType(_paramValue, Boolean)))

            _tableRow = New Web.UI.WebControls.TableRow
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = _param.Name
            _tableRow.Cells.Add(_tableCell)
            _tableCell = New Web.UI.WebControls.TableCell
            _tableCell.Text = _paramValue
            _tableCell.Style.Add("padding-left", "16px")
            _tableCell.Style.Add("font-weight", "bold")
            _tableCell.Style.Add("text-align", "center")
            _tableRow.Cells.Add(_tableCell)
            _table.Rows.Add(_tableRow)
        Next
        With _table
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Return HelpersObnorelPublic.HTML.RenderControl(_table)
    End Function
    ''' <summary>
    ''' One row with the scheme GUID and its description, the description styled like an info name.
    ''' </summary>
    Private Function drawLicDalmetroTR(ByVal dalmetro As AutoprovLibs.ServerLicense.LicDalmetro) As String
        Dim _sb As New System.Text.StringBuilder

        _sb.Append("<tr>")
        _sb.AppendFormat("<td>{0}</td>", dalmetro.SchemeGUID)
        _sb.AppendFormat("<td class='{0}'>{1}</td>", _css_license_info_name, dalmetro.Description)
        _sb.Append("</tr>")

        Return _sb.ToString
    End Function
    ''' <summary>
    ''' Same row layout as drawLicDalmetroTR, for the skip-date-check entries.
    ''' </summary>
    Private Function drawLicSkipLicenseDateCheckTR(ByVal skipLicenseDateCheck As AutoprovLibs.ServerLicense.LicSkipLicenseDateCheck) As String
        Dim _sb As New System.Text.StringBuilder

        _sb.Append("<tr>")
        _sb.AppendFormat("<td>{0}</td>", skipLicenseDateCheck.SchemeGUID)
        _sb.AppendFormat("<td class='{0}'>{1}</td>", _css_license_info_name, skipLicenseDateCheck.Description)
        _sb.Append("</tr>")

        Return _sb.ToString
    End Function

    ''' <summary>
    ''' Reads the stored license file into a byte array and sends it as a forced download named
    ''' license.lic.
    ''' </summary>
    Protected Sub btn_downloadLicense_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_downloadLicense.Click
        Dim _fileName As String = IO.Path.Combine("C:\NinjaAutoprovAppData\", "licence.lic")
        Dim _errMsg As String = ""
        Dim _fileData As Byte() = HelpersObnorelPublic.InOut.FileToByteArray(_errMsg, _fileName)
        HelpersObnorelPublic.HTTP.ResponseBYTE(_fileData, "license.lic", HelpersObnorelPublic.HTTP.ResponseType.ForceDownload, Nothing)
    End Sub
    ''' <summary>
    ''' Handles only the first posted file; an empty FileName means no file was chosen, and nothing
    ''' happens.
    ''' </summary>
    Protected Sub btn_Load_Click(sender As Object, e As System.EventArgs) Handles btn_Load.Click
        Dim _files As Web.HttpFileCollection = Request.Files

        If _files.Count > 0 Then
            If _files(0).FileName > "" Then
                Dim _fName As String
                Dim _fExt As String

                _fName = IO.Path.GetFileName(_files(0).FileName)
                ' The extension is lowercased, so ".LIC" is accepted as well.
                _fExt = IO.Path.GetExtension(_files(0).FileName).ToLower

                Select Case _fExt
                    Case ".lic"
                        ' CreateDirectory does nothing when the folder already exists.
                        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(AutoprovLibs.ServerLicense.Lic.LicenseFilePath))
                        _files(0).SaveAs(IO.Path.Combine("C:\NinjaAutoprovAppData\", "licence.lic"))

                        ' The lock keeps other requests from writing application state while the
                        ' new license object replaces the old one, which LoadLicense reads under
                        ' the same key.
                        Application.Lock()
                        Application("AppVarName_License") = New AutoprovLibs.ServerLicense.Lic(True, True, "")
                        Application.UnLock()

                        ' Reloads the data cache service so it picks up the new license.
                        HelpersAutoprov.Application.v2.ReloadAutoprovAppicationData(AutoprovSharedLibs.Enums.Services.ServiceType.DataCache)

                        ShowReport("License loaded successfuly!<br><br>You will be redirected...")
                    Case Else
                        HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox("Select a valid "".lic"" file to upload!", False, 0)
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Registers a script that opens a modal jQuery UI dialog with the given text; both OK and
    ''' closing the dialog replace the location with the login page. The report is placed inside a
    ''' single-quoted script string, so it must not contain single quotes or line breaks.
    ''' </summary>
    Private Sub ShowReport(ByVal report As String)
        Dim _sb As New Text.StringBuilder
        Dim _nl As String = Environment.NewLine

        _sb.Append(_nl & "$(document).ready(function(){")

        _sb.Append(_nl & "        $('<div></div>')")
        _sb.Append(_nl & "        .appendTo('body')")
        _sb.Append(_nl & "        .empty()")
        _sb.Append(_nl & "        .css({'text-align':'center'})")
        _sb.AppendFormat(_nl & "  .html('{0}')", report)
        _sb.Append(_nl & "        .dialog({")
        _sb.Append(_nl & "            bgiframe: true,")
        _sb.Append(_nl & "            autoOpen: true,")
        _sb.Append(_nl & "            modal: true,")
        ' Doubled braces are escaped braces for AppendFormat, leaving a plain function body in the
        ' output.
        _sb.AppendFormat(_nl & "      close: function() {{ window.location.replace('{0}') }},", "../../editor/builder/login.aspx")
        _sb.Append(_nl & "            buttons: {")
        _sb.AppendFormat(_nl & "          OK: function() {{ window.location.replace('{0}') }}", "../../editor/builder/login.aspx")
        _sb.Append(_nl & "            }")
        _sb.Append(_nl & "        });")

        _sb.Append(_nl & "});")

        HelpersObnorelPublic.Scripts.RegisterBlockHeader(_sb.ToString, False)
    End Sub
End Class
#End Region
