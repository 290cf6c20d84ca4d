<%@ Control Language="VB" AutoEventWireup="false" CodeBehind="GlobalIPRestriction.ascx.vb" Inherits="editor_system_GlobalIPRestriction" %>
<asp:HiddenField ID="hid_ipAddresses" runat="server" />
<table cellpadding="4" cellspacing="0">
    <tr>
        <td><asp:Label ID="lit_Description" runat="server" /></td>
        <td><asp:TextBox ID="tbox_Description" runat="server" /></td>
    </tr>
    <tr>
        <td><asp:Label ID="lit_ipAddresses" runat="server" /></td>
        <td>
            <div id="div_ipAddresses" runat="server"></div>
            <asp:Image ID="img_add_ipAddress" runat="server" style="cursor:pointer" />
            <div id="div_add_ipAddress" runat="server" style="display:none">
                <asp:TextBox ID="tbox_ipAddress" runat="server" />
                <asp:Image ID="btn_add_ipAddress" runat="server" style="cursor:pointer" />
                <asp:Image ID="btn_cancelAdd_ipAddress" runat="server" style="cursor:pointer" />
            </div>
        </td>
    </tr>
    <tr>
        <td colspan="2"><asp:Button ID="btn_save" runat="server" /> <asp:Button ID="btn_cancel" runat="server" /></td>
    </tr>
</table>
