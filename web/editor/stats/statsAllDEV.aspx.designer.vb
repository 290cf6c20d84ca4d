Partial Public Class editor_stats_statsAllDEV

    '''<summary>
    '''rGrid control.
    '''</summary>
    Protected WithEvents rGrid As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''div_grid control.
    '''</summary>
    Protected WithEvents div_grid As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btn_close control.
    '''</summary>
    Protected WithEvents btn_close As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''div_close control.
    '''</summary>
    Protected WithEvents div_close As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btn_toggleGrid control.
    '''</summary>
    Protected WithEvents btn_toggleGrid As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cbox_series_stack control.
    '''</summary>
    Protected WithEvents cbox_series_stack As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''dd_series_type control.
    '''</summary>
    Protected WithEvents dd_series_type As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''div_options control.
    '''</summary>
    Protected WithEvents div_options As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''div_chart control.
    '''</summary>
    Protected WithEvents div_chart As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
