<%@ Page AutoEventWireUp="false" Language="vb" MasterPageFile="~/editor/builder/mp_editor.master" CodeFile="GlobalIPRestrictions.aspx.vb" Inherits="editor_system_GlobalIPRestrictions" Title="" ValidateRequestMode="Disabled" %>

<asp:Content ID="Content1" runat="server" ContentPlaceHolderID="cph_01">
        <style type="text/css">
        .ip { display: inline-block; border: solid 1px silver; padding: 2px; margin: 0 2px; border-radius: 3px; }
        .number { color: silver; margin: 0 4px; }
        .remove { cursor: pointer; vertical-align: middle; }
        .hint { display:block; line-height:18px; color:firebrick; background:url(../../skins/default/images/ico16_play.png) no-repeat 2px 50%; padding:0 0 3px 24px; }
    </style>
    <asp:Label runat="server" ID="lbl_hint_01" CssClass="hint" />
    <asp:Label runat="server" ID="lbl_hint_02" CssClass="hint" />
    <asp:Label runat="server" ID="lbl_hint_03" CssClass="hint" />
    <br />
    <telerik:RadGrid runat="server" ID="rGrid" />
</asp:Content>
