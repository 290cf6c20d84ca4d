<%@ Page Title="" Language="VB" MasterPageFile="~/editor/builder/mp_editor.master" AutoEventWireup="false" CodeBehind="licenseCalculation2023.aspx.vb" Inherits="editor_licensing_licenseCalculation2023" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" Runat="Server">

    <style>
        .div_wrapper > div { display:inline-block; }
        .tbl_header {  }
        .div_right { float:right; }

        .tbl_header {border-collapse:collapse;}
        .tbl_header td {white-space:nowrap; padding-right:16px;}
        .tbl_PdfResults {margin-top:24px; border-collapse:collapse; font: bold 12px tahoma}
        .tbl_PdfResults td .div_month { border:solid 1px gray; width:64px; padding:8px; margin:0px; position:relative; }
        .tbl_PdfResults td .div_month:hover { background:silver; }
        .tbl_PdfResults td .div_month a { width:64px; height:100%; }
    </style>

    <div class="div_wrapper">
        <div>
            <table>
                <tr>
                    <td>&nbsp;</td>
                </tr>
                <tr>
                    <td class="td_right"><asp:Button ID="btn_get_cisco_lite" Text="Abrechnung CISCO LITE" runat="server" /></td>
                    <td class="td_right"><asp:Button ID="btn_get_cisco_basic" Text="Abrechnung CISCO BASIC" runat="server" /></td>
                    <td class="td_right"><asp:Button ID="btn_get_cisco_trial" Text="Abrechnung CISCO TRIAL" runat="server" /></td>
                </tr>
            </table>
        </div>
    </div>


    
    <div id="div_results" runat="server" style="width:120px; height:120px;">
        <asp:Table ID="tbl_pdfResults" runat="server" EnableViewState="True"></asp:Table>
    </div>

    <div id="div_licenseCalculation_console" runat="server" class="div_licenseCalculation_console"></div>

</asp:Content>
