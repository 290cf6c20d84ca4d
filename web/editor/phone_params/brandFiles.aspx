<%@ Page Language="VB" MasterPageFile="~/editor/builder/mp_popup.master" AutoEventWireup="false" debug="true" CodeBehind="brandFiles.aspx.vb" Inherits="editor_phone_params_brandFiles" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>

<asp:Content ID="Content1" runat="server" ContentPlaceHolderID="cph_01">
	
<asp:HiddenField id="hid_SchemeGUID" runat="server" />
<asp:HiddenField id="hid_lastModified" runat="server" />

<style>
	.div_support_ticket_upload { margin:0 8px; }
	.div_support_ticket_upload .div_upload_progress { width:100%; background-color:ghostwhite; border-radius:4px; box-shadow:0 1px 2px rgba(0, 0, 0, 0.1) inset; height:20px; margin-bottom:8px; overflow:hidden; }
	.div_support_ticket_upload .div_upload_progress .div_upload_progress_bar { width:0; background-color:springgreen; border-radius:4px; box-shadow:0 -1px 0 rgba(0, 0, 0, 0.15) inset; height:20px; }
	.div_support_ticket_upload .div_upload_dropzone { display:inline-block; background:silver url(../../skins/default/images/ico64_attachment.png) no-repeat 4px 0px; border:dashed 2px gray; color:white; width:100%; height:90px; margin:0; }
	/*.div_support_ticket_upload .div_upload_dropzone.in { height:92px; line-height:92px; }*/
	.div_support_ticket_upload .div_upload_dropzone > span { display:inline-block; padding-left:78px; }
	.div_support_ticket_upload .div_upload_dropzone.hover { background-color:lightseagreen; border-color:seagreen; }
	.div_support_ticket_upload .div_upload_dropzone.smaller { width:calc(100% - 56px); }
	.div_support_ticket_upload .div_upload_dropzone.fade { -webkit-transition:all 0.3s ease-out; -moz-transition:all 0.3s ease-out; -ms-transition:all 0.3s ease-out; -o-transition:all 0.3s ease-out; transition:all 0.3s ease-out; opacity:1; }
	.div_support_ticket_upload .div_upload_action_button { display:inline-block; vertical-align:top; }
	.div_support_ticket_upload .div_upload_files .attachment { margin-left:10px; padding:4px 4px 4px 28px !important; line-height:14px; font-size:100% !important; background-repeat:no-repeat; background-position:0px 50%; background-image:url(../../skins/default/images/ico24_attachment_2.png); }
    .div_support_ticket_upload .div_upload_files .attachment_img { background-image: url(../../skins/default/images/ico24_img.png); }
	.div_support_ticket_upload .div_upload_files .attachment_pdf { background-image:url(../../skins/default/images/ico24_pdf.png); }
</style>

<table cellspacing="0" cellpadding="0" class="holderContent">
	<tr id="tr_upload" runat="server">
		<td>
	        <table cellpadding="3" cellspacing="0">
	            <tr>
                    <td><input type="file" id="upl_file" runat="server" class="tBox" size="40" /></td>
                    <td style="padding-left:20px;"><asp:ImageButton id="btn_Upload" runat="server" /></td>
                </tr>
	        </table>
	    </td>
	</tr>
	<tr>
		<td>
			<div id="div_support_ticket_upload" runat="server" class="div_support_ticket_upload">
				<div style="margin:8px 0"><asp:Label id="lbl_upload" runat="server" /></div>
				<input id="input_upload_file" runat="server" type="file" name="file" multiple="multiple" style="display:none" />
				<div class="div_upload_action_zone">
					<div id="div_upload_dropzone" runat="server" class="div_upload_dropzone">
						<span id="span_upload_dropzone" runat="server"></span>
					</div>
					<div id="div_upload_action_button" runat="server" class="div_upload_action_button">
						<asp:ImageButton id="btn_uploadFiles" runat="server" />
					</div>
				</div>
				<div id="div_upload_progress" runat="server" class="div_upload_progress"><div class="div_upload_progress_bar div_upload_progress_bar_success"></div></div>
				<div id="div_upload_result" runat="server" class="div_upload_result" />
				<div id="div_upload_files" runat="server" class="div_upload_files" />
			</div>
		</td>
	</tr>
	<tr>
		<td class="gridHolder"><Telerik:RadGrid id="rGrid" runat="server" /></td>
	</tr>
</table>

</asp:Content>
