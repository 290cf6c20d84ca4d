<%@ Page Language="VB" MasterPageFile="~/editor/builder/mp_popup.master" AutoEventWireup="false" CodeBehind="statsDEV.aspx.vb" Inherits="editor_stats_statsDEV" Title="" ValidateRequest="false" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>

<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" Runat="Server">
    <style>
        .div_table { display:table; width:100%; }
        .div_table_cell { display:table-cell; vertical-align:top; }
    </style>
    <asp:HiddenField ID="hid_schemeGUID" runat="server" />
    <div class="div_table">
        <div class="div_table_cell"><telerik:RadGrid ID="rGrid" runat="Server" /></div>
        <div class="div_table_cell"><div id="div_chart" runat="server" style="width:97%; height:600px; margin:0 auto;" /></div>
    </div>
</asp:Content>
