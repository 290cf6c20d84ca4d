Option Strict On
Option Explicit On


Partial Public Class editor_phone_params_schemes

    '''<summary>
    '''hid_schemeGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_schemeGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_AlphaIndex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_AlphaIndex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_AgentGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_AgentGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_ExportSchemeGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_ExportSchemeGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''___btn_Brands control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ___btn_Brands As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''td_brands control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_brands As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''dd_Agents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dd_Agents As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''td_agents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_agents As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''lbl_FilterBrandId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_FilterBrandId As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dd_FilterBrandId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dd_FilterBrandId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_FilterAgents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_FilterAgents As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dd_FilterAgents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dd_FilterAgents As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''div_FilterAgents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_FilterAgents As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_FilterDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_FilterDescription As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tbox_FilterDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbox_FilterDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_FilterSchemeGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_FilterSchemeGUID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tbox_FilterSchemeGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbox_FilterSchemeGUID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_FilterSkipLicenseDateCheck control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_FilterSkipLicenseDateCheck As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cbox_FilterSkipLicenseDateCheck control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbox_FilterSkipLicenseDateCheck As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''div_filterSkipLicenseDateCheck control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_filterSkipLicenseDateCheck As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_FilterDeleted control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_FilterDeleted As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cbox_FilterDeleted control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbox_FilterDeleted As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''div_filterDeleted control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_filterDeleted As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btn_FilterSet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_FilterSet As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btn_FilterClear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_FilterClear As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btn_Brands control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_Brands As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''div_Brands control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_Brands As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''div_filter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_filter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''div_stats control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_stats As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''alphaIndex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents alphaIndex As Global.ASP.editor_builder_alphaindex_ascx

    '''<summary>
    '''rGrid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rGrid As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''td_DuplicateSchemeDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_DuplicateSchemeDesc As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''rad_DuplicateScheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rad_DuplicateScheme As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''btn_DuplicateScheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_DuplicateScheme As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''tbl_DuplicateScheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbl_DuplicateScheme As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
