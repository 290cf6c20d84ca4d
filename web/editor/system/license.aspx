<%@ Page Language="VB" AutoEventWireup="false" MasterPageFile="~/editor/builder/mp_editor.master" CodeBehind="license.aspx.vb" Inherits="editor_system_license" Title="" %>

<asp:Content ID="Content1" runat="server" ContentPlaceHolderID="cph_01">
    <div class="div_holder">
        <asp:ImageButton ID="btn_downloadLicense" runat="server" style="float:right" />
        <asp:Label ID="lbl_licenseInfo" runat="server" />
    </div>
    <div class="div_holder">
        <table id="tbl_upload" runat="server" cellpadding="0" cellspacing="0">
            <tr><td><asp:Label ID="lbl_Upload" runat="server" /></td></tr>
            <tr><td><asp:FileUpload ID="upl_Upload" runat="server" /> <asp:Button ID="btn_Load" runat="server" /></td></tr>
        </table>
    </div>
</asp:Content>
