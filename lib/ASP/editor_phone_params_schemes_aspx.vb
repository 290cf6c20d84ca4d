Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
''' <summary>
''' Builds the control tree of the scheme list page on top of editor_phone_params_schemes. Fields
''' assigned here, such as hid_schemeGUID, rGrid and alphaIndex, are not declared in this class, so
''' they come from that base class.
''' </summary>
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class editor_phone_params_schemes_aspx
    Inherits Global.editor_phone_params_schemes

    ''' <summary>
    ''' Shared across all requests in the application domain. The first constructor call fills
    ''' __fileDependencies and sets __initialized, and later instances reuse the list.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Stays Nothing until the first constructor fills it, and after that it is shared by every
    ''' instance of this page. Its only reader here is FrameworkInitialize, which passes it
    ''' unchanged to AddWrappedFileDependencies, so its Object type never has to be cast in this
    ''' class.
    ''' </summary>
    Private Shared __fileDependencies As Object
    ''' <summary>
    ''' A shared initializer runs once per application domain when the type is first used, so the
    ''' helper lookup is not repeated per request. It holds Nothing whenever the helper type is
    ''' absent.
    ''' </summary>
    Private Shared __PageInspector_SetTraceDataMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")

    ''' <summary>
    ''' With Just My Code enabled, the debugger steps over members marked this way.
    ''' </summary>
    <DebuggerNonUserCode()>
    Public Sub New()
        ' The base page constructor runs first. Whatever it sets up is in place before the virtual
        ' path, the dependency list and the timeout below are assigned on this instance.
        MyBase.New()
        ' The same string is dependency entry 0 below. Moving or renaming the markup file means
        ' changing both places, or the page watches a path that no longer exists.
        Me.AppRelativeVirtualPath = "~/editor/phone_params/schemes.aspx"
        ' The check and the assignments after it take no lock. Two first requests arriving
        ' together can both enter this block, each builds the same six paths, and the later
        ' assignment replaces the earlier list.
        If Not __initialized Then
            ' dependencies(5) declares an upper bound of 5, which gives six slots, 0 to 5. Adding
            ' a file means raising the bound as well as adding an assignment.
            Dim dependencies(5) As String
            ' Entry 0 is this page's markup. Entries 1 and 2 are the master page that
            ' __BuildControlTree assigns and its code file, so changing MasterPageFile there means
            ' changing these two strings here as well.
            dependencies(0) = "~/editor/phone_params/schemes.aspx"
            dependencies(1) = "~/editor/builder/mp_editor.master"
            dependencies(2) = "~/editor/builder/mp_editor.master.vb"
            ' Entry 3 is the code file that sits beside the page markup, so an edit to it also
            ' counts as a change to this page.
            dependencies(3) = "~/editor/phone_params/schemes.aspx.vb"
            ' Entries 4 and 5 cover the alphaIndex user control that __BuildControlalphaIndex
            ' places in the filter row. Editing that control's markup or code therefore also
            ' invalidates this page.
            dependencies(4) = "~/editor/builder/alphaIndex.ascx"
            dependencies(5) = "~/editor/builder/alphaIndex.ascx.vb"
            ' The wrapped list is built once and shared by every instance. An edit to any listed
            ' file (page, master, user control or their code files) makes the page recompile.
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            ' The flag is set only after __fileDependencies has been assigned. If
            ' GetWrappedFileDependencies throws, the flag stays False and the next constructed
            ' instance runs the whole block again.
            __initialized = True
        End If
        ' ScriptTimeout is in seconds, so 30,000,000 s is about 347 days. Unlike the dependency
        ' list, it is set on every instance, not only the first.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False means Page_Load and similar handlers are not bound by method name. Any
    ''' handler in the page class needs a Handles clause or AddHandler to run.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' This is the first child of the content template. Its two line breaks, 4 characters, come
    ''' before the four hidden fields.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & vbCrLf)
        ctrl.TemplateControl = Me
        ' The array is passed to the tracing helper as five arguments: the control, Nothing, a
        ' start position, a length, and True for plain literal text. The numbers line up as
        ' positions in the page markup. This literal is vbCrLf & vbCrLf, 4 characters, so item 3
        ' is 4, and hid_schemeGUID starts at 355 = 351 + 4. Rendering never reads these values.
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 351
        traceData(3) = 4
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The only caller is the shared field initializer, which passes "SetTraceData" and caches the
    ''' result, so this lookup runs once per application domain and not once per request.
    ''' </summary>
    Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As System.Reflection.MethodInfo
        ' Passing throwOnError False returns Nothing when the tracing assembly cannot be loaded,
        ' instead of raising. That turns every trace call on this page into a no-op.
        Dim helperType As Type = Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
        ' Because throwOnError and ignoreCase were both passed as False, a missing assembly or
        ' type gives Nothing here rather than an exception. In that case GetMethod is never
        ' called.
        If helperType IsNot Nothing Then
            ' GetMethod looks up a public method by name alone. It returns Nothing if there is
            ' none and throws AmbiguousMatchException if the type has overloads with that name.
            Return helperType.GetMethod(helperName)
        End If
        ' This is reached only when the type lookup came back empty. The shared field then holds
        ' Nothing, and every later trace call returns without doing anything.
        Return Nothing
    End Function

    ''' <summary>
    ''' Each builder function that returns a control calls this once, just before it returns, with a
    ''' five-element array. The call does not touch the control tree, so removing a call changes
    ''' only what the tracing helper receives.
    ''' </summary>
    Private Sub __PageInspector_SetTraceData(ByVal parameters As Object())
        ' With no helper method found, each trace call returns at once, and the page renders the
        ' same either way.
        If __PageInspector_SetTraceDataMethod IsNot Nothing Then
            ' Nothing is passed as the target because the helper is static. Each array element
            ' becomes one argument, so the five-element arrays must match the helper's parameter
            ' count.
            __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
        End If
    End Sub

    ''' <summary>
    ''' A hidden field posts its Value back with every form submit, and page code reaches it through
    ''' hid_schemeGUID. Its trace span is 355 + 54 = 409, which is exactly where control3 begins.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlhid_schemeGUID() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        ' The field is assigned before the ID and parent are set, so page code that refers to
        ' hid_schemeGUID sees this same instance once the content template has run.
        Me.hid_schemeGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_schemeGUID"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 355
        traceData(3) = 54
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is a single line break, vbCrLf, 2 characters long, which matches traceData(3). Its span
    ''' 409 + 2 = 411 is the start of hid_AlphaIndex.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf)
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 409
        traceData(3) = 2
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the second hidden field, placed between control3 and control4. Its span 411 + 54 =
    ''' 465 is where control4 starts, so the trace positions stay contiguous across the four fields.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlhid_AlphaIndex() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        Me.hid_AlphaIndex = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_AlphaIndex"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 411
        traceData(3) = 54
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is another 2-character line break. 465 + 2 = 467, the start of hid_AgentGUID.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control4() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf)
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 465
        traceData(3) = 2
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the third hidden field. Its span 467 + 53 = 520 reaches control5, and the length is
    ''' one less than the other fields because the ID is one character shorter.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlhid_AgentGUID() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        Me.hid_AgentGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_AgentGUID"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 467
        traceData(3) = 53
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is a line break between the third and fourth hidden fields. 520 + 2 = 522, where
    ''' hid_ExportSchemeGUID begins.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf)
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 520
        traceData(3) = 2
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the last hidden field before the layout markup. Its span 522 + 60 = 582 is exactly
    ''' the start of control6, which opens the holderContent table.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlhid_ExportSchemeGUID() As HiddenField
        Dim ctrl As HiddenField = New HiddenField()
        Me.hid_ExportSchemeGUID = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "hid_ExportSchemeGUID"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 522
        traceData(3) = 60
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As LiteralControl
        ' Opens the holderContent table, a full-width inner table, and a right-aligned table
        ' hidden with display:none. control8 closes the hidden table and control34 switches cells.
        ' control35 closes the inner table and opens the grid row, and control36 closes
        ' holderContent. These open and close fragments must stay paired. The style block also
        ' supplies the div_icon rules used by div_stats.
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & vbCrLf &
            "    <style>" & vbCrLf &
            "        .tbl_filter { border:solid 1px gray; background:gainsboro; border-radius:3px; }" & vbCrLf &
            "        .tbl_filter td { padding:5px; }" & vbCrLf &
            "        .div_icon { float:left; border-radius:4px; }" & vbCrLf &
            "    </style>" & vbCrLf & vbCrLf &
            "<table cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf &
            "    <tr>" & vbCrLf &
            "        <td style=""padding-bottom:3px;"">" & vbCrLf &
            "            <table cellpadding=""0"" cellspacing=""0"" style=""width:100%"">" & vbCrLf &
            "                <tr>" & vbCrLf &
            "                    <td>" & vbCrLf &
            "                        <table cellpadding=""0"" cellspacing=""0"" align=""right"" style=""display:none"">" & vbCrLf &
            "                            <tr>" & vbCrLf &
            "                                ")
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 582
        ' The 618-character span ends at 582 + 618 = 1200, where td_brands begins. So the brands
        ' cell is the first server control inside the display:none table.
        traceData(3) = 618
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This button lives inside td_brands. It is a separate control from btn_Brands in div_Brands,
    ''' since the two fields and IDs differ only by the leading underscores, and code has to pick
    ''' the right one.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl___btn_Brands() As ImageButton
        Dim ctrl As ImageButton = New ImageButton()
        ' Unlike most builders in this class, this one sets no TemplateControl on the button. The
        ' field is assigned before the skin and the ID are applied.
        Me.___btn_Brands = ctrl
        ' ApplyStyleSheetSkin applies the StyleSheetTheme skin first. Anything set afterwards,
        ' here only the ID, takes precedence over the skin.
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "___btn_Brands"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1261
        traceData(3) = 53
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The cell has a server ID and a field, so code can hide the whole cell, button included,
    ''' through td_brands. Its span 1200 + 119 = 1319 encloses the button at 1261 to 1314.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControltd_brands() As HtmlTableCell
        ' Passing "td" to the constructor makes the cell render as a td tag. The string also
        ' decides the tag name that the closing tag repeats.
        Dim ctrl As HtmlTableCell = New HtmlTableCell("td")
        Me.td_brands = ctrl
        ctrl.TemplateControl = Me
        ' The attribute is written through IAttributeAccessor and renders exactly as given,
        ' padding-right:10px on the brands cell.
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "padding-right:10px")
        ctrl.ID = "td_brands"
        Dim parser As IParserAccessor = ctrl
        ' The image button becomes the cell's only child, so the cell renders just that button.
        parser.AddParsedSubObject(Me.__BuildControl___btn_Brands())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1200
        traceData(3) = 119
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is a line break plus 32 spaces, 34 characters, which matches traceData(3). 1319 + 34 =
    ''' 1353, the start of td_agents.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1319
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The dropdown gets no items in this builder. Whatever it lists must be added from code after
    ''' the tree is built, and it sets no TemplateControl either.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldd_Agents() As DropDownList
        Dim ctrl As DropDownList = New DropDownList()
        Me.dd_Agents = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "dd_Agents"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1387
        traceData(3) = 50
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the second server cell in the hidden row, and its only child is dd_Agents. The span
    ''' 1353 + 89 = 1442 covers the dropdown at 1387 to 1437 plus the cell tags.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControltd_agents() As HtmlTableCell
        Dim ctrl As HtmlTableCell = New HtmlTableCell("td")
        Me.td_agents = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "td_agents"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControldd_Agents())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1353
        traceData(3) = 89
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Closes the row and the display:none table that control6 opened. The outer td stays open for
    ''' div_filter. 1442 + 95 = 1537, exactly where div_filter begins.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control8() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            </tr>" & vbCrLf &
            "                        </table>" & vbCrLf &
            "                        ")
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1442
        traceData(3) = 95
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control9() As LiteralControl
        ' Opens a plain div_filter_block around the brand label and dropdown, and control11 closes
        ' it. This block is literal text, so unlike div_FilterAgents it has no server ID and
        ' cannot be reached from code.
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            <div class=""div_filter_block"">" & vbCrLf &
            "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1601
        traceData(3) = 94
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The label's text is not set here, so it renders empty until code or a skin supplies it. 1695
    ''' + 51 = 1746, the start of control10.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_FilterBrandId() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_FilterBrandId = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_FilterBrandId"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1695
        traceData(3) = 51
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control10() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1746
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the brand filter dropdown, and it is declared without items. Its span 1780 + 57 =
    ''' 1837 leads straight into control11, which closes the brand block.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldd_FilterBrandId() As DropDownList
        Dim ctrl As DropDownList = New DropDownList()
        Me.dd_FilterBrandId = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "dd_FilterBrandId"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1780
        traceData(3) = 57
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Closes the plain brand block that control9 opened. 1837 + 66 = 1903, where div_FilterAgents
    ''' begins, so the agents block comes right after it.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control11() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            </div>" & vbCrLf &
            "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1837
        traceData(3) = 66
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the first child of div_FilterAgents. The whole div spans 1903 + 277 = 2180, which is
    ''' where control15 opens the description block.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control12() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1970
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This label belongs to the agents block. Hiding div_FilterAgents also hides this label,
    ''' because it is a child of that div and not of div_filter.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_FilterAgents() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_FilterAgents = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_FilterAgents"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2004
        traceData(3) = 50
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control13() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2054
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This dropdown holds the agents choice inside div_FilterAgents. Its span 2088 + 56 = 2144 is
    ''' the start of control14.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldd_FilterAgents() As DropDownList
        Dim ctrl As DropDownList = New DropDownList()
        Me.dd_FilterAgents = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "dd_FilterAgents"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2088
        traceData(3) = 56
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is a line break plus 28 spaces, 30 characters. It ends at 2144 + 30 = 2174, which is
    ''' six characters before control15 at 2180. That gap matches the length of the closing
    ''' &lt;/div&gt; tag that the div renders itself, and the same six-character gap follows
    ''' control22, control26 and control31.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control14() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2144
        traceData(3) = 30
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Uses the same div_filter_block class as the literal blocks but also has an ID and a field.
    ''' Setting its Visible to False therefore drops the label and the dropdown from the output
    ''' together.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_FilterAgents() As HtmlGenericControl
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        Me.div_FilterAgents = ctrl
        ' The CSS class comes from the attribute as written. No TemplateControl is set on this
        ' div.
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_filter_block")
        ctrl.ID = "div_FilterAgents"
        Dim parser As IParserAccessor = ctrl
        ' Children render in the order they are added here: whitespace, label, whitespace,
        ' dropdown, whitespace.
        parser.AddParsedSubObject(Me.__BuildControl__control12())
        parser.AddParsedSubObject(Me.__BuildControllbl_FilterAgents())
        parser.AddParsedSubObject(Me.__BuildControl__control13())
        parser.AddParsedSubObject(Me.__BuildControldd_FilterAgents())
        parser.AddParsedSubObject(Me.__BuildControl__control14())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1903
        traceData(3) = 277
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Opens the description block as plain text, and control17 closes it. 2180 + 94 = 2274, the
    ''' start of lbl_FilterDescription.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control15() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            <div class=""div_filter_block"">" & vbCrLf &
            "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2180
        traceData(3) = 94
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_FilterDescription() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_FilterDescription = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_FilterDescription"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2274
        traceData(3) = 55
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control16() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2329
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The text box posts its text back with the form. Only the skin and the ID are applied here,
    ''' so mode, width and length limits come from the skin or from code.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControltbox_FilterDescription() As TextBox
        Dim ctrl As TextBox = New TextBox()
        Me.tbox_FilterDescription = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tbox_FilterDescription"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2363
        traceData(3) = 58
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control17() As LiteralControl
        ' Closes the description block and opens the scheme identifier block in one literal. Its
        ' closing partner is control19, so all three fragments move together.
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            </div>" & vbCrLf &
            "                            <div class=""div_filter_block"">" & vbCrLf &
            "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2421
        traceData(3) = 130
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This label opens the scheme identifier block, which sits between control17 and control19.
    ''' 2551 + 54 = 2605.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_FilterSchemeGUID() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_FilterSchemeGUID = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_FilterSchemeGUID"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2551
        traceData(3) = 54
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control18() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2605
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This text box holds the identifier filter input. 2639 + 57 = 2696, where control19 closes
    ''' the block.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControltbox_FilterSchemeGUID() As TextBox
        Dim ctrl As TextBox = New TextBox()
        Me.tbox_FilterSchemeGUID = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "tbox_FilterSchemeGUID"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2639
        traceData(3) = 57
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Closes the identifier block. 2696 + 66 = 2762, the start of div_filterSkipLicenseDateCheck.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control19() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            </div>" & vbCrLf &
            "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2696
        traceData(3) = 66
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the first whitespace child inside div_filterSkipLicenseDateCheck. It is 34
    ''' characters long, a line break plus 32 spaces.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control20() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2843
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_FilterSkipLicenseDateCheck() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_FilterSkipLicenseDateCheck = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_FilterSkipLicenseDateCheck"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2877
        traceData(3) = 64
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control21() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2941
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' A checkbox's Checked state is read from the posted form. An unchecked box sends no value, so
    ''' on postback it reads as False.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlcbox_FilterSkipLicenseDateCheck() As CheckBox
        Dim ctrl As CheckBox = New CheckBox()
        Me.cbox_FilterSkipLicenseDateCheck = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "cbox_FilterSkipLicenseDateCheck"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2975
        traceData(3) = 68
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control22() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3043
        traceData(3) = 30
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is a server-side filter block with an ID, so code can hide its label and checkbox
    ''' together. 2762 + 317 = 3079, where control23 begins.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_filterSkipLicenseDateCheck() As HtmlGenericControl
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        Me.div_filterSkipLicenseDateCheck = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_filter_block")
        ctrl.ID = "div_filterSkipLicenseDateCheck"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control20())
        parser.AddParsedSubObject(Me.__BuildControllbl_FilterSkipLicenseDateCheck())
        parser.AddParsedSubObject(Me.__BuildControl__control21())
        parser.AddParsedSubObject(Me.__BuildControlcbox_FilterSkipLicenseDateCheck())
        parser.AddParsedSubObject(Me.__BuildControl__control22())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 2762
        traceData(3) = 317
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is whitespace between the two server filter divs. 3079 + 30 = 3109, the start of
    ''' div_filterDeleted.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control23() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3079
        traceData(3) = 30
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control24() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3177
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllbl_FilterDeleted() As Label
        Dim ctrl As Label = New Label()
        Me.lbl_FilterDeleted = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lbl_FilterDeleted"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3211
        traceData(3) = 51
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control25() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3262
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This checkbox belongs to div_filterDeleted, so hiding that div also removes the checkbox
    ''' from the output. 3296 + 55 = 3351.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlcbox_FilterDeleted() As CheckBox
        Dim ctrl As CheckBox = New CheckBox()
        Me.cbox_FilterDeleted = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "cbox_FilterDeleted"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3296
        traceData(3) = 55
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control26() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3351
        traceData(3) = 30
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the deleted-items filter block, shaped the same as div_filterSkipLicenseDateCheck.
    ''' 3109 + 278 = 3387, where control27 opens the buttons block.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_filterDeleted() As HtmlGenericControl
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        Me.div_filterDeleted = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_filter_block")
        ctrl.ID = "div_filterDeleted"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control24())
        parser.AddParsedSubObject(Me.__BuildControllbl_FilterDeleted())
        parser.AddParsedSubObject(Me.__BuildControl__control25())
        parser.AddParsedSubObject(Me.__BuildControlcbox_FilterDeleted())
        parser.AddParsedSubObject(Me.__BuildControl__control26())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3109
        traceData(3) = 278
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control27() As LiteralControl
        ' Opens the block holding the set and clear filter buttons, and control29 closes it.
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            <div class=""div_filter_block"">" & vbCrLf &
            "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3387
        traceData(3) = 94
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' An ImageButton posts back with the click coordinates. No ImageUrl is set here, so the image
    ''' has to come from a skin or from code.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlbtn_FilterSet() As ImageButton
        Dim ctrl As ImageButton = New ImageButton()
        Me.btn_FilterSet = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_FilterSet"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3481
        traceData(3) = 53
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control28() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3534
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the second button in the literal block opened by control27. 3568 + 55 = 3623, the
    ''' start of control29.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlbtn_FilterClear() As ImageButton
        Dim ctrl As ImageButton = New ImageButton()
        Me.btn_FilterClear = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_FilterClear"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3568
        traceData(3) = 55
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Closes the set and clear buttons block. 3623 + 66 = 3689, where div_Brands begins.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control29() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                            </div>" & vbCrLf &
            "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3623
        traceData(3) = 66
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control30() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                                ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3750
        traceData(3) = 34
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the brands button inside div_Brands. It is a different control from ___btn_Brands in
    ''' td_brands, which has its own field and ID.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlbtn_Brands() As ImageButton
        Dim ctrl As ImageButton = New ImageButton()
        Me.btn_Brands = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_Brands"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3784
        traceData(3) = 50
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control31() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                            ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3834
        traceData(3) = 30
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the last block inside div_filter. 3689 + 181 = 3870, the start of control32, and its
    ''' only non-whitespace child is btn_Brands.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_Brands() As HtmlGenericControl
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        Me.div_Brands = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_filter_block")
        ctrl.ID = "div_Brands"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control30())
        parser.AddParsedSubObject(Me.__BuildControlbtn_Brands())
        parser.AddParsedSubObject(Me.__BuildControl__control31())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3689
        traceData(3) = 181
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the trailing whitespace of div_filter. It ends at 3870 + 26 = 3896, and the
    ''' remaining six characters up to 3902 are the div's closing tag.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control32() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                        ")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3870
        traceData(3) = 26
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Children are added in render order. Brand, description, identifier and the filter buttons
    ''' are wrapped by literal open and close tags. Agents, licence-date check, deleted and brands
    ''' are server divs with IDs, so code can show or hide them.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_filter() As HtmlGenericControl
        ' Sets TemplateControl, unlike the inner filter divs, and assigns its ID before the class
        ' attribute. This order makes no difference to what is rendered.
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        Me.div_filter = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "div_filter"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_filter clearfix")
        Dim parser As IParserAccessor = ctrl
        ' The first block is the literal brand block, so the brand filter has no server-side
        ' wrapper of its own. Only its label and dropdown can be reached from code.
        parser.AddParsedSubObject(Me.__BuildControl__control9())
        parser.AddParsedSubObject(Me.__BuildControllbl_FilterBrandId())
        parser.AddParsedSubObject(Me.__BuildControl__control10())
        parser.AddParsedSubObject(Me.__BuildControldd_FilterBrandId())
        parser.AddParsedSubObject(Me.__BuildControl__control11())
        parser.AddParsedSubObject(Me.__BuildControldiv_FilterAgents())
        parser.AddParsedSubObject(Me.__BuildControl__control15())
        parser.AddParsedSubObject(Me.__BuildControllbl_FilterDescription())
        parser.AddParsedSubObject(Me.__BuildControl__control16())
        parser.AddParsedSubObject(Me.__BuildControltbox_FilterDescription())
        parser.AddParsedSubObject(Me.__BuildControl__control17())
        parser.AddParsedSubObject(Me.__BuildControllbl_FilterSchemeGUID())
        parser.AddParsedSubObject(Me.__BuildControl__control18())
        parser.AddParsedSubObject(Me.__BuildControltbox_FilterSchemeGUID())
        parser.AddParsedSubObject(Me.__BuildControl__control19())
        parser.AddParsedSubObject(Me.__BuildControldiv_filterSkipLicenseDateCheck())
        parser.AddParsedSubObject(Me.__BuildControl__control23())
        parser.AddParsedSubObject(Me.__BuildControldiv_filterDeleted())
        parser.AddParsedSubObject(Me.__BuildControl__control27())
        parser.AddParsedSubObject(Me.__BuildControlbtn_FilterSet())
        parser.AddParsedSubObject(Me.__BuildControl__control28())
        parser.AddParsedSubObject(Me.__BuildControlbtn_FilterClear())
        parser.AddParsedSubObject(Me.__BuildControl__control29())
        parser.AddParsedSubObject(Me.__BuildControldiv_Brands())
        parser.AddParsedSubObject(Me.__BuildControl__control32())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 1537
        ' The container span covers all its children. 1537 + 2365 = 3902, which is where control33
        ' begins.
        traceData(3) = 2365
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is whitespace between div_filter and div_stats. 3902 + 26 = 3928, where div_stats
    ''' begins.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control33() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & "                        ")
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3902
        traceData(3) = 26
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' div_stats has a server ID but no children from this builder. Any content has to be added at
    ''' run time. 3928 + 64 = 3992.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_stats() As HtmlGenericControl
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        Me.div_stats = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "div_stats"
        ' div_icon picks up float:left and rounded corners from the inline style block in
        ' control6. div_stats has no other children here.
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_icon div_stats")
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3928
        traceData(3) = 64
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Closes the cell that holds the hidden table and the filters, then opens a 366-pixel cell for
    ''' alphaIndex, which control35 closes. 3992 + 74 = 4066, the start of alphaIndex.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control34() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf &
            "                    </td>" & vbCrLf &
            "                    <td style=""width:366px;"">")
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 3992
        traceData(3) = 74
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The control's Render, shown in editor_builder_alphaindex_ascx, writes one link for All, one
    ''' for 0-9 and one per letter A to Z. It bolds the link whose key equals the alphaIndex
    ''' query-string value.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlalphaIndex() As editor_builder_alphaindex_ascx
        Dim ctrl As editor_builder_alphaindex_ascx = New editor_builder_alphaindex_ascx()
        Me.alphaIndex = ctrl
        ' A user control created in code builds its own markup children and event binding only
        ' after InitializeAsUserControl. Without this call alphaIndex stays an empty shell.
        ctrl.InitializeAsUserControl(Me.Page)
        ' The ID is set after InitializeAsUserControl. Page code reaches the control through the
        ' alphaIndex field, so nothing here depends on the order of these two steps.
        ctrl.ID = "alphaIndex"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4066
        traceData(3) = 49
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Closes the alphaIndex cell, the inner full-width table and the first holderContent row, then
    ''' opens the second row's cell for the grid. 4115 + 100 = 4215, where rGrid begins.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control35() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl("</td>" & vbCrLf &
            "                </tr>" & vbCrLf &
            "            </table>" & vbCrLf &
            "        </td>" & vbCrLf &
            "    </tr>" & vbCrLf &
            "    <tr>" & vbCrLf &
            "        <td>")
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4115
        traceData(3) = 100
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Only the template owner, the skin and the ID are set on this RadGrid. Its columns, data
    ''' source and events are not declared in this builder. 4215 + 45 = 4260.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlrGrid() As Telerik.Web.UI.RadGrid
        Dim ctrl As Telerik.Web.UI.RadGrid = New Telerik.Web.UI.RadGrid()
        Me.rGrid = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "rGrid"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4215
        traceData(3) = 45
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Closes the grid cell, its row and the holderContent table that control6 opened. 4260 + 30 =
    ''' 4290, so tbl_DuplicateScheme sits outside holderContent.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control36() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl("</td>" & vbCrLf &
            "    </tr>" & vbCrLf &
            "</table>" & vbCrLf & vbCrLf)
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4260
        traceData(3) = 30
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This cell spans 4410 to 4462, inside the row built by control38 that runs from 4396 to 4473.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControltd_DuplicateSchemeDesc() As HtmlTableCell
        Dim ctrl As HtmlTableCell = New HtmlTableCell("td")
        ' This cell has no children here, so any text in it has to be set at run time.
        Me.td_DuplicateSchemeDesc = ctrl
        ctrl.ID = "td_DuplicateSchemeDesc"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4410
        traceData(3) = 52
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Receives the row's Cells collection rather than the row itself, and adds exactly one cell to
    ''' it.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control39(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell As HtmlTableCell = Me.__BuildControltd_DuplicateSchemeDesc()
        __ctrl.Add(cell)
    End Sub

    ''' <summary>
    ''' This is the first row of tbl_DuplicateScheme. The row has no ID or field, so code reaches
    ''' its cell only through td_DuplicateSchemeDesc.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control38() As HtmlTableRow
        Dim ctrl As HtmlTableRow = New HtmlTableRow()
        Me.__BuildControl__control39(ctrl.Cells)
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4396
        traceData(3) = 77
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The RadioButtonList is declared with no items, so it offers no choice until code fills it.
    ''' Its SelectedValue is empty while nothing is selected.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlrad_DuplicateScheme() As RadioButtonList
        Dim ctrl As RadioButtonList = New RadioButtonList()
        Me.rad_DuplicateScheme = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "rad_DuplicateScheme"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4497
        traceData(3) = 63
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is an unnamed cell whose only child is the radio list. 4493 + 72 = 4565, inside the row
    ''' that control40 builds from 4479 to 4576.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control42() As HtmlTableCell
        Dim ctrl As HtmlTableCell = New HtmlTableCell("td")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControlrad_DuplicateScheme())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4493
        traceData(3) = 72
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control41(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell As HtmlTableCell = Me.__BuildControl__control42()
        __ctrl.Add(cell)
    End Sub

    ''' <summary>
    ''' This is the second row. Like control38, it gets its single cell through a helper that is
    ''' handed the Cells collection.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control40() As HtmlTableRow
        Dim ctrl As HtmlTableRow = New HtmlTableRow()
        Me.__BuildControl__control41(ctrl.Cells)
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4479
        traceData(3) = 97
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This button sits in the right-aligned cell of the third row. 4625 + 59 = 4684.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControlbtn_DuplicateScheme() As ImageButton
        Dim ctrl As ImageButton = New ImageButton()
        Me.btn_DuplicateScheme = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btn_DuplicateScheme"
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4625
        traceData(3) = 59
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The text-align:right style is written as given, so only this cell's content is
    ''' right-aligned.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control45() As HtmlTableCell
        Dim ctrl As HtmlTableCell = New HtmlTableCell("td")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "text-align:right")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControlbtn_DuplicateScheme())
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4596
        traceData(3) = 93
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control44(ByVal __ctrl As HtmlTableCellCollection)
        Dim cell As HtmlTableCell = Me.__BuildControl__control45()
        __ctrl.Add(cell)
    End Sub

    ''' <summary>
    ''' This is the third and last row. 4582 + 118 = 4700, just inside the table's end at 4710.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control43() As HtmlTableRow
        Dim ctrl As HtmlTableRow = New HtmlTableRow()
        Me.__BuildControl__control44(ctrl.Cells)
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4582
        traceData(3) = 118
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' Rows render in the order they are added: the description cell, the radio list, then the
    ''' right-aligned duplicate button.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control37(ByVal __ctrl As HtmlTableRowCollection)
        ' Each helper builds a complete row, cells included, before the row is added to the
        ' table's Rows collection.
        Dim firstRow As HtmlTableRow = Me.__BuildControl__control38()
        __ctrl.Add(firstRow)
        Dim secondRow As HtmlTableRow = Me.__BuildControl__control40()
        __ctrl.Add(secondRow)
        Dim thirdRow As HtmlTableRow = Me.__BuildControl__control43()
        __ctrl.Add(thirdRow)
    End Sub

    ''' <summary>
    ''' The table is built from HtmlTableRow and HtmlTableCell objects rather than literals, so it
    ''' has no free-text children. 4290 + 420 = 4710, the start of control46.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControltbl_DuplicateScheme() As HtmlTable
        Dim ctrl As HtmlTable = New HtmlTable()
        Me.tbl_DuplicateScheme = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "tbl_DuplicateScheme"
        ' Renders cellpadding and cellspacing of 0 on the hidden duplicate table.
        ctrl.CellPadding = 0
        ctrl.CellSpacing = 0
        ' display:none hides the table only in the browser. Visible stays True, so the radio list
        ' and the button still render and post back. The table shows only once something changes
        ' its style on the client.
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display:none")
        ' control37 is handed the Rows collection and appends the three rows to it, in order.
        Me.__BuildControl__control37(ctrl.Rows)
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4290
        traceData(3) = 420
        traceData(4) = False
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' This is the last child of the content template, two line breaks ending at 4710 + 4 = 4714.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Function __BuildControl__control46() As LiteralControl
        Dim ctrl As LiteralControl = New LiteralControl(vbCrLf & vbCrLf)
        ctrl.TemplateControl = Me
        Dim traceData(4) As Object
        traceData(0) = ctrl
        traceData(1) = Nothing
        traceData(2) = 4710
        traceData(3) = 4
        traceData(4) = True
        Me.__PageInspector_SetTraceData(traceData)
        Return ctrl
    End Function

    ''' <summary>
    ''' The order of these calls is the render order. The four hidden fields are emitted before the
    ''' layout table, so they post back with every form submit regardless of which filter blocks are
    ''' shown.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Sub __BuildControlContent1(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control2())
        parser.AddParsedSubObject(Me.__BuildControlhid_schemeGUID())
        parser.AddParsedSubObject(Me.__BuildControl__control3())
        parser.AddParsedSubObject(Me.__BuildControlhid_AlphaIndex())
        parser.AddParsedSubObject(Me.__BuildControl__control4())
        parser.AddParsedSubObject(Me.__BuildControlhid_AgentGUID())
        parser.AddParsedSubObject(Me.__BuildControl__control5())
        parser.AddParsedSubObject(Me.__BuildControlhid_ExportSchemeGUID())
        ' control6 opens the tables that td_brands and td_agents sit in. These two cells therefore
        ' render inside the display:none table, not in the visible filter area.
        parser.AddParsedSubObject(Me.__BuildControl__control6())
        parser.AddParsedSubObject(Me.__BuildControltd_brands())
        parser.AddParsedSubObject(Me.__BuildControl__control7())
        parser.AddParsedSubObject(Me.__BuildControltd_agents())
        parser.AddParsedSubObject(Me.__BuildControl__control8())
        ' div_filter is added after control8 has closed the hidden table, so it renders in the
        ' same outer cell, below the hidden table.
        parser.AddParsedSubObject(Me.__BuildControldiv_filter())
        parser.AddParsedSubObject(Me.__BuildControl__control33())
        parser.AddParsedSubObject(Me.__BuildControldiv_stats())
        parser.AddParsedSubObject(Me.__BuildControl__control34())
        ' alphaIndex renders inside the 366-pixel cell that control34 opens and control35 closes.
        parser.AddParsedSubObject(Me.__BuildControlalphaIndex())
        parser.AddParsedSubObject(Me.__BuildControl__control35())
        parser.AddParsedSubObject(Me.__BuildControlrGrid())
        parser.AddParsedSubObject(Me.__BuildControl__control36())
        ' This is added after control36 closes holderContent, so the duplicate table renders below
        ' the layout table and outside it.
        parser.AddParsedSubObject(Me.__BuildControltbl_DuplicateScheme())
        parser.AddParsedSubObject(Me.__BuildControl__control46())
    End Sub

    ''' <summary>
    ''' This is called once per instance from FrameworkInitialize. It receives the page itself, so
    ''' __ctrl and Me are the same object here.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_schemes_aspx)
        ' MasterPageFile can only be assigned up to PreInit, and assigning it later throws.
        ' Setting it while the tree is built keeps it early enough.
        __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
        ' Culture is initialized before the content template is registered, so controls built
        ' afterwards use it for formatting and resources.
        Me.InitializeCulture()
        ' "cph_01" must match a ContentPlaceHolder ID in mp_editor.master. The template runs only
        ' when the master instantiates that placeholder, so the fields that __BuildControlContent1
        ' fills stay Nothing until the master page has been applied.
        Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
        ' The page's own parser receives one whitespace literal, separate from the cph_01 template
        ' that builds the real content.
        Dim parser As IParserAccessor = __ctrl
        ' When the master page is applied, the page's own control collection is replaced by the
        ' master. This whitespace literal never renders.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
    End Sub

    ''' <summary>
    ''' The page framework calls this before the request lifecycle begins. It builds the tree first
    ''' and then registers the file dependencies.
    ''' </summary>
    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        ' The base initialization runs before the tree is built, so anything it prepares is in
        ' place when __BuildControlTree starts.
        MyBase.FrameworkInitialize()
        Me.__BuildControlTree(Me)
        ' Registers the shared dependency list built in the first constructor call with this
        ' instance.
        Me.AddWrappedFileDependencies(__fileDependencies)
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        ' The constant identifies this control tree for view-state checks. View state posted from
        ' a page type with a different value fails to load.
        Return 554828196
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        ' Forwards unchanged, so request handling is entirely the base Page's.
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
