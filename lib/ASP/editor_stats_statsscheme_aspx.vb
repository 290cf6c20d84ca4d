Namespace ASP
    ''' <summary>
    ''' Page class for editor_stats_statsScheme that places an empty schemes container and a chart
    ''' container inside the cph_01 placeholder of mp_editor.master.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_stats_statsscheme_aspx
        Inherits Global.editor_stats_statsScheme

        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Wrapped list of the four dependency files, built by the first instance and attached by
        ''' every instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object
        ''' <summary>
        ''' Stays Nothing when the trace helper can't be resolved, and then the trace calls do
        ''' nothing.
        ''' </summary>
        Private Shared __PageInspector_SetTraceDataMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/stats/statsScheme.aspx"
            ' Only an instance that still sees the flag False builds the list; the array below has
            ' upper bound 3, so it holds four paths.
            If Not __initialized Then
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/stats/statsScheme.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/stats/statsScheme.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' In seconds, so 30,000,000 is roughly 347 days; it is set on every construction.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                ' Handlers are not bound by name, so the base class has to attach them itself.
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As System.Web.UI.LiteralControl
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "    ")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 252, 8, True})
            Return literal
        End Function

        Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As System.Reflection.MethodInfo
            ' GetType with throwOnError False returns Nothing when the assembly is missing, so
            ' tracing is optional.
            Dim helperType As System.Type = System.Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperType IsNot Nothing Then
                Return helperType.GetMethod(helperName)
            Else
                Return Nothing
            End If
        End Function

        Private Sub __PageInspector_SetTraceData(ByVal parameters As Object())
            If __PageInspector_SetTraceDataMethod IsNot Nothing Then
                ' Shared helper, invoked with no target; the array's elements are its arguments.
                __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_schemes() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            ' Assigned to the base-class field before configuration; the div has no children in
            ' the markup.
            div_schemes = div
            div.TemplateControl = Me
            div.ID = "div_schemes"
            Me.__PageInspector_SetTraceData(New Object() {div, Nothing, 260, 39, False})
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As System.Web.UI.LiteralControl
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "    ")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 299, 6, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv_chart() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_chart = div
            div.TemplateControl = Me
            div.ID = "div_chart"
            ' margin:0 auto centers the 90% width block, leaving 5% on each side, and the fixed
            ' 600-pixel height gives the empty div its size.
            CType(div, System.Web.UI.IAttributeAccessor).SetAttribute("style", "width:90%; height:600px; margin:0 auto;")
            Me.__PageInspector_SetTraceData(New Object() {div, Nothing, 305, 85, False})
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As System.Web.UI.LiteralControl
            Dim literal As New System.Web.UI.LiteralControl(vbCrLf & "        " & vbCrLf)
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 390, 12, True})
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As System.Web.UI.Control)
            ' Called when the master page instantiates cph_01; the order is whitespace, schemes
            ' div, whitespace, chart div, trailing whitespace, and that order is the render order.
            Dim startLiteral As System.Web.UI.LiteralControl = __BuildControl__control2()
            Dim schemesDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim middleLiteral As System.Web.UI.LiteralControl
            Dim chartDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim endLiteral As System.Web.UI.LiteralControl
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(startLiteral)
            schemesDiv = __BuildControldiv_schemes()
            parser.AddParsedSubObject(schemesDiv)
            middleLiteral = __BuildControl__control3()
            parser.AddParsedSubObject(middleLiteral)
            chartDiv = __BuildControldiv_chart()
            parser.AddParsedSubObject(chartDiv)
            endLiteral = __BuildControl__control4()
            parser.AddParsedSubObject(endLiteral)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_stats_statsscheme_aspx)
            __ctrl.Title = ""
            ' The master page is set during FrameworkInitialize, before PreInit ends, as the
            ' framework requires.
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            Me.InitializeCulture()
            ' Binds the builder to placeholder cph_01; the master page calls it when it builds
            ' that placeholder.
            Me.AddContentTemplate("cph_01", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControlContent1)))
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            ' Only whitespace is added directly, because the visible content comes through the
            ' template.
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The tree is built after base initialization and before the dependency list from the
            ' constructor is attached.
            __BuildControlTree(Me)
            ' A change to any of the four files makes the framework recompile this page.
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' A constant used for view state checks, so it must not vary between instances.
            Return -160364543
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Hands the request to the base page unchanged.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
