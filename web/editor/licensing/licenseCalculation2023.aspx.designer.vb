Option Strict On
Option Explicit On


Partial Public Class editor_licensing_licenseCalculation2023

    '''<summary>
    '''btn_get_cisco_lite control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_get_cisco_lite As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btn_get_cisco_basic control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_get_cisco_basic As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btn_get_cisco_trial control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_get_cisco_trial As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''tbl_pdfResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbl_pdfResults As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''div_results control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_results As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''div_licenseCalculation_console control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_licenseCalculation_console As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
