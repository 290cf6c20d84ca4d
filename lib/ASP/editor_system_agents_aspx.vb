' Sets up the agents editor page at run time by building its control tree in code. The constructor
' records the page's virtual path and, on first construction only, wraps the list of files the
' page depends on. FrameworkInitialize then builds the tree and attaches those dependencies. The
' tree links the master page and registers a template for placeholder "cph_01". When that template
' is filled, it adds a leading literal, the hidden field, an opening table literal, the grid and a
' closing literal, in that order, so the grid lands inside the table cell. Each control builder
' also stores its control in the matching inherited field, so the base class's code can reach it.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_system_agents_aspx
        Inherits Global.editor_system_agents

        ''' <summary>
        ''' Shared across all instances, so the dependency list below is built on the first
        ''' construction only and reused after that.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/system/agents.aspx"
            If Not __initialized Then
                ' A VB array bound of 3 gives four slots, indexes 0 to 3.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/system/agents.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/system/agents.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs on every construction, not just the first; the value is in seconds.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' False turns off name-based wiring of page events such as Page_Load, so handlers must be
        ''' attached explicitly, for example with Handles clauses.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & "    ")
            literal.TemplateControl = Me
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhid_showPasswords() As HiddenField
            Dim hiddenField As New HiddenField()
            ' Stores the new control in the inherited field so code in the base class sees this
            ' instance.
            Me.hid_showPasswords = hiddenField
            hiddenField.TemplateControl = Me
            hiddenField.ID = "hid_showPasswords"
            Return hiddenField
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    <table cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "        <tr>" & vbCrLf & "            <td>")
            literal.TemplateControl = Me
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrGrid() As Telerik.Web.UI.RadGrid
            Dim grid As New Telerik.Web.UI.RadGrid()
            Me.rGrid = grid
            grid.TemplateControl = Me
            ' Applies the stylesheet theme skin before the ID and other settings are made.
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "rGrid"
            Return grid
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As LiteralControl
            Dim literal As New LiteralControl("</td>" & vbCrLf & "        </tr>" & vbCrLf & "    </table>" & vbCrLf & vbCrLf)
            literal.TemplateControl = Me
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim literalStart As LiteralControl = Me.__BuildControl__control2()
            Dim hiddenField As HiddenField
            Dim literalTable As LiteralControl
            Dim grid As Telerik.Web.UI.RadGrid
            Dim literalEnd As LiteralControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(literalStart)
            hiddenField = Me.__BuildControlhid_showPasswords()
            parser.AddParsedSubObject(hiddenField)
            literalTable = Me.__BuildControl__control3()
            parser.AddParsedSubObject(literalTable)
            grid = Me.__BuildControlrGrid()
            parser.AddParsedSubObject(grid)
            literalEnd = Me.__BuildControl__control4()
            parser.AddParsedSubObject(literalEnd)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_system_agents_aspx)
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            Me.InitializeCulture()
            ' The name must match the ContentPlaceHolder ID in the master page, or the content has
            ' no place to go.
            Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' Base initialization runs first, then the tree is built, then the dependencies
            ' captured in the constructor are attached.
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' A fixed value that ASP.NET uses to identify this page type, for example in view
            ' state.
            Return -1805053573
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
