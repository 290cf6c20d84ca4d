' Builds the server-side control tree for the statsPolling user control when the framework
' initializes it. FrameworkInitialize runs the base setup and then BuildControlTree, which creates
' each server control through its own BuildControl_ function and interleaves it with literal
' markup. Each of those functions stores the new control in the field of the same name, so the
' control is reachable through that field once initialization ends. The markup emits two Kendo
' dataviz stylesheet links, two hidden fields, a fixed-size div, and a wrapper div whose three
' inner divs hold the labels and radio list, a grid div, and an export button.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP

    Public Class editor_stats_statspolling_ascx
        Inherits Global.editor_stats_statsPolling

        ''' <summary>
        ''' Shared across all instances; the constructor sets it on the first construction, and
        ''' nothing else in this class reads it.
        ''' </summary>
        Private Shared pInitialized As Boolean

        Public Sub New()
            ' Ties each instance to its .ascx path. The stylesheet hrefs in BuildControlTree are
            ' plain literals, so the browser resolves them against the requesting page's URL, not
            ' against this path.
            Me.AppRelativeVirtualPath = "~/editor/stats/statsPolling.ascx"
            If Not pInitialized Then
                pInitialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False stops the framework from wiring handlers such as Page_Load by method
        ''' name, so handlers for this control must be attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildControl_hid_schemeGUID() As HiddenField
            Dim ctl As New HiddenField()
            ' The field is assigned before the ID is set and before the control enters the tree,
            ' so it is never left unset once the tree exists.
            hid_schemeGUID = ctl
            ctl.ID = "hid_schemeGUID"
            Return ctl
        End Function

        Private Function BuildControl_hid_period() As HiddenField
            Dim ctl As New HiddenField()
            hid_period = ctl
            ctl.ID = "hid_period"
            Return ctl
        End Function

        Private Function BuildControl_div_stats() As HtmlGenericControl
            Dim ctl As New HtmlGenericControl("div")
            div_stats = ctl
            ctl.ID = "div_stats"
            ' Sets the style through IAttributeAccessor, so it renders as an inline style
            ' attribute; the fixed 400px height keeps the div sized even while it is empty.
            CType(ctl, IAttributeAccessor).SetAttribute("style", "width:90%; height:400px; margin:0 auto;")
            Return ctl
        End Function

        Private Function BuildControl_lbl_maxLicenses() As Label
            Dim ctl As New Label()
            lbl_maxLicenses = ctl
            ' The page's style sheet theme skin is applied first, so any property assigned after
            ' this call overrides the skin value.
            ctl.ApplyStyleSheetSkin(Me.Page)
            ctl.ID = "lbl_maxLicenses"
            Return ctl
        End Function

        Private Function BuildControl_val_maxLicenses() As Label
            Dim ctl As New Label()
            val_maxLicenses = ctl
            ctl.ApplyStyleSheetSkin(Me.Page)
            ctl.ID = "val_maxLicenses"
            Return ctl
        End Function

        Private Function BuildControl_lbl_period() As Label
            Dim ctl As New Label()
            lbl_period = ctl
            ctl.ApplyStyleSheetSkin(Me.Page)
            ctl.ID = "lbl_period"
            Return ctl
        End Function

        Private Function BuildControl_rad_period() As RadioButtonList
            Dim ctl As New RadioButtonList()
            rad_period = ctl
            ctl.ApplyStyleSheetSkin(Me.Page)
            ctl.ID = "rad_period"
            Return ctl
        End Function

        Private Function BuildControl_div_grid() As HtmlGenericControl
            Dim ctl As New HtmlGenericControl("div")
            div_grid = ctl
            ctl.ID = "div_grid"
            Return ctl
        End Function

        Private Function BuildControl_btn_export() As ImageButton
            Dim ctl As New ImageButton()
            btn_export = ctl
            ctl.ApplyStyleSheetSkin(Me.Page)
            ctl.ID = "btn_export"
            Return ctl
        End Function

        ''' <summary>
        ''' The order of the AddParsedSubObject calls is the render order. The literal fragments
        ''' open and close divs around the controls, so moving or dropping one call breaks the HTML
        ''' nesting.
        ''' </summary>
        Private Sub BuildControlTree(ByVal ctrl As editor_stats_statspolling_ascx)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<link href=""../../skins/kendo/kendo.dataviz.min.css"" rel=""stylesheet"" />" & vbCrLf & "<link href=""../../skins/kendo/kendo.dataviz.default.min.css"" rel=""stylesheet"" />" & vbCrLf & vbCrLf))
            parser.AddParsedSubObject(BuildControl_hid_schemeGUID())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(BuildControl_hid_period())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(BuildControl_div_stats())
            ' This literal opens the outer wrapper and its first inner div; lbl_maxLicenses,
            ' val_maxLicenses, lbl_period and rad_period render inside it before the literal on
            ' the next block closes it.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<div>" & vbCrLf & "    <div>" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildControl_lbl_maxLicenses())
            parser.AddParsedSubObject(BuildControl_val_maxLicenses())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <br />" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildControl_lbl_period())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildControl_rad_period())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    <div>" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildControl_div_grid())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    <div>" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildControl_btn_export())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "</div>"))
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            ' The base initialization runs first, and the tree is built afterwards, so every child
            ' control exists before the Init events of the children fire.
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
        End Sub

    End Class

End Namespace
