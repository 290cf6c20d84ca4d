<%@ Page Title="" Language="VB" MasterPageFile="~/editor/builder/mp_editor.master" AutoEventWireup="false" CodeBehind="licensePricing.aspx.vb" Inherits="editor_licensing_licensePricing" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" Runat="Server">

    <style>
        .div_licenseSchemes { display:inline-block; vertical-align:top; margin-right:24px; }
        .div_licenseSchemes table { border-collapse:collapse; }
        .div_licenseSchemes td { padding:4px 12px 4px 4px; border-bottom:solid 1px #ddd; cursor:pointer; }
        .div_licenseSchemes tr:hover, .div_licenseSchemes tr.selected { background:#dde6f0; }
        .div_licensePricing { display:none; vertical-align:top; }
    </style>

    <asp:HiddenField ID="hid_schemeGUID" runat="server" />
    <asp:HiddenField ID="hid_customerGUID" runat="server" />
    <asp:Button ID="btn_dummy" runat="server" style="display:none" />

    <div id="div_licenseSchemes" runat="server" class="div_licenseSchemes"></div>
    <div id="div_licensePricing" runat="server" class="div_licensePricing">
        <telerik:RadGrid ID="rGrid" runat="server" />
    </div>

    <%-- A chosen pair's grid comes back with the postback: show it again and mark its row. --%>
    <script type="text/javascript">
        $(function () {
            var c = $('#<%= hid_customerGUID.ClientID %>').val(), s = $('#<%= hid_schemeGUID.ClientID %>').val();
            if (s == '') return;
            $('#<%= div_licensePricing.ClientID %>').show();
            $('#<%= div_licenseSchemes.ClientID %> > table tr[customerGUID="' + c + '"][schemeGUID="' + s + '"]').addClass('selected');
        });
    </script>

</asp:Content>
