<%@ Page Language="VB" MasterPageFile="~/editor/builder/mp_popup.master" AutoEventWireup="false" Title="Polling" %>
<%-- The polls of the scheme ?sid=: the compiled control ASP.editor_stats_statspolling_ascx (statsPolling.ascx). --%>
<%@ Register TagPrefix="stats" Namespace="ASP" Assembly="App" %>

<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" Runat="Server">
    <stats:editor_stats_statspolling_ascx ID="uc_polling" runat="server" />
</asp:Content>
