' Builds the page object for the global IP restrictions editor. The constructor records the page's
' virtual path and fills a shared file dependency list the first time any instance is created.
' FrameworkInitialize then builds the control tree: it sets the editor master page and fills the
' "cph_01" placeholder with a style block, three hint labels, line-break literals and a Telerik
' RadGrid, in that order. Each builder creates one control, binds it to this page, assigns the
' field it backs and reports it to a tracing helper. That helper is loaded by reflection and may
' be absent. Request handling is passed to the base class.
Option Strict Off
Option Explicit On

Namespace ASP
<Global.System.Runtime.CompilerServices.CompilerGlobalScopeAttribute()>  _
Public Class editor_system_globaliprestrictions_aspx
    Inherits editor_system_GlobalIPRestrictions
    
    ''' <summary>
    ''' Shared by all instances. It becomes True after the first constructor fills
    ''' __fileDependencies, so later instances skip rebuilding the list.
    ''' </summary>
    Private Shared __initialized As Boolean
    
    ''' <summary>
    ''' Holds the list that GetWrappedFileDependencies returns. FrameworkInitialize reads it, so it
    ''' depends on a constructor having filled it first.
    ''' </summary>
    Private Shared __fileDependencies As Object
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        Me.AppRelativeVirtualPath = "~/editor/system/GlobalIPRestrictions.aspx"
        ' The four paths cover this markup file, the master page and both code-behind files. The
        ' page is tied to changes in any of them.
        If (Not ASP.editor_system_globaliprestrictions_aspx.__initialized) Then
            Dim arr(3) As String
            arr(0) = "~/editor/system/GlobalIPRestrictions.aspx"
            arr(1) = "~/editor/builder/mp_editor.master"
            arr(2) = "~/editor/builder/mp_editor.master.vb"
            arr(3) = "~/editor/system/GlobalIPRestrictions.aspx.vb"
            ASP.editor_system_globaliprestrictions_aspx.__fileDependencies = Me.GetWrappedFileDependencies(arr)
            ASP.editor_system_globaliprestrictions_aspx.__initialized = true
        End If
        ' ScriptTimeout is measured in seconds and is set again on every instance, not once per
        ' type.
        Me.Server.ScriptTimeout = 30000000
    End Sub
    
    ''' <summary>
    ''' Returning False turns off matching handlers to events by method name. Any Page_Load-style
    ''' handler must be attached explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return false
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControl__control2() As Global.System.Web.UI.LiteralControl
        Dim __ctrl As Global.System.Web.UI.LiteralControl
        __ctrl = New Global.System.Web.UI.LiteralControl(""&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"        <style type="&Global.Microsoft.VisualBasic.ChrW(34)&"text/css"&Global.Microsoft.VisualBasic.ChrW(34)&">"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"        .ip { display: inline-block; border: solid 1px silver; padding: 2px; margin: 0 2px; borde"& _ 
                "r-radius: 3px; }"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"        .number { color: silver; margin: 0 4px; }"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"        .remove { cursor:"& _ 
                " pointer; vertical-align: middle; }"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"        .hint { display:block; line-height:18px; color:firebrick; background:url(../"& _ 
                "../skins/default/images/ico16_play.png) no-repeat 2px 50%; padding:0 0 3px 24px; }"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    </style>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    ")
        __ctrl.TemplateControl = Me
        ' The tracing call passes the control, no extra object, two numbers and a flag. The flag
        ' is True for literals and False for the labels and the grid, and the call does nothing
        ' when the helper was not found.
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 271, 449, true)
        Return __ctrl
    End Function
    
    ''' <summary>
    ''' Type.GetType is called with throwOnError False, so a missing tracing assembly yields Nothing
    ''' instead of an exception. GetMethod likewise returns Nothing for an unknown name, and both
    ''' cases leave tracing off.
    ''' </summary>
    Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As Global.System.Reflection.MethodInfo
        Dim type As Global.System.Type = Global.System.Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", false, false)
        If (Not (type) Is Nothing) Then 
            Return type.GetMethod(helperName)
        End If
        Return Nothing
    End Function
    
    ''' <summary>
    ''' A shared initializer, so the reflection lookup runs once per type rather than once per
    ''' request.
    ''' </summary>
    Private Shared __PageInspector_SetTraceDataMethod As Global.System.Reflection.MethodInfo = ASP.editor_system_globaliprestrictions_aspx.__PageInspector_LoadHelper("SetTraceData")
    
    Private Sub __PageInspector_SetTraceData(ByVal ParamArray parameters() As Object)
        ' Invoke gets Nothing as its target, which only works because the helper method is looked
        ' up as a static member.
        If (Not (ASP.editor_system_globaliprestrictions_aspx.__PageInspector_SetTraceDataMethod) Is Nothing) Then 
            ASP.editor_system_globaliprestrictions_aspx.__PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControllbl_hint_01() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label
        __ctrl = New Global.System.Web.UI.WebControls.Label
        ' The field is assigned before the rest of the setup, so code working through lbl_hint_01
        ' reaches this same instance. Its CssClass "hint" matches the .hint rule in the style
        ' literal.
        Me.lbl_hint_01 = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(Me)
        __ctrl.ID = "lbl_hint_01"
        __ctrl.CssClass = "hint"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 720, 61, false)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControl__control3() As Global.System.Web.UI.LiteralControl
        Dim __ctrl As Global.System.Web.UI.LiteralControl
        ' A bare line break plus indentation, kept so the rendered markup keeps the spacing
        ' between labels.
        __ctrl = New Global.System.Web.UI.LiteralControl(""&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    ")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 781, 6, true)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControllbl_hint_02() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label
        __ctrl = New Global.System.Web.UI.WebControls.Label
        ' Same pattern as the first hint label, backing the lbl_hint_02 field.
        Me.lbl_hint_02 = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(Me)
        __ctrl.ID = "lbl_hint_02"
        __ctrl.CssClass = "hint"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 787, 61, false)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControl__control4() As Global.System.Web.UI.LiteralControl
        Dim __ctrl As Global.System.Web.UI.LiteralControl
        __ctrl = New Global.System.Web.UI.LiteralControl(""&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    ")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 848, 6, true)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControllbl_hint_03() As Global.System.Web.UI.WebControls.Label
        Dim __ctrl As Global.System.Web.UI.WebControls.Label
        __ctrl = New Global.System.Web.UI.WebControls.Label
        ' Same pattern again, backing the lbl_hint_03 field; all three hints share the hint style.
        Me.lbl_hint_03 = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(Me)
        __ctrl.ID = "lbl_hint_03"
        __ctrl.CssClass = "hint"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 854, 61, false)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControl__control5() As Global.System.Web.UI.LiteralControl
        Dim __ctrl As Global.System.Web.UI.LiteralControl
        ' Adds an HTML line break so the grid starts below the three hint labels.
        __ctrl = New Global.System.Web.UI.LiteralControl(""&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    <br />"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    ")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 915, 18, true)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControlrGrid() As Global.Telerik.Web.UI.RadGrid
        Dim __ctrl As Global.Telerik.Web.UI.RadGrid
        __ctrl = New Global.Telerik.Web.UI.RadGrid
        ' Only the ID and the theme skin are set here. Columns, data and behaviour are left for
        ' code that works through the rGrid field.
        Me.rGrid = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(Me)
        __ctrl.ID = "rGrid"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 933, 46, false)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function __BuildControl__control6() As Global.System.Web.UI.LiteralControl
        Dim __ctrl As Global.System.Web.UI.LiteralControl
        __ctrl = New Global.System.Web.UI.LiteralControl(""&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10))
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 979, 2, true)
        Return __ctrl
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub __BuildControlContent1(ByVal __ctrl As Global.System.Web.UI.Control)
        Dim __parser As Global.System.Web.UI.IParserAccessor
        __parser = CType(__ctrl,Global.System.Web.UI.IParserAccessor)
        __parser.AddParsedSubObject(Me.__BuildControl__control2)
        __parser.AddParsedSubObject(Me.__BuildControllbl_hint_01)
        __parser.AddParsedSubObject(Me.__BuildControl__control3)
        __parser.AddParsedSubObject(Me.__BuildControllbl_hint_02)
        __parser.AddParsedSubObject(Me.__BuildControl__control4)
        __parser.AddParsedSubObject(Me.__BuildControllbl_hint_03)
        __parser.AddParsedSubObject(Me.__BuildControl__control5)
        __parser.AddParsedSubObject(Me.__BuildControlrGrid)
        __parser.AddParsedSubObject(Me.__BuildControl__control6)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub __BuildControlTree(ByVal __ctrl As editor_system_globaliprestrictions_aspx)
        Dim __parser As Global.System.Web.UI.IParserAccessor
        __parser = CType(__ctrl,Global.System.Web.UI.IParserAccessor)
        __ctrl.Title = ""
        ' The master page must be set while the tree is built, before the content is merged.
        ' Setting it later in the lifecycle is not allowed.
        __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
        __ctrl.InitializeCulture()
        ' The content template is registered under "cph_01" and later instantiated into the master
        ' page placeholder with that ID. The builder delegate is only called then, not here.
        Me.AddContentTemplate("cph_01", New Global.System.Web.UI.CompiledTemplateBuilder(AddressOf Me.__BuildControlContent1))
        ' This trailing literal goes on the page itself, not into the content template.
        __parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(""&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)))
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub FrameworkInitialize()
        ' The base initialization runs first. Building the tree before adding the dependencies keeps
        ' the page state complete before any request processing.
        MyBase.FrameworkInitialize
        Me.__BuildControlTree(Me)
        ' Uses the shared list the constructor filled.
        Me.AddWrappedFileDependencies(ASP.editor_system_globaliprestrictions_aspx.__fileDependencies)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Function GetTypeHashCode() As Integer
        ' Returns a fixed constant for this page type, not a value computed from its contents.
        Return 574065206
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
        ' Passes the context straight to the base handler, which runs FrameworkInitialize and the
        ' rest of the page lifecycle.
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
