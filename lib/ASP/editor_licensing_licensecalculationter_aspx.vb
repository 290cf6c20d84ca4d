' Builds the control tree for a licensing page: the page uses the mp_editor master and fills its
' cph_01 placeholder with a header table holding two RadComboBoxes and two buttons, then a results
' div containing a table, and an empty console div. FrameworkInitialize calls __BuildControlTree,
' which sets the master file and registers __BuildControlContent1 as the content template. When
' that template runs, it calls each builder in a fixed order and appends the result to the
' container. The order matters because the literal fragments open HTML tags that later fragments
' close. All instances share the dependency list, computed once, and the reflected trace helper,
' which every builder calls with the control it has just built.
Imports Telerik.Web.UI

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_licensing_licensecalculationter_aspx
        Inherits Global.editor_licensing_licenseCalculationTER

        ''' <summary>
        ''' Shared by all instances of the page; once True, later constructors skip rebuilding the
        ''' dependency list.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Filled by the first constructor and handed to AddWrappedFileDependencies in every
        ''' FrameworkInitialize call.
        ''' </summary>
        Private Shared __fileDependencies As Object
        ''' <summary>
        ''' Resolved once when the type initializes; it stays Nothing when the tracing assembly or
        ''' its SetTraceData method is not found, and every trace call then does nothing.
        ''' </summary>
        Private Shared __PageInspector_SetTraceDataMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/licensing/licenseCalculationTER.aspx"
            If Not __initialized Then
                ' In VB, dependencies(3) declares four slots, indexes 0 to 3, which the next four
                ' lines fill: the page markup, the master page, and the two code files.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/licensing/licenseCalculationTER.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/licensing/licenseCalculationTER.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30,000,000 allows a request to run for about 347
            ' days.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means handlers such as Page_Load are not bound automatically by their
        ''' names, so any page event handling must be wired explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As System.Web.UI.LiteralControl
            ' The header fragment holds the style block, the wrapper div and the table's label
            ' row, and it ends inside an open td; the customers combo fills that cell and
            ' __control3 closes it.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & vbCrLf &
                "    <style>" & vbCrLf &
                "        .div_wrapper > div { display:inline-block; }" & vbCrLf &
                "        .tbl_header {  }" & vbCrLf &
                "        .div_right { float:right; }" & vbCrLf &
                "    </style>" & vbCrLf & vbCrLf &
                "    <div class=""div_wrapper"">" & vbCrLf &
                "        <div>" & vbCrLf &
                "            <table class=""tbl_header"">" & vbCrLf &
                "                <tr>" & vbCrLf &
                "                    <td>Profil:</td>" & vbCrLf &
                "                    <td>Artikel:</td>" & vbCrLf &
                "                    <td>Lizenzenpreis:</td>" & vbCrLf &
                "                </tr>" & vbCrLf &
                "                <tr>" & vbCrLf &
                "                    <td>")
            literal.TemplateControl = Me
            ' Each builder reports the same five-slot array: the control, Nothing, two numbers
            ' passed through unchanged, and a flag that is True for literal fragments and False
            ' for server controls in this file.
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 276
            traceData(3) = 449
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As System.Reflection.MethodInfo
            ' Passing False for throwOnError makes GetType return Nothing instead of raising when
            ' the assembly cannot be loaded; the second False keeps the type name lookup
            ' case-sensitive.
            Dim helperType As System.Type = System.Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperType IsNot Nothing Then
                ' GetMethod returns Nothing if no public method has this name, which the callers
                ' treat the same as a missing type.
                Return helperType.GetMethod(helperName)
            Else
                Return Nothing
            End If
        End Function

        Private Sub __PageInspector_SetTraceData(ByVal parameters As Object())
            If __PageInspector_SetTraceDataMethod IsNot Nothing Then
                ' Invoking with a Nothing target calls the helper as a shared method, and the
                ' array's elements become its arguments.
                __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlcmb_customers() As RadComboBox
            Dim combo As New RadComboBox()
            ' The page's cmb_customers member is set to this instance before setup, so page code
            ' reaches the same combo that goes into the tree.
            cmb_customers = combo
            combo.TemplateControl = Me
            ' The skin is applied before the ID and any explicit properties are set, so values
            ' assigned afterwards override the skin's values.
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "cmb_customers"
            Dim traceData(4) As Object
            traceData(0) = combo
            traceData(1) = Nothing
            traceData(2) = 725
            traceData(3) = 57
            traceData(4) = False
            Me.__PageInspector_SetTraceData(traceData)
            Return combo
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As System.Web.UI.LiteralControl
            ' Closes the customers cell and opens the schemes cell.
            Dim literal As New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>")
            literal.TemplateControl = Me
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 782
            traceData(3) = 31
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlcmb_schemes() As RadComboBox
            Dim combo As New RadComboBox()
            cmb_schemes = combo
            combo.TemplateControl = Me
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "cmb_schemes"
            Dim traceData(4) As Object
            traceData(0) = combo
            traceData(1) = Nothing
            traceData(2) = 813
            traceData(3) = 55
            traceData(4) = False
            Me.__PageInspector_SetTraceData(traceData)
            Return combo
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As System.Web.UI.LiteralControl
            ' The text matches __control3, but it is a separate instance because a control can
            ' have only one parent.
            Dim literal As New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td>")
            literal.TemplateControl = Me
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 868
            traceData(3) = 31
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_get() As System.Web.UI.WebControls.Button
            Dim button As New System.Web.UI.WebControls.Button()
            ' Sets btn_get in the same way cmb_customers is set, before the button is added to the
            ' tree.
            btn_get = button
            button.TemplateControl = Me
            button.ApplyStyleSheetSkin(Me)
            button.ID = "btn_get"
            button.Text = "Abrechnung"
            Dim traceData(4) As Object
            traceData(0) = button
            traceData(1) = Nothing
            traceData(2) = 899
            traceData(3) = 60
            traceData(4) = False
            Me.__PageInspector_SetTraceData(traceData)
            Return button
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As System.Web.UI.LiteralControl
            ' Closes the left header table and its div, then opens the right-floated div, whose
            ' table starts with a blank row so that the lite button sits in the second row, like
            ' the controls on the left.
            Dim literal As New System.Web.UI.LiteralControl("</td>" & vbCrLf &
                "                </tr>" & vbCrLf &
                "            </table>" & vbCrLf &
                "        </div>" & vbCrLf &
                "        <div class=""div_right"">" & vbCrLf &
                "            <table>" & vbCrLf &
                "                <tr>" & vbCrLf &
                "                    <td>&nbsp;</td>" & vbCrLf &
                "                </tr>" & vbCrLf &
                "                <tr>" & vbCrLf &
                "                    <td class=""td_right"">")
            literal.TemplateControl = Me
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 959
            traceData(3) = 267
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtn_get_lite() As System.Web.UI.WebControls.Button
            Dim button As New System.Web.UI.WebControls.Button()
            ' btn_get_lite is assigned here so page code can refer to the second button.
            btn_get_lite = button
            button.TemplateControl = Me
            button.ApplyStyleSheetSkin(Me)
            button.ID = "btn_get_lite"
            button.Text = "Abrechnung CISCO LITE"
            Dim traceData(4) As Object
            traceData(0) = button
            traceData(1) = Nothing
            traceData(2) = 1226
            traceData(3) = 76
            traceData(4) = False
            Me.__PageInspector_SetTraceData(traceData)
            Return button
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As System.Web.UI.LiteralControl
            ' Closes the right cell, table and div, then the wrapper div, so the results div that
            ' follows is placed below the header.
            Dim literal As New System.Web.UI.LiteralControl("</td>" & vbCrLf &
                "                </tr>" & vbCrLf &
                "            </table>" & vbCrLf &
                "        </div>" & vbCrLf &
                "    </div>" & vbCrLf & vbCrLf & vbCrLf &
                "    " & vbCrLf &
                "    ")
            literal.TemplateControl = Me
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 1302
            traceData(3) = 94
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As System.Web.UI.LiteralControl
            ' Leading whitespace inside div_results, added before the results table.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "        ")
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 1468
            traceData(3) = 10
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltbl_pdfResults() As System.Web.UI.WebControls.Table
            Dim table As New System.Web.UI.WebControls.Table()
            ' tbl_pdfResults refers to this table; it is created empty, and this builder adds no
            ' rows.
            tbl_pdfResults = table
            table.ApplyStyleSheetSkin(Me)
            table.ID = "tbl_pdfResults"
            ' View state is turned on explicitly for this table, not just inherited from the page.
            table.EnableViewState = True
            Dim traceData(4) As Object
            traceData(0) = table
            traceData(1) = Nothing
            traceData(2) = 1478
            traceData(3) = 71
            traceData(4) = False
            Me.__PageInspector_SetTraceData(traceData)
            Return table
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As System.Web.UI.LiteralControl
            ' Trailing whitespace inside div_results, added after the table.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "    ")
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 1549
            traceData(3) = 6
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_results() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_results = div
            div.TemplateControl = Me
            div.ID = "div_results"
            ' Setting the style through IAttributeAccessor puts it into the rendered style
            ' attribute, which fixes the div at 120 by 120 pixels.
            CType(div, System.Web.UI.IAttributeAccessor).SetAttribute("style", "width:120px; height:120px;")
            Dim leadingLiteral As System.Web.UI.LiteralControl = __BuildControl__control7()
            Dim resultsTable As System.Web.UI.WebControls.Table
            Dim trailingLiteral As System.Web.UI.LiteralControl
            ' The div, not the page container, is the parser target here, so the whitespace, the
            ' table and the whitespace become children of div_results in that order.
            Dim parser As System.Web.UI.IParserAccessor = div
            parser.AddParsedSubObject(leadingLiteral)
            resultsTable = __BuildControltbl_pdfResults()
            parser.AddParsedSubObject(resultsTable)
            trailingLiteral = __BuildControl__control8()
            parser.AddParsedSubObject(trailingLiteral)
            Dim traceData(4) As Object
            traceData(0) = div
            traceData(1) = Nothing
            traceData(2) = 1396
            traceData(3) = 165
            traceData(4) = False
            Me.__PageInspector_SetTraceData(traceData)
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As System.Web.UI.LiteralControl
            ' Separator between the results div and the console div.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "    ")
            literal.TemplateControl = Me
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 1561
            traceData(3) = 8
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_licenseCalculation_console() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_licenseCalculation_console = div
            div.TemplateControl = Me
            div.ID = "div_licenseCalculation_console"
            ' The class attribute uses the same text as the ID; the style block in the header
            ' fragment has no rule for this class.
            CType(div, System.Web.UI.IAttributeAccessor).SetAttribute("class", "div_licenseCalculation_console")
            Dim traceData(4) As Object
            traceData(0) = div
            traceData(1) = Nothing
            traceData(2) = 1569
            traceData(3) = 97
            traceData(4) = False
            Me.__PageInspector_SetTraceData(traceData)
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As System.Web.UI.LiteralControl
            ' Final whitespace, added last to the content container.
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & vbCrLf)
            literal.TemplateControl = Me
            Dim traceData(4) As Object
            traceData(0) = literal
            traceData(1) = Nothing
            traceData(2) = 1666
            traceData(3) = 4
            traceData(4) = True
            Me.__PageInspector_SetTraceData(traceData)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As System.Web.UI.Control)
            Dim headerLiteral As System.Web.UI.LiteralControl = __BuildControl__control2()
            Dim resultsDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim consoleSpacer As System.Web.UI.LiteralControl
            Dim consoleDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim footerLiteral As System.Web.UI.LiteralControl
            Dim customersCombo As RadComboBox
            Dim schemesSpacer As System.Web.UI.LiteralControl
            Dim schemesCombo As RadComboBox
            Dim getSpacer As System.Web.UI.LiteralControl
            Dim getButton As System.Web.UI.WebControls.Button
            Dim liteSpacer As System.Web.UI.LiteralControl
            Dim liteButton As System.Web.UI.WebControls.Button
            Dim resultsSpacer As System.Web.UI.LiteralControl
            ' Adding children through IParserAccessor lets each control handle them as parsed
            ' markup, so literals and server controls are appended in sequence.
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(headerLiteral)
            ' The customers combo fills the td left open by the header literal.
            customersCombo = __BuildControlcmb_customers()
            parser.AddParsedSubObject(customersCombo)
            schemesSpacer = __BuildControl__control3()
            parser.AddParsedSubObject(schemesSpacer)
            schemesCombo = __BuildControlcmb_schemes()
            parser.AddParsedSubObject(schemesCombo)
            getSpacer = __BuildControl__control4()
            parser.AddParsedSubObject(getSpacer)
            getButton = __BuildControlbtn_get()
            parser.AddParsedSubObject(getButton)
            ' __control5 closes the cell around btn_get and opens the right-floated cell that
            ' holds btn_get_lite.
            liteSpacer = __BuildControl__control5()
            parser.AddParsedSubObject(liteSpacer)
            liteButton = __BuildControlbtn_get_lite()
            parser.AddParsedSubObject(liteButton)
            resultsSpacer = __BuildControl__control6()
            parser.AddParsedSubObject(resultsSpacer)
            ' The results div builds its own children before it is returned, so it arrives here
            ' already holding the table.
            resultsDiv = __BuildControldiv_results()
            parser.AddParsedSubObject(resultsDiv)
            consoleSpacer = __BuildControl__control9()
            parser.AddParsedSubObject(consoleSpacer)
            consoleDiv = __BuildControldiv_licenseCalculation_console()
            parser.AddParsedSubObject(consoleDiv)
            footerLiteral = __BuildControl__control10()
            parser.AddParsedSubObject(footerLiteral)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_licensing_licensecalculationter_aspx)
            ' The page title starts empty.
            __ctrl.Title = ""
            ' MasterPageFile is set here because FrameworkInitialize runs before PreInit, the last
            ' stage at which the master page can still be assigned.
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            ' Culture is set up before the content template is registered and before any controls
            ' are built.
            InitializeCulture()
            ' "cph_01" must match a ContentPlaceHolder ID in mp_editor.master, or the page fails
            ' when the master is applied; the builder delegate defers __BuildControlContent1 until
            ' the template is instantiated.
            AddContentTemplate("cph_01", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControlContent1)))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' Base initialization runs first, then the tree is built, then the shared dependency
            ' list is attached, so every instance reports the same four files.
            MyBase.FrameworkInitialize()
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a fixed value instead of computing one on each call.
            Return -1283508527
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Only forwards to the base implementation, which runs the normal page life cycle.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
