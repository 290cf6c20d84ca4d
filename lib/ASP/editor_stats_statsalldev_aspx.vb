Namespace ASP
    ''' <summary>
    ''' Page class whose base type editor_stats_statsAllDEV holds the control fields and page logic;
    ''' this class builds the control tree from the markup, registers the page's file dependencies
    ''' and sets per-request options.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_stats_statsalldev_aspx
        Inherits Global.editor_stats_statsAllDEV

        ' The controls are the fields of editor_stats_statsAllDEV (its designer file), which the builders below fill.

        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the wrapped dependency list that the constructor builds once and that each
        ''' instance passes to AddWrappedFileDependencies in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object
        ''' <summary>
        ''' Resolved once, when the class is first used; it stays Nothing if the trace helper type
        ''' can't be loaded, and then every trace call below does nothing.
        ''' </summary>
        Private Shared __PageInspector_SetTraceDataMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/stats/statsAllDEV.aspx"
            ' Only a construction that finds the flag still False builds the dependency list;
            ' later instances reuse the shared value.
            If Not __initialized Then
                ' A Visual Basic array is declared by upper bound, so this one holds four entries,
                ' indexes 0 through 3, one for each file whose change affects the compiled page.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/stats/statsAllDEV.aspx"
                dependencies(1) = "~/editor/builder/mp_popup.master"
                dependencies(2) = "~/editor/builder/mp_popup.master.vb"
                dependencies(3) = "~/editor/stats/statsAllDEV.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30,000,000 is about 347 days (30,000,000 / 86,400);
            ' it is set on every instance, not only the first.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means handlers such as Page_Load are not bound by name, so the base
        ''' class has to attach its own handlers.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As System.Web.UI.LiteralControl
            ' These rules hide div_grid and div_close with display:none and place both 10 and 0
            ' pixels from the top-left corner; div_close has z-index 301, so it draws above the
            ' grid's 300.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "    <style>" & vbCrLf & "        .div_table { display:table; width:100%; }" & vbCrLf & "        .div_table_cell { display:table-cell; vertical-align:top; }" & vbCrLf & "        .div_grid { display:none; position:absolute; top:10px; left:10px; z-index:300; }" & vbCrLf & "        .div_close { display:none; position:absolute; top:0px; left:0px; z-index:301; width:32px; height:32px; }" & vbCrLf & "    </style>" & vbCrLf & "    ")
            literal.TemplateControl = Me
            ' Each builder reports its new control to the trace helper; the call does nothing when
            ' no helper method was found.
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 251, 357, True})
            Return literal
        End Function

        Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As System.Reflection.MethodInfo
            ' With False for throwOnError, GetType returns Nothing instead of throwing when the
            ' assembly is absent, so the page still runs without it; the second False keeps the
            ' type-name lookup case-sensitive.
            Dim helperType As System.Type = System.Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperType IsNot Nothing Then
                ' GetMethod returns Nothing when the type has no public method of that name, and
                ' callers treat that the same as a missing type.
                Return helperType.GetMethod(helperName)
            Else
                Return Nothing
            End If
        End Function

        Private Sub __PageInspector_SetTraceData(ByVal parameters As Object())
            If __PageInspector_SetTraceDataMethod IsNot Nothing Then
                ' The helper is a shared method, so it is invoked with no target, and the array's
                ' elements become its arguments.
                __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrGrid() As Telerik.Web.UI.RadGrid
            Dim grid As New Telerik.Web.UI.RadGrid()
            ' The base-class field is set before the control is configured and placed, so the
            ' page's own code sees the same instance that goes into the tree.
            rGrid = grid
            ' Applies any stylesheet-theme skin first, so the ID and any later property values are
            ' set on top of the skin.
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "rGrid"
            Me.__PageInspector_SetTraceData(New Object() {grid, Nothing, 659, 45, False})
            Return grid
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_grid() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_grid = div
            div.TemplateControl = Me
            ' Writing class through IAttributeAccessor puts it straight into the rendered
            ' attributes, which ties this div to the hidden, absolutely positioned .div_grid rule.
            CType(div, System.Web.UI.IAttributeAccessor).SetAttribute("class", "div_grid")
            div.ID = "div_grid"
            ' The grid is this div's only child, so showing or hiding div_grid also shows or hides
            ' rGrid.
            Dim grid As Telerik.Web.UI.RadGrid = __BuildControlrGrid()
            Dim parser As System.Web.UI.IParserAccessor = div
            parser.AddParsedSubObject(grid)
            Me.__PageInspector_SetTraceData(New Object() {div, Nothing, 608, 102, False})
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As System.Web.UI.LiteralControl
            ' Whitespace kept from the markup between the grid overlay and the close overlay.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "    ")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 710, 6, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_close() As System.Web.UI.WebControls.Image
            Dim image As New System.Web.UI.WebControls.Image()
            btn_close = image
            image.ApplyStyleSheetSkin(Me)
            image.ID = "btn_close"
            Me.__PageInspector_SetTraceData(New Object() {image, Nothing, 769, 43, False})
            Return image
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_close() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_close = div
            div.TemplateControl = Me
            CType(div, System.Web.UI.IAttributeAccessor).SetAttribute("class", "div_close")
            div.ID = "div_close"
            ' The close image is the only child of div_close, which the style rules size to 32 by
            ' 32 pixels.
            Dim image As System.Web.UI.WebControls.Image = __BuildControlbtn_close()
            Dim parser As System.Web.UI.IParserAccessor = div
            parser.AddParsedSubObject(image)
            Me.__PageInspector_SetTraceData(New Object() {div, Nothing, 716, 102, False})
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As System.Web.UI.LiteralControl
            ' Opens the two-column layout: the first cell holds the toggle image and the options,
            ' and __control9 and __control10 write the closing tags.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "    <div class=""div_table"">" & vbCrLf & "        <div class=""div_table_cell"">" & vbCrLf & "            ")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 818, 81, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_toggleGrid() As System.Web.UI.WebControls.Image
            Dim image As New System.Web.UI.WebControls.Image()
            btn_toggleGrid = image
            image.TemplateControl = Me
            image.ApplyStyleSheetSkin(Me)
            image.ID = "btn_toggleGrid"
            Me.__PageInspector_SetTraceData(New Object() {image, Nothing, 899, 48, False})
            Return image
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As System.Web.UI.LiteralControl
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "            ")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 947, 14, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As System.Web.UI.LiteralControl
            ' Opens an inner div that __control7 closes after the check box, so the check box and
            ' the dropdown each get their own block.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "                <div>")
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 998, 23, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlcbox_series_stack() As System.Web.UI.WebControls.CheckBox
            Dim checkBox As New System.Web.UI.WebControls.CheckBox()
            cbox_series_stack = checkBox
            checkBox.ApplyStyleSheetSkin(Me)
            checkBox.ID = "cbox_series_stack"
            Me.__PageInspector_SetTraceData(New Object() {checkBox, Nothing, 1021, 54, False})
            Return checkBox
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As System.Web.UI.LiteralControl
            ' Closes the check box's block and opens the dropdown's, so it has to stay between
            ' those two controls.
            Dim literal As New System.Web.UI.LiteralControl("</div>" & vbCrLf & "                <div>")
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1075, 29, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldd_series_type() As System.Web.UI.WebControls.DropDownList
            Dim dropDown As New System.Web.UI.WebControls.DropDownList()
            dd_series_type = dropDown
            dropDown.ApplyStyleSheetSkin(Me)
            dropDown.ID = "dd_series_type"
            Me.__PageInspector_SetTraceData(New Object() {dropDown, Nothing, 1104, 55, False})
            Return dropDown
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As System.Web.UI.LiteralControl
            ' Closes the dropdown's block that __control7 opened.
            Dim literal As New System.Web.UI.LiteralControl("</div>" & vbCrLf & "            ")
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1159, 20, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_options() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_options = div
            div.TemplateControl = Me
            div.ID = "div_options"
            Dim openLiteral As System.Web.UI.LiteralControl = __BuildControl__control6()
            Dim stackCheckBox As System.Web.UI.WebControls.CheckBox
            Dim middleLiteral As System.Web.UI.LiteralControl
            Dim typeDropDown As System.Web.UI.WebControls.DropDownList
            Dim closeLiteral As System.Web.UI.LiteralControl
            ' Children are added in markup order (opening literal, check box, literal, dropdown,
            ' closing literal); reordering these calls changes the HTML and can unbalance the
            ' inner div tags.
            Dim parser As System.Web.UI.IParserAccessor = div
            parser.AddParsedSubObject(openLiteral)
            stackCheckBox = __BuildControlcbox_series_stack()
            parser.AddParsedSubObject(stackCheckBox)
            middleLiteral = __BuildControl__control7()
            parser.AddParsedSubObject(middleLiteral)
            typeDropDown = __BuildControldd_series_type()
            parser.AddParsedSubObject(typeDropDown)
            closeLiteral = __BuildControl__control8()
            parser.AddParsedSubObject(closeLiteral)
            Me.__PageInspector_SetTraceData(New Object() {div, Nothing, 961, 224, False})
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As System.Web.UI.LiteralControl
            ' Ends the first table cell and opens the second, which holds only the chart div.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "        </div>" & vbCrLf & "        <div class=""div_table_cell"">")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1185, 54, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_chart() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_chart = div
            div.TemplateControl = Me
            div.ID = "div_chart"
            ' The div has no children here, so the fixed 800-pixel height and full width give the
            ' chart area its size.
            CType(div, System.Web.UI.IAttributeAccessor).SetAttribute("style", "width:100%; height:800px; margin:0 auto;")
            Me.__PageInspector_SetTraceData(New Object() {div, Nothing, 1239, 86, False})
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As System.Web.UI.LiteralControl
            ' Closes the second cell and the outer div_table opened by __control4.
            Dim literal As New System.Web.UI.LiteralControl("</div>" & vbCrLf & "    </div>" & vbCrLf)
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1325, 20, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As System.Web.UI.Control)
            ' Runs when the master page instantiates the cph_01 template, with __ctrl as the
            ' placeholder; children go in document order: style, grid overlay, close overlay,
            ' table opening, toggle image, options, cell break, chart, closing tags.
            Dim styleLiteral As System.Web.UI.LiteralControl = __BuildControl__control2()
            Dim chartDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim endLiteral As System.Web.UI.LiteralControl
            Dim gridDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim gridLiteral As System.Web.UI.LiteralControl
            Dim closeDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim tableLiteral As System.Web.UI.LiteralControl
            Dim toggleImage As System.Web.UI.WebControls.Image
            Dim toggleLiteral As System.Web.UI.LiteralControl
            Dim optionsDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim cellLiteral As System.Web.UI.LiteralControl
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(styleLiteral)
            gridDiv = __BuildControldiv_grid()
            parser.AddParsedSubObject(gridDiv)
            gridLiteral = __BuildControl__control3()
            parser.AddParsedSubObject(gridLiteral)
            closeDiv = __BuildControldiv_close()
            parser.AddParsedSubObject(closeDiv)
            tableLiteral = __BuildControl__control4()
            parser.AddParsedSubObject(tableLiteral)
            toggleImage = __BuildControlbtn_toggleGrid()
            parser.AddParsedSubObject(toggleImage)
            toggleLiteral = __BuildControl__control5()
            parser.AddParsedSubObject(toggleLiteral)
            optionsDiv = __BuildControldiv_options()
            parser.AddParsedSubObject(optionsDiv)
            cellLiteral = __BuildControl__control9()
            parser.AddParsedSubObject(cellLiteral)
            chartDiv = __BuildControldiv_chart()
            parser.AddParsedSubObject(chartDiv)
            endLiteral = __BuildControl__control10()
            parser.AddParsedSubObject(endLiteral)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_stats_statsalldev_aspx)
            __ctrl.Title = ""
            ' The master page has to be chosen by the end of PreInit; setting it here, during
            ' FrameworkInitialize, comes earlier than that.
            __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
            ' Culture setup runs before the content template is registered and before any controls
            ' are built.
            Me.InitializeCulture()
            ' Registers __BuildControlContent1 under cph_01; the master page matches it to the
            ' placeholder with that ID and calls it later, not now.
            Me.AddContentTemplate("cph_01", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControlContent1)))
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            ' Only whitespace goes directly on the page, because a page with a master page renders
            ' through its content templates.
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' Base initialization runs first, then the tree is built, then the shared dependency
            ' list from the constructor is attached.
            MyBase.FrameworkInitialize()
            __BuildControlTree(Me)
            ' Registers the four files, so a change to any of them makes the framework recompile
            ' the page.
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' A fixed value that the framework uses for view state checks, so it has to be the
            ' same for every instance of this page type.
            Return 1937135366
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Passes the request unchanged to the base page's processing.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
