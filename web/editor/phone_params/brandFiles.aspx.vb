Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports HelpersObnorelPublic
Imports HelpersObnorelTelerik

Public Class editor_phone_params_brandFiles
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Controls"
    Protected WithEvents hid_SchemeGUID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hid_lastModified As System.Web.UI.WebControls.HiddenField
    Protected WithEvents upl_file As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btn_Upload As System.Web.UI.WebControls.ImageButton
    Protected WithEvents tr_upload As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lbl_upload As System.Web.UI.WebControls.Label
    Protected WithEvents input_upload_file As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents span_upload_dropzone As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_upload_dropzone As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btn_uploadFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents div_upload_action_button As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_upload_progress As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_upload_result As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_upload_files As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_support_ticket_upload As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid
#End Region

#Region "Global Variables"
    Protected vars As SessionVars
    Private pageInitialized As Boolean = False
#End Region

#Region "Grid Variables"
    Private _gridCols As List(Of HelpersObnorelTelerik.RadGrid.GridColumn) = New List(Of HelpersObnorelTelerik.RadGrid.GridColumn)

    Private Const _c_Delete As String = "COMM_delete"
    Private Const _c_download As String = "COMM_Download"

    Private Const _i_GUID As String = "GUID"
    Private Const _i_FileName As String = "FileName"
    Private Const _i_FileSize As String = "FileSize"
    Private Const _i_FileDate As String = "FileDate"
    Private Const _i_CreatedDate As String = "CreatedDate"

    'grid strings
    Private _t_noRecords As String
    Private _t_download As String
    Private _t_delete, _a_delete As String
    Private _t_fileDeleted As String

    Private _t_filesUploaded As String

    Private _t_fileExists As String
    Private _t_fileTooBig As String
#End Region

#Region "Page Rights"
    Private _rightEdit As Boolean = False
#End Region

#Region "Variables"
    Private Const pUploadMaxFilesCount As Integer = 5
    Private Const pUploadMaxFileSize As Integer = 10 * 1024 * 1024
    Private pUploadAllowedExtensions() As String = {"txt", "pdf", "ico", "jpeg", "jpg", "jpe", "png", "tif", "tiff", "gif", "bmp",
                                                    "zip", "rar",
                                                    "db", "apr", "xrg", "xky", "xru", "xrp", "xsk", "xml", "exml", "res", "osk", "ic_",
                                                    "ogg", "svg"}
    Private pt_upload_maxCount As String = "[ALERT] max count: {0}"
    Private pt_upload_maxSize As String = "[ALERT] max size: {0}"
    Private pt_upload_extension As String = "[ALERT] extension: {0}"
#End Region

#Region "Init"
    ''' <summary>
    ''' Runs once per request no matter how many callers reach it. ASP.NET raises Init on child
    ''' controls before the page, so rGrid_Init normally gets here before Page_Init. That order
    ''' means the labels are loaded before the grid columns read _t_download and _t_delete.
    ''' </summary>
    Private Sub InitPage()
        If Not pageInitialized Then
            pageInitialized = True

            'get vars
            Try
                ' A missing or wrongly typed session entry is swallowed here and leaves vars as
                ' Nothing, which the next line then treats as an error.
                vars = CType(Session("SessionVariables"), SessionVars)
            Catch

            End Try
            ' Response.Redirect ends the request by default, so the rights check below never runs
            ' with a null vars or an agent whose GUID is empty.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

            'check rights
            With vars.agent
                ' _rightEdit is read from SoftwareEdit and later decides whether the grid's delete
                ' column is visible.
                PageRights.HasPageRights(vars.agent, Rights.SoftwareShow, Rights.SoftwareEdit,
                                         "You are not allowed to see this page!", Nothing)
                _rightEdit = PageRights.HasRight(vars.agent, Rights.SoftwareEdit)
            End With

            'scripts
            Scripts.RegisterFileHeader(Page, "~/js/jquery.fileupload.min.js", False)

            'load
            LoadLabels()
            ' LoadJS builds its script from the controls' ClientIDs, so it has to run after the
            ' controls exist. It runs on every request, including postbacks.
            LoadJS()
            ' On the first (non-postback) request the session's uploaded-file list is replaced
            ' with an empty one, so a fresh visit starts without earlier staged entries.
            If IsPostBack = False Then
                'clear uploaded files
                vars.UploadedFiles = New List(Of Structures.FileUpload.UploadedFile)
            End If
        End If
    End Sub
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        InitPage()
    End Sub
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' The scheme id comes from the "sid" query value. It is kept in a hidden field, but
            ' the grid, the save calls and the batch handler all read Request.QueryString("sid")
            ' again.
            hid_SchemeGUID.Value = Request.QueryString("sid")
            ' With no sid the page's controls are cleared and LoadObjetcs is skipped.
            If hid_SchemeGUID.Value = "" Then PageRights.ClearPageControls("") : Exit Sub

            LoadObjetcs()
        End If
    End Sub
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' The same vars instance is written back to the session at the end of every request, so
        ' changes such as the reset UploadedFiles list persist.
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub
#End Region

#Region "Standard"
    ''' <summary>
    ''' Loads the localized texts for this page from the resource section named by p. Entries 11 to
    ''' 15 feed the download tooltip and the dialogs shown after delete, upload, "exists" and "too
    ''' big".
    ''' </summary>
    Private Sub LoadLabels()
        Dim rm As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        Dim p As String = "editor_builder_phone_params_brandFiles"
        Dim d As String = ""

        HelpersObnorelPublic.Resources.SetGridStrings(rm, HelpersObnorelPublic.Resources.GetString(rm, p, d, 1, False),
                                 "", "", "", "", _t_delete, _a_delete, "", "", "", "", "", "", _t_noRecords)

        HelpersObnorelPublic.Resources.GetControlString(rm, p, d, False, btn_Upload)
        _t_download = HelpersObnorelPublic.Resources.GetString(rm, p, d, 11, False)
        _t_fileDeleted = HelpersObnorelPublic.Resources.GetString(rm, p, d, 12, False)
        _t_filesUploaded = HelpersObnorelPublic.Resources.GetString(rm, p, d, 13, False)
        _t_fileExists = HelpersObnorelPublic.Resources.GetString(rm, p, d, 14, False)
        _t_fileTooBig = HelpersObnorelPublic.Resources.GetString(rm, p, d, 15, False)

        ' The drop-zone text lists the same extension array, the same 10 MB limit and the same
        ' count of 5 that the client-side checks in LoadJS enforce.
        Dim list_ext As ArrayList = New ArrayList(pUploadAllowedExtensions)
        Dim str_ext As String = HelpersObnorelPublic.Common.ArrayToString(list_ext, ", ")
        span_upload_dropzone.InnerHtml = "Lassen Sie Ihre Dokumente direkt in dieser Zone fallen"
        span_upload_dropzone.InnerHtml &= "<br><br>"
        span_upload_dropzone.InnerHtml &= "allowed file extensions:"
        span_upload_dropzone.InnerHtml &= String.Format("<br>{0}", str_ext)
        ' pUploadMaxFileSize is 10 * 1024 * 1024 = 10485760 bytes, and it is formatted by
        ' GetFileSize for display.
        span_upload_dropzone.InnerHtml &= String.Format("<br>Max file size: {0}", HelpersObnorelPublic.Common.GetFileSize(pUploadMaxFileSize, False))
        span_upload_dropzone.InnerHtml &= String.Format("<br>Max files count: {0}", pUploadMaxFilesCount)
    End Sub
    Private Sub LoadObjetcs()
        ' The later assignment hides the single-file upload row in all cases, so only the
        ' drag-and-drop uploader is shown.
        tr_upload.Visible = _rightEdit
        tr_upload.Visible = False
        btn_Upload.ImageUrl = Consts.URLs.Images.Icons.x32.upload
        upl_file.Attributes.Add("size", "62")

        btn_uploadFiles.ImageUrl = Consts.URLs.Images.Icons.x48.import
    End Sub
    ''' <summary>
    ''' Builds the whole client script as one block. It wires the jQuery File Upload plugin to the
    ''' drop zone, validates files before sending, renders the staged file list from the server, and
    ''' commits the staged files in a batch. Server values (ClientIDs, limits, handler URLs) are
    ''' formatted directly into the script text.
    ''' </summary>
    Private Sub LoadJS()
        Dim js As New Text.StringBuilder

        'general variables
        js.AppendLine("var uploadinfo_timeout = 1500;")
        ' preventDefault on document-wide drop and dragover stops the browser from opening a file
        ' that is dropped outside the zone.
        js.AppendLine("$(function(){")
        js.AppendLine("     $(document).bind('drop dragover', function (e) {")
        js.AppendLine("         e.preventDefault();")
        js.AppendLine("     });")
        js.AppendLine("     $(document).bind('dragover', function (e) {")
        ' Each dragover adds class "in" and restarts a 100 ms timer. Because dragover keeps firing
        ' while dragging, the classes are removed only about 100 ms after the drag leaves the
        ' window or ends.
        js.AppendFormat("       var dropZone = $('#{0}');", div_upload_dropzone.ClientID)
        js.AppendLine("         var timeout = window.dropZoneTimeout;")
        js.AppendLine("         if (!timeout) {")
        js.AppendLine("             dropZone.addClass('in');")
        js.AppendLine("         } else {")
        js.AppendLine("             clearTimeout(timeout);")
        js.AppendLine("         }")
        js.AppendLine("        var found = false,")
        js.AppendLine("        node = e.target;")
        ' Walks from the event target up through its parents. "hover" is set only when the pointer
        ' is over the drop zone itself or one of its descendants.
        js.AppendLine("        do {")
        js.AppendLine("            if (node === dropZone[0]) {")
        js.AppendLine("                found = true;")
        js.AppendLine("                break;")
        js.AppendLine("            }")
        js.AppendLine("            node = node.parentNode;")
        js.AppendLine("        } while (node != null);")
        js.AppendLine("        if (found) {")
        js.AppendLine("            dropZone.addClass('hover');")
        js.AppendLine("        } else {")
        js.AppendLine("            dropZone.removeClass('hover');")
        js.AppendLine("        }")
        js.AppendLine("        window.dropZoneTimeout = setTimeout(function () {")
        js.AppendLine("            window.dropZoneTimeout = null;")
        js.AppendLine("            dropZone.removeClass('in hover');")
        js.AppendLine("        }, 100);")
        js.AppendLine("     });")

        ' The action button stays hidden until toggleActionButton finds at least one staged file.
        js.AppendFormat("       $('#{0}').hide();", div_upload_action_button.ClientID)
        js.AppendFormat("       $('#{0}').click(function(e){{", btn_uploadFiles.ClientID)
        js.AppendLine("             e.preventDefault();")
        js.AppendLine("             uploadFilesBatch();")
        js.AppendLine("         });")
        ' The plugin posts to fileUpload.ashx one file at a time (sequentialUploads). It expects
        ' JSON back, and accepts drops only on the drop-zone div.
        js.AppendFormat("   $('#{0}').fileupload({{", input_upload_file.ClientID)
        js.AppendFormat("       url: '{0}',", ResolveUrl("~/handlers/phone_params/fileUpload.ashx"))
        js.AppendLine("         dataType: 'json',")
        js.AppendLine("         replaceFileInput: true,")
        js.AppendLine("         sequentialUploads: true,")
        js.AppendFormat("       dropZone: $('#{0}'),", div_upload_dropzone.ClientID)
        js.AppendLine("         add: function (e, data) {")
        js.AppendLine("             var valid = true;")
        ' Builds a case-insensitive pattern of the form /^.+\.(txt|pdf|...)$/i from the extension
        ' array. "a.PDF" passes. ".pdf" fails because at least one character must come before the
        ' dot. "a.pdf.exe" fails because the match is anchored at the end.
        js.AppendFormat("           var regex = /^.+\.({0})$/i;", String.Join("|", pUploadAllowedExtensions))
        js.AppendLine("             var cnt = 0;")
        js.AppendLine("             $.each(data.files, function (index, file) {")
        ' The count limit counts the <p> entries already listed in div_upload_files, meaning files
        ' staged on the server and rendered by showUploadedFiles. Files in the current drop are
        ' not added to that count while this loop runs.
        js.AppendFormat("               if ($('#{0} p').length >= {1}) {{", div_upload_files.ClientID, pUploadMaxFilesCount)
        ' Checks run in order: count, then size, then extension. Only the first failing check
        ' reports a message for a file. The pt_upload_* texts are placed inside single-quoted
        ' script literals, so they must not contain an unescaped single quote.
        js.AppendFormat("                   $('<p/>').appendTo($('#{0}')).addClass('span_check span_check_error').text('{1}'.format({2}));", div_upload_result.ClientID, pt_upload_maxCount, pUploadMaxFilesCount)
        js.AppendLine("                     valid = false;")
        js.AppendLine("                 } else {")
        js.AppendFormat("                   if (file.size > {0}) {{", pUploadMaxFileSize)
        js.AppendFormat("                       $('<p/>').appendTo($('#{0}')).addClass('span_check span_check_error').text('{1}'.format(file.name, formatFileSize(file.size)));", div_upload_result.ClientID, pt_upload_maxSize)
        js.AppendLine("                         valid = false;")
        js.AppendLine("                     } else {")
        js.AppendLine("                         if (!regex.test(file.name)) {")
        js.AppendFormat("                           $('<p/>').appendTo($('#{0}')).addClass('span_check span_check_error').text('{1}'.format(file.name));", div_upload_result.ClientID, pt_upload_extension)
        js.AppendLine("                             valid = false;")
        js.AppendLine("                         }")
        js.AppendLine("                     }")
        js.AppendLine("                 }")
        ' The hidden field ends up holding the lastModified value of the last file in data.files,
        ' whether or not that file passed the checks.
        js.AppendFormat("               $('#{0}').val(file.lastModified);", hid_lastModified.ClientID)
        js.AppendLine("             });")
        ' A single invalid file blocks the submit of the whole add batch.
        js.AppendLine("             if (valid) data.submit();")
        js.AppendLine("         },")
        js.AppendLine("         progressall: function (e, data) {")
        ' Integer percent of all bytes sent. For example, 3 MB loaded of 12 MB total gives 25.
        js.AppendLine("             var progress = parseInt(data.loaded / data.total * 100, 10);")
        js.AppendFormat("           $('#{0} .div_upload_progress_bar').css({{ 'width':progress+'%', 'transition':'width 0.6s ease 0s' }});", div_upload_progress.ClientID)
        js.AppendLine("         },")
        js.AppendLine("         done: function (e, data) {")
        js.AppendLine("             var uploadDone = false;")
        ' The handler's JSON is treated as a list. Accepted entries show the name and size from
        ' UploadedFile, and rejected ones show Errors.ErrorTypeString.
        js.AppendLine("             $.each(data.result, function (index, file) {")
        js.AppendLine("                 if (file && file.FileAccepted) {")
        js.AppendFormat("                   $('<p/>').addClass('span_check span_check_ok').text(file.UploadedFile.FileName + ' (' + formatFileSize(file.UploadedFile.FileSize) + ')').appendTo($('#{0}'));", div_upload_result.ClientID)
        js.AppendLine("                 } else {")
        js.AppendFormat("                   $('<p/>').addClass('span_check span_check_error').text(file.Errors.ErrorTypeString).appendTo($('#{0}'));", div_upload_result.ClientID)
        js.AppendLine("                 }")
        js.AppendLine("             });")
        js.AppendLine("             removeUploadInfo();")

        ' The staged list is reloaded from the server after every upload, so the list reflects the
        ' server's state rather than what was dropped.
        js.AppendLine("             showUploadedFiles();")

        ' The progress bar is reset to zero 3 seconds after the upload finishes.
        js.AppendFormat("           window.setTimeout(function(){{ $('#{0} .div_upload_progress_bar').css({{ 'width':0, transition:'' }}) }}, 3000);", div_upload_progress.ClientID)
        js.AppendLine("         }")
        js.AppendLine("     });")
        js.AppendLine("});")


        ' Fades out result messages one by one. The first is removed after uploadinfo_timeout ms
        ' (1500), the next after 1600, and so on. The counter is global and never reset, so later
        ' uploads on the same page start from the higher value.
        js.AppendLine("function removeUploadInfo(){")
        js.AppendFormat("   $('#{0} p').each(function(){{", div_upload_result.ClientID)
        js.AppendLine("         var $item = $(this);")
        js.AppendLine("         window.setTimeout(function(){ $item.remove() }, uploadinfo_timeout);")
        js.AppendLine("         uploadinfo_timeout += 100;")
        js.AppendLine("     });")
        js.AppendLine("}")


        ' Clears and rebuilds the staged-file list from the getUploadedFiles handler. Each entry
        ' stores its GUID in data-guid, which uploadFilesBatch later uses to remove committed
        ' entries.
        js.AppendLine("function showUploadedFiles(){")
        Dim handler_getUploadedFiles As String = ResolveUrl("~/handlers/phone_params/getUploadedFiles.ashx")
        Dim success As New Text.StringBuilder
        ' This success snippet reads the handler response through a variable named data, as an
        ' array of objects with FileName, GUID and FileSize.
        success.AppendFormat("$('#{0}').empty();", div_upload_files.ClientID)
        success.Append("  for(i=0; i<data.length; i++) {")
        success.Append("      var fileName = data[i].FileName;")
        success.Append("      var fileGUID = data[i].GUID;")
        success.AppendFormat("$('<p/>').appendTo($('#{0}'))", div_upload_files.ClientID)
        success.Append("          .attr('data-guid', fileGUID)")
        success.Append("          .addClass('attachment')")
        success.Append("          .append($('<span/>').text(fileName + ' (' + formatFileSize(data[i].FileSize) + ')'))")
        ' The delete icon is the entry's last child. The hover handlers below show and hide it by
        ' picking children().last().
        success.Append("          .append($('<img/>')")
        success.AppendFormat("        .attr('src', '{0}')", ResolveUrl(Consts.URLs.Images.Icons.x16.delete))
        success.Append("              .css({ 'vertical-align':'middle', 'display':'none' })")
        success.Append("              .click(function(){")
        ' Removes the file on the server and drops its <p> at once, without waiting for the
        ' response. The button state is then refreshed by removeUploadedFile's final callback.
        success.Append("                  removeUploadedFile(fileGUID);")
        success.Append("                  $(this).parent().remove();")
        success.Append("              })")
        success.Append("          )")
        success.Append("          .hover(")
        success.Append("              function(){ $(this).children().last().show() },")
        success.Append("              function(){ $(this).children().last().hide() }")
        success.Append("          )")
        success.Append("  }")
        ' "toggleActionButton()" is passed as the last argument, so the action button follows the
        ' rebuilt list.
        js.Append(jQuery.jQueryAjax(handler_getUploadedFiles, 10, "", success.ToString(), "", "toggleActionButton()"))
        js.AppendLine("}")

        '*** removeUploadedFile
        js.AppendLine("function removeUploadedFile(fileGUID){")
        Dim handler_remove As String = ResolveUrl("~/handlers/phone_params/removeUploadedFile.ashx")
        ' Sends the GUID as the "guid" parameter; no success snippet is given.
        js.Append(jQuery.jQueryAjax(handler_remove, 10, "guid:fileGUID", "", "", "toggleActionButton()"))
        js.AppendLine("}")

        '*** toggleActionButton
        js.AppendLine("function toggleActionButton(){")
        ' The drop zone shrinks and the action button appears only while div_upload_files has at
        ' least one child entry.
        js.AppendFormat("   if($('#{0}').children().length > 0) {{", div_upload_files.ClientID)
        js.AppendFormat("       $('#{0}').addClass('smaller');", div_upload_dropzone.ClientID)
        js.AppendFormat("       $('#{0}').show();", div_upload_action_button.ClientID)
        js.AppendLine("     } else {")
        js.AppendFormat("       $('#{0}').removeClass('smaller');", div_upload_dropzone.ClientID)
        js.AppendFormat("       $('#{0}').hide();", div_upload_action_button.ClientID)
        js.AppendLine("     }")
        js.AppendLine("}")

        '*** uploadFilesBatch
        js.AppendLine("function uploadFilesBatch(){")
        Dim handler_uploadFilesBatch As String = ResolveUrl("~/handlers/phone_params/uploadFilesBatch.ashx")
        ' sid is JavaScript-string-encoded before being placed inside single quotes, so quotes or
        ' backslashes in the query value cannot break the generated literal.
        Dim i_params As String = String.Format("sid:'{0}'", HttpUtility.JavaScriptStringEncode(Request.QueryString("sid")))
        '---
        Dim i_success As New Text.StringBuilder
        With i_success
            .Append("   var filesToUploadCount = parseInt(data.FilesToUploadCount);")
            .Append("   var successfulyUploadedFileGUIDs = data.SuccessfulyUploadedFileGUIDs;")
            ' Every GUID the batch handler reports as uploaded has its staged entry removed.
            ' Entries that failed stay listed so they can be retried or deleted.
            .Append("   successfulyUploadedFileGUIDs.forEach(function(guid) {")
            .AppendFormat(" $('#{0} p').each(function(index) {{", div_upload_files.ClientID)
            .Append("           if ( $(this).attr('data-guid') == guid ) $(this).remove();")
            .Append("       });")
            .Append("   });")
            .Append("   if (successfulyUploadedFileGUIDs.length > 0) {")
            ' The dialog counts as success only when every staged file was uploaded. For example,
            ' 3 of 4 gives dialogBool false and type 0, while 4 of 4 gives true and type 1.
            .Append("       var dialogBool = (successfulyUploadedFileGUIDs.length === filesToUploadCount) ? true : false;")
            .Append("       var dialogMess = '<b>{0}</b>/<b>{1}</b> files uploaded successfully.'.format(successfulyUploadedFileGUIDs.length, filesToUploadCount);")
            .Append("       var strReplacedFiles = '';")
            .Append("       data.ReplacedFiles.forEach(function(item){")
            ' Replaced file names are HTML-escaped through jQuery's text().html() before being
            ' joined into the dialog markup.
            .Append("           strReplacedFiles += '<br>""<b>' + $('<div/>').text(item).html() + '</b>""';")
            .Append("       });")
            .Append("       if (strReplacedFiles.length > 0) {")
            .Append("           dialogMess += '<br><br>following files were replaced:' + strReplacedFiles;")
            .Append("       }")
            .Append("       akDialogShow(dialogMess, dialogBool, (dialogBool == true)?1:0);")
            .Append("       toggleActionButton();")
            .Append("       window.setTimeout(function(){")
            ' After one second the grid reloads through the Telerik client API, so the newly
            ' committed files appear without a postback.
            .AppendFormat("     $find('{0}').get_masterTableView().rebind();", rGrid.ClientID)
            .Append("       }, 1000);")
            .Append("   } else {")
            .Append("       akDialogShow('no files were uploaded!', false, 0);")
            .Append("   }")
        End With
        '---
        js.Append(jQuery.jQueryAjax(handler_uploadFilesBatch, 10, i_params, i_success.ToString, "", "toggleActionButton()"))
        js.AppendLine("}")

        ' The fixed key registers the block once per page. The final True makes ASP.NET add the
        ' script tags.
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "js_editor_phone_params_brandFiles", js.ToString, True)
    End Sub
    ''' <summary>
    ''' Classic single-file upload. Only the first posted file is handled.
    ''' </summary>
    Protected Sub btn_Upload_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_Upload.Click
        'check file parameters
        Dim uploadedFiles As HttpFileCollection = Request.Files
        If uploadedFiles.Count > 0 Then
            Dim filename As String = uploadedFiles(0).FileName
            Dim filesize As Integer = uploadedFiles(0).ContentLength
            ' Some browsers send the full client path; everything before the last backslash is
            ' cut, so "C:\docs\a.pdf" becomes "a.pdf".
            If filename.IndexOf("\") > -1 Then filename = filename.Substring(filename.LastIndexOf("\") + 1)

            ' The checks run in this order: an existing name is refused first, then a size over
            ' 10485760 bytes, then an empty name.
            If Queries2.Files.FileExists(Request.QueryString("sid"), filename) Then
                Dim sm As String = String.Format(_t_fileExists, filename)
                Notification.DialogBox.ShowDialogBox(sm, False, 0)
            ElseIf filesize > pUploadMaxFileSize Then
                Dim sm As String = String.Format(_t_fileTooBig, HelpersObnorelPublic.Common.GetFileSize(pUploadMaxFileSize, True))
                Notification.DialogBox.ShowDialogBox(sm, False, 0)
            ElseIf filename > "" Then
                ' ContentLength is passed as the byte count to read from the upload stream.
                Dim filebytes As Byte() = InOut.StreamToByteArray(uploadedFiles(0).InputStream, filesize)
                Dim filedate As New Date(1899, 12, 31)

                'save file
                If Queries2.Files.SaveFile(Request.QueryString("sid"), filename, filesize, filedate, filebytes, False, False) Then
                    Dim sm As String = String.Format(_t_filesUploaded, 1)
                    Notification.DialogBox.ShowDialogBox(sm, True, 1)
                End If

                ' The grid is rebound whenever a file with a name was processed, whether or not
                ' SaveFile returned True.
                rGrid.Rebind()
            End If
        End If
    End Sub
#End Region

#Region "Grid"
    ''' <summary>
    ''' Also calls InitPage, because this event fires before Page_Init and the column headers and
    ''' tooltips below need the loaded labels and _rightEdit.
    ''' </summary>
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        InitPage()

        'general settings
        HelpersObnorelTelerik.RadGrid.SetGeneralSettings(rGrid, True, "Default", 580, 320)
        HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()

        'columns settings
        HelpersObnorelTelerik.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        HelpersObnorelTelerik.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersObnorelTelerik.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersObnorelTelerik.RadGrid.ImgURLCancel = "ico16_cancel.png"

        ' The GUID column is kept but hidden (False). It backs DataKeyNames, which ItemCommand
        ' reads to find the row's file.
        _gridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_GUID, False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_FileName, True, "File&nbsp;name", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_FileSize, True, "Size", 0, HorizontalAlign.Right, HorizontalAlign.Right))
        _gridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_FileDate, True, "File&nbsp;date", 0, HorizontalAlign.Center, HorizontalAlign.Center))
        _gridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_CreatedDate, True, "Upload&nbsp;date", 0, HorizontalAlign.Center, HorizontalAlign.Center))

        _gridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_c_download, True, "", 1, GridButtonColumnType.ImageButton, _t_download, "", "ico16_download.png"))
        ' The delete button column is visible only with the edit right, which makes the
        ' hidden-column state depend on InitPage having already run.
        _gridCols.Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_c_Delete, _rightEdit, "", 1, GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))

        'render view
        HelpersObnorelTelerik.RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)

        ' Setting the data key to GUID lets ItemCommand read DataKeyValues by item index.
        With rGrid.MasterTableView
            .DataKeyNames = {_i_GUID}
            .CommandItemDisplay = GridCommandItemDisplay.None
            .ShowHeader = True
        End With
    End Sub
    Protected Sub rGrid_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' Lists the files of the scheme given by the "sid" query value each time the grid asks for
        ' data, including after Rebind.
        rGrid.DataSource = Queries2.Files.GetFiles(Request.QueryString("sid"), False)
    End Sub
    Protected Sub rGrid_ColumnCreated(sender As Object, e As GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        ' Applies the settings held in _gridCols to each column as it is created; it relies on the
        ' list filled in rGrid_Init.
        HelpersObnorelTelerik.RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns, True)
    End Sub
    Protected Sub rGrid_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemDataBound
        ' Only data rows are reformatted; header, footer and command items are left as they are.
        If TypeOf e.Item Is GridDataItem Then
            Dim dataItem As GridDataItem = e.Item
            ' The cell texts are converted implicitly using the current culture, so the raw values
            ' must be in a form that culture can parse.
            Dim fileSize As Double = dataItem(_i_FileSize).Text
            Dim fileDate As Date = dataItem(_i_FileDate).Text
            Dim created As Date = dataItem(_i_CreatedDate).Text

            ' The file name is HTML-encoded before display because the cell text is rendered as
            ' markup.
            dataItem(_i_FileName).Text = HttpUtility.HtmlEncode(dataItem(_i_FileName).Text)
            dataItem(_i_FileSize).Text = HelpersObnorelPublic.Common.GetFileSize(fileSize, True)
            dataItem(_i_FileDate).Text = Formatting.FormatDate(fileDate, , True, True, False, True)
            dataItem(_i_CreatedDate).Text = Formatting.FormatDate(created, , True, True, False, True)
        End If
    End Sub
    Protected Sub rGrid_ItemCommand(source As Object, e As GridCommandEventArgs) Handles rGrid.ItemCommand
        ' b becomes True only when a delete succeeds, and only then do the rebind and the
        ' "deleted" dialog happen.
        Dim b As Boolean = False
        Dim guid As String = ""
        ' Items without a data row have ItemIndex -1, so guid stays "" for them.
        If e.Item.ItemIndex > -1 Then guid = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_GUID)

        Select Case e.CommandName
            Case _c_Delete
                b = Queries2.Common.DELETE_FROM_TABLE("page_BrandFiles.rGrid_ItemCommand()", AutoprovConsts.dbTables.phone_params_brand_file, guid, _i_GUID)

            Case _c_download
                ' The download reads the file row by GUID and writes its FileBytes to the response
                ' under the stored file name. Nothing happens when no row is found.
                Dim dr As DataRow = Queries2.Files.GetFile(guid)

                If dr IsNot Nothing Then
                    Dim filename As String = dr(_i_FileName)
                    Dim filebytes As Byte() = dr("FileBytes")
                    HTTP.ResponseBYTE(filebytes, filename)
                End If
        End Select

        ' Rebinding reloads the grid through NeedDataSource, so the deleted row disappears before
        ' the confirmation dialog is shown.
        If b = True Then
            e.Item.OwnerTableView.Rebind()
            Notification.DialogBox.ShowDialogBox(_t_fileDeleted, True, 3)
        End If
    End Sub
#End Region

End Class
