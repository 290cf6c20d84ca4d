' Edits a single global IP restriction record by its GUID key. On Init it checks the session,
' reads the key, then fills labels, button settings, the description and the IP list, and
' registers client script. The IP list moves between server and browser as one semicolon-joined
' string kept in hid_ipAddresses. The server renders one div per stored IP, the script adds or
' removes entries and rewrites the hidden value, and Save reads that value straight from the
' posted form. The session object is written back on Unload.
Imports System.Web.UI
Imports AutoprovLibs.v2
Imports Telerik.Web.UI

Partial Class editor_system_GlobalIPRestriction
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Session state for the request; it holds the agent and language, and Page_Unload writes it
    ''' back to the session.
    ''' </summary>
    Protected Vars As SessionVars
    ''' <summary>
    ''' Makes _initPage run once per instance.
    ''' </summary>
    Private pPageInitialized As Boolean = False
    Private pGUID As String

    Private Sub _initPage()
        If Not pPageInitialized Then
            pPageInitialized = True

            ' Any error while reading the session is swallowed; Vars then stays Nothing, and the
            ' next line redirects.
            Try
                Vars = Session.Item("SessionVariables")
            Catch
            End Try
            If Vars Is Nothing OrElse Vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

            ' pGUID is the key of the record that LoadValues loads and btn_save_Click saves.
            pGUID = HelpersObnorelTelerik.RadGrid.GetKeyValue(NamingContainer, "GUID")
            ' This value is replaced by the stored description in LoadValues.
            tbox_Description.Text = pGUID

            ' Order matters: LoadLabels needs Vars.Language, LoadValues needs pGUID, and LoadJS
            ' needs the controls' ClientIDs.
            LoadLabels()
            LoadObjetcs()
            LoadValues()
            LoadJS()
        End If
    End Sub

    ''' <summary>
    ''' Running in Init means pGUID is set, and the IP divs exist, before postback events such as
    ''' btn_save.Click fire.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As [Object], ByVal e As EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        If Vars IsNot Nothing Then
            Session.Item("SessionVariables") = Vars
        End If
    End Sub

    ''' <summary>
    ''' Builds one jQuery ready block with the control ClientIDs substituted in; braces are doubled
    ''' inside AppendFormat to output literal { and }.
    ''' </summary>
    Private Sub LoadJS()
        Dim sb As New Text.StringBuilder
        Dim newLine As String = Environment.NewLine

        sb.Append(newLine & "$(function() {")

        sb.Append(newLine & "    ")
        ' A delegated handler on the container, so remove icons from the server and those appended
        ' later by the script both respond.
        sb.AppendFormat(newLine & "  $('#{0}').on('click', 'div.ip img.remove', function() {{",
                        div_ipAddresses.ClientID
        )
        sb.Append(newLine & "            var value = $(this).attr('data-guid');")
        sb.AppendFormat(newLine & "      hid_ipAddresses_val = $('#{0}').val();",
                        hid_ipAddresses.ClientID
        )
        sb.Append(newLine & "            var splIPAddresses = hid_ipAddresses_val.split(';');")
        sb.Append(newLine & "            var newIPAddresses = [];")
        sb.Append(newLine & "            for (var i=0; i<splIPAddresses.length; i++) if (value != splIPAddresses[i]) newIPAddresses.push(splIPAddresses[i]);")
        sb.AppendFormat(newLine & "      $('#{0}').val(newIPAddresses.join(';'));",
                        hid_ipAddresses.ClientID
        )
        sb.Append(newLine & "            $(this).closest('div.ip').remove();")
        sb.Append(newLine & "        });")


        sb.AppendFormat(newLine & "  $('#{0}').click(function(e){{", img_add_ipAddress.ClientID)
        sb.Append(newLine & "            e.preventDefault();")
        sb.Append(newLine & "            $(this).hide();")
        sb.AppendFormat(newLine & "      $('#{0}').css('display', 'inline-block');", div_add_ipAddress.ClientID)
        sb.Append(newLine & "        });")

        sb.AppendFormat(newLine & "  $('#{0}').click(function(e){{", btn_add_ipAddress.ClientID)
        sb.Append(newLine & "            e.preventDefault();")
        sb.AppendFormat(newLine & "      var ipAddress = $('#{0}').val();", tbox_ipAddress.ClientID)
        ' Empty input does nothing, and the add form stays open.
        sb.Append(newLine & "            if (ipAddress && ipAddress.length>0) {")
        sb.Append(newLine & "                appendIPAddress(ipAddress);")
        sb.AppendFormat(newLine & "          $('#{0}').show();", img_add_ipAddress.ClientID)
        sb.AppendFormat(newLine & "          $('#{0}').hide();", div_add_ipAddress.ClientID)
        sb.Append(newLine & "            }")
        sb.Append(newLine & "        });")

        ' Cancel only restores the add icon and hides the form; nothing is changed in the hidden
        ' value.
        sb.AppendFormat(newLine & "  $('#{0}').click(function(e){{", btn_cancelAdd_ipAddress.ClientID)
        sb.Append(newLine & "            e.preventDefault();")
        sb.AppendFormat(newLine & "      $('#{0}').show();", img_add_ipAddress.ClientID)
        sb.AppendFormat(newLine & "      $('#{0}').hide();", div_add_ipAddress.ClientID)
        sb.Append(newLine & "            return false;")
        sb.Append(newLine & "        });")

        sb.Append(newLine & "        function appendIPAddress(ipAddress){")
        ' Always prepends a separator, so "a" becomes "a;b", and an empty value becomes ";b".
        sb.AppendFormat(newLine & "      $('#{0}').val( $('#{0}').val() + ';' + ipAddress );", hid_ipAddresses.ClientID)
        sb.AppendFormat(newLine & "      var $div_ip = $('<div>').addClass('ip').appendTo($('#{0}'));", div_ipAddresses.ClientID)
        ' Uses the same class and data-guid (the IP itself) as the server-rendered entries, so the
        ' remove handler treats both alike.
        sb.AppendFormat(newLine & "      $div_ip.append( $('<img>').addClass('remove').attr({{'data-guid':ipAddress, 'data-type':'ip', 'src':'{0}'}}) );", Consts.URLs.Images.Icons.x16.false)
        sb.Append(newLine & "            $div_ip.append( $('<span>').text(ipAddress) );")
        sb.Append(newLine & "        }")

        sb.Append(newLine & "});")
        ' The key stops duplicate registration under the same page type, and True wraps the script
        ' in script tags.
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "pages_administration_globalIPRestriction", sb.ToString, True)
    End Sub

    Private Sub LoadLabels()
        Dim lM_Resources As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(Vars.Language)
        Dim lN_Resources As String = "editor_builder_system_globaliprestriction"
        Dim lV_localName As String = ""

        HelpersObnorelPublic.Resources.GetControlString(lM_Resources, lN_Resources, lV_localName, False, lit_Description)
        HelpersObnorelPublic.Resources.GetControlString(lM_Resources, lN_Resources, lV_localName, False, lit_ipAddresses)

        HelpersObnorelPublic.Resources.GetControlString(lM_Resources, lN_Resources, lV_localName, False, btn_save)
        HelpersObnorelPublic.Resources.GetControlString(lM_Resources, lN_Resources, lV_localName, False, btn_cancel)

        HelpersObnorelPublic.Resources.GetControlString(lM_Resources, lN_Resources, lV_localName, False, img_add_ipAddress)
        HelpersObnorelPublic.Resources.GetControlString(lM_Resources, lN_Resources, lV_localName, False, btn_add_ipAddress)
        HelpersObnorelPublic.Resources.GetControlString(lM_Resources, lN_Resources, lV_localName, False, btn_cancelAdd_ipAddress)
    End Sub

    Private Sub LoadObjetcs()
        ' "Update" and "Cancel" are the command names a hosting grid treats as edit commands, so
        ' these buttons save or cancel the edit form.
        btn_save.CommandName = "Update"
        btn_cancel.CommandName = "Cancel"

        tbox_Description.Columns = 40

        img_add_ipAddress.ImageUrl = Consts.URLs.Images.Icons.x16.add
        btn_add_ipAddress.ImageUrl = Consts.URLs.Images.Icons.x16.true
        btn_cancelAdd_ipAddress.ImageUrl = Consts.URLs.Images.Icons.x16.false
    End Sub

    Private Sub LoadValues()
        Dim lV_globalIPRestriction As AutoprovLibs.v2.Structures.DB.Global_IP_Restrictions = Queries.Global.Get_Global_IP_Restriction( _
                pGUID
        )

        tbox_Description.Text = lV_globalIPRestriction.Description
        ' Starts the hidden value as the stored joined string, which the client script then edits.
        hid_ipAddresses.Value = lV_globalIPRestriction.IPAddresses

        For Each lV_ip As String In lV_globalIPRestriction.IPs
            Dim div_ip As New HtmlControls.HtmlGenericControl("div")
            div_ip.Attributes.Add("class", "ip")
            div_ipAddresses.Controls.Add(div_ip)

            Using div_imageRemove As New HtmlControls.HtmlGenericControl("image")
                div_imageRemove.Attributes.Add("class", "remove")
                ' data-guid holds the IP text, which the remove script matches against entries in
                ' the hidden value.
                div_imageRemove.Attributes.Add("data-guid", lV_ip)
                div_imageRemove.Attributes.Add("data-type", "ip")
                div_imageRemove.Attributes.Add("src", Consts.URLs.Images.Icons.x16.false)
                div_ip.Controls.Add(div_imageRemove)
            End Using

            Using lit As New HtmlControls.HtmlGenericControl("span")
                lit.Attributes.Add("class", "desc")
                lit.InnerText = lV_ip
                div_ip.Controls.Add(lit)
            End Using
        Next
    End Sub

    Private Sub btn_save_Click(sender As Object, e As EventArgs) Handles btn_save.Click
        ' Raw posted values are read by UniqueID, so the hidden field reflects whatever the client
        ' script last wrote.
        Dim pV_Description As String = Request.Form(tbox_Description.UniqueID)
        Dim pV_IPs As String = Request.Form(hid_ipAddresses.UniqueID)

        ' A fixed date is passed as the timestamp rather than the current time.
        Dim pV_timestamp As New DateTime(1899, 12, 31)
        ' The save is attributed to the agent GUID taken from the session.
        Queries.Global.Save_Global_IP_Restriction( _
                 pGUID,
                 pV_Description,
                 pV_IPs,
                 pV_timestamp,
                 Vars.agent.GUID
        )
    End Sub

End Class
