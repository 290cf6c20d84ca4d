Option Strict On
Option Explicit On


Partial Public Class editor_stats_statsPolling

    '''<summary>
    '''hid_schemeGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_schemeGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_period control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_period As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''div_stats control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_stats As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_maxLicenses control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_maxLicenses As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''val_maxLicenses control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents val_maxLicenses As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_period control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_period As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rad_period control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rad_period As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''div_grid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_grid As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btn_export control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_export As Global.System.Web.UI.WebControls.ImageButton
End Class
