' Stand-in for Telerik's RadGrid (Telerik.Web.UI): the grid, its table views and their settings.
' Plain postbacks stand in for Telerik's AJAX: a postback rebuilds the rows from view state, and a
' command (edit, insert, update, cancel, page, delete) rebinds through NeedDataSource.
Imports System.ComponentModel

<ParseChildren(True), PersistChildren(False)>
Public Class RadGrid
    Inherits WebControl
    Implements INamingContainer, IPostBackEventHandler

    Private ReadOnly _detailSources As New Dictionary(Of GridTableView, IEnumerable)
    Private _bound, _rebindPending As Boolean

    Public Event NeedDataSource As EventHandler(Of GridNeedDataSourceEventArgs)
    Public Event ColumnCreated As EventHandler(Of GridColumnCreatedEventArgs)
    Public Event ItemCreated As EventHandler(Of GridItemEventArgs)
    Public Event ItemDataBound As EventHandler(Of GridItemEventArgs)
    ''' <summary>
    ''' Telerik's RadGrid also raises EditCommand, UpdateCommand, InsertCommand, DeleteCommand,
    ''' CancelCommand and PageIndexChanged after ItemCommand. This stub declares none of them, so a
    ''' page can handle those commands only in ItemCommand.
    ''' </summary>
    Public Event ItemCommand As EventHandler(Of GridCommandEventArgs)

    Public Sub New()
        MasterTableView = New GridTableView(Me) With {.ID = "ctl00"}
        Controls.Add(MasterTableView)
    End Sub

    Public ReadOnly Property MasterTableView As GridTableView
    Public Property DataSource As Object
    Public Property Skin As String = "Default"
    Public Property AllowPaging As Boolean
    Public Property PageSize As Integer = 10
    Public Property AutoGenerateColumns As Boolean = True
    Public ReadOnly Property ClientSettings As New GridClientSettings
    ' Hierarchical indexes of the rows in edit mode: "3" for a master row, "3:0_1" for a detail row.
    Public ReadOnly Property EditIndexes As New List(Of String)

    Public Sub Rebind()
        _rebindPending = False
        _detailSources.Clear()
        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs(False))
        MasterTableView.Bind(Resolve(DataSource, MasterTableView.DataMember), Nothing)
        _bound = True
    End Sub

    ' A detail level asks for its data once per binding; its rows are picked by ParentTableRelation.
    Friend Function DetailSource(definition As GridTableView) As IEnumerable
        If Not _detailSources.ContainsKey(definition) Then
            ' Telerik raises DetailTableDataBind for a detail table. This stub has no such event:
            ' it raises NeedDataSource again with a flag, then takes the member table from the
            ' same DataSource.
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs(True))
            _detailSources(definition) = Resolve(DataSource, definition.DataMember)
        End If
        Return _detailSources(definition)
    End Function

    Friend Shared Function Resolve(source As Object, member As String) As IEnumerable
        Dim ds = TryCast(source, DataSet)
        If ds IsNot Nothing Then source = If(ds.Tables.Contains(member), ds.Tables(member), If(ds.Tables.Count > 0, ds.Tables(0), Nothing))
        If TypeOf source Is IListSource Then source = CType(source, IListSource).GetList()
        Return TryCast(source, IEnumerable)
    End Function

    Friend Sub RaiseColumnCreated(e As GridColumnCreatedEventArgs)
        RaiseEvent ColumnCreated(Me, e)
    End Sub

    Friend Sub RaiseItemCreated(e As GridItemEventArgs)
        RaiseEvent ItemCreated(Me, e)
    End Sub

    Friend Sub RaiseItemDataBound(e As GridItemEventArgs)
        RaiseEvent ItemDataBound(Me, e)
    End Sub

    Friend Sub MarkBound()
        _bound = True
    End Sub

    Friend Sub RequestRebind()
        _rebindPending = True
    End Sub

    Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
        Dim e = TryCast(args, GridCommandEventArgs)
        If e Is Nothing Then Return False
        RaiseEvent ItemCommand(Me, e)
        If Not e.Canceled Then e.Item.OwnerTableView.PerformCommand(e)
        Return True
    End Function

    ' Client side: $find('<ClientID>').get_masterTableView().rebind() posts back to rebind the grid.
    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        RequestRebind()
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        If Not _bound OrElse _rebindPending Then Rebind()
        MyBase.OnPreRender(e)
        Page.ClientScript.GetPostBackEventReference(Me, "")
        ClientObjects.Register(Page)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ViewState("ei") = EditIndexes.ToArray()
        Return MyBase.SaveViewState()
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim ei = TryCast(ViewState("ei"), String())
        EditIndexes.Clear()
        If ei IsNot Nothing Then EditIndexes.AddRange(ei)
    End Sub

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        If CssClass = "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "RadGrid RadGrid_" & Skin)
        If Not Height.IsEmpty Then writer.AddStyleAttribute("overflow", "auto")
        writer.AddAttribute("data-radgrid", UniqueID)
        MyBase.AddAttributesToRender(writer)
    End Sub
End Class

Public MustInherit Class GridTableViewBase
    Inherits Control

    Friend _grid As RadGrid

    Public ReadOnly Property OwnerGrid As RadGrid
        Get
            Return _grid
        End Get
    End Property
End Class

' A table of the grid. MasterTableView and the DetailTables are definitions; under each master row
' a copy of every detail definition shows the detail rows that match it.
Public Class GridTableView
    Inherits GridTableViewBase
    Implements INamingContainer

    Friend Definition As GridTableView
    Friend ParentItem As GridItem
    Friend DetailIndex As Integer
    Private _columnsReady As Boolean
    Private ReadOnly _autoColumns As New List(Of GridColumn)
    Private _allowPaging, _autoGenerate As Boolean?
    Private _keys As New List(Of Hashtable)

    Public Sub New(ownerGrid As RadGrid)
        _grid = ownerGrid
        Definition = Me
        Columns = New GridColumnCollection
    End Sub

    Public Property Columns As GridColumnCollection
    Public Property DataKeyNames As String() = {}
    Public Property DataMember As String = ""
    Public Property CommandItemDisplay As GridCommandItemDisplay
    Public Property EditMode As GridEditMode
    Public Property EditFormSettings As New GridEditFormSettings
    Public Property PagerStyle As New GridPagerStyle
    ''' <summary>
    ''' This stub never reads HierarchyLoadMode. Every detail table is bound together with its
    ''' master row and hidden with display:none. In Telerik the mode decides when detail tables are
    ''' bound, and its default is ServerBind, which this enum lacks.
    ''' </summary>
    Public Property HierarchyLoadMode As GridChildLoadMode
    ''' <summary>
    ''' This stub reads neither GroupLoadMode nor GroupsDefaultExpanded. Groups here are only header
    ''' rows that cannot collapse, whereas Telerik groups expand and collapse.
    ''' </summary>
    Public Property GroupLoadMode As GridGroupLoadMode
    Public Property GroupsDefaultExpanded As Boolean = True
    Public Property GroupByExpressions As New List(Of GridGroupByExpression)
    Public Property DetailTables As New List(Of GridTableView)
    Public Property ParentTableRelation As New List(Of GridRelationFields)
    Public Property ShowHeader As Boolean = True
    Public Property Width As Unit
    Public Property NoMasterRecordsText As String = "No records to display."

    Public Property AllowPaging As Boolean
        Get
            Return If(_allowPaging, OwnerGrid.AllowPaging)
        End Get
        Set(value As Boolean)
            _allowPaging = value
        End Set
    End Property

    ''' <summary>
    ''' Here PageSize is read-only and always the grid's own value. In Telerik,
    ''' GridTableView.PageSize can be set for each table on its own.
    ''' </summary>
    Public ReadOnly Property PageSize As Integer
        Get
            Return OwnerGrid.PageSize
        End Get
    End Property

    Public Property AutoGenerateColumns As Boolean
        Get
            Return If(_autoGenerate, OwnerGrid.AutoGenerateColumns)
        End Get
        Set(value As Boolean)
            _autoGenerate = value
        End Set
    End Property

    Public Property IsItemInserted As Boolean
        Get
            Return CBool(If(ViewState("ins"), False))
        End Get
        Set(value As Boolean)
            ViewState("ins") = value
        End Set
    End Property

    Public Property CurrentPageIndex As Integer
        Get
            Return CInt(If(ViewState("cp"), 0))
        End Get
        Set(value As Integer)
            ViewState("cp") = value
        End Set
    End Property

    Public ReadOnly Property PageCount As Integer
        Get
            Return CInt(If(ViewState("pc"), 1))
        End Get
    End Property

    ' One Hashtable of DataKeyNames values per data row shown, indexed by the row's ItemIndex.
    Public ReadOnly Property DataKeyValues As List(Of Hashtable)
        Get
            Return _keys
        End Get
    End Property

    Public ReadOnly Property HasDetailTables As Boolean
        Get
            Return DetailTables.Count > 0
        End Get
    End Property

    Friend ReadOnly Property AllColumns As List(Of GridColumn)
        Get
            Return Definition.Columns.Concat(Definition._autoColumns).ToList()
        End Get
    End Property

    ' In EditForms mode a row is edited in its WebUserControl form (the only form type there is).
    Friend ReadOnly Property EditsInPlace As Boolean
        Get
            Return EditMode = GridEditMode.InPlace
        End Get
    End Property

    Public Sub Rebind()
        OwnerGrid.Rebind()
    End Sub

    Public Sub ExtractValuesFromItem(values As IDictionary, item As GridEditableItem)
        For i = 0 To item.Cells.Count - 1
            If item.ColumnOf(i) IsNot Nothing Then item.ColumnOf(i).ExtractValues(values, item.Cells(i))
        Next
    End Sub

    Friend Function HierIndex(index As Integer) As String
        Return If(ParentItem Is Nothing, CStr(index), ParentItem.ItemIndexHierarchical & ":" & DetailIndex & "_" & index)
    End Function

    ' The built-in commands, after ItemCommand: each changes the view's state and rebinds the grid.
    Friend Sub PerformCommand(e As GridCommandEventArgs)
        Dim item = e.Item
        Select Case e.CommandName
            Case "InitInsert"
                IsItemInserted = True
            Case "PerformInsert", "Update", "Cancel"
                If item.ItemIndex < 0 Then IsItemInserted = False Else item.Edit = False
            Case "Page"
                Select Case CStr(e.CommandArgument)
                    Case "Next" : CurrentPageIndex += 1
                    Case "Prev" : CurrentPageIndex -= 1
                    Case Else : CurrentPageIndex = CInt(e.CommandArgument) - 1
                End Select
            Case "Delete", "RebindGrid"
            Case Else
                If e.CommandName <> "Edit" AndAlso Not Columns.OfType(Of GridEditCommandColumn).Any(Function(c) c.CommandName = e.CommandName) Then Return
                If item.ItemIndex < 0 Then Return
                item.Edit = True
        End Select
        OwnerGrid.RequestRebind()
    End Sub

    ' Auto-generated columns are made once a request, from the data or from view state, and then
    ' ColumnCreated is raised for every column of the definition.
    Private Sub EnsureColumns(fields As IEnumerable(Of String))
        Dim d = Definition
        If d._columnsReady Then Return
        d._columnsReady = True
        If d.AutoGenerateColumns Then
            For Each f In fields
                d._autoColumns.Add(New GridBoundColumn With {.DataField = f, .HeaderText = f})
            Next
        End If
        For Each c In d.Columns.Concat(d._autoColumns).ToArray()
            OwnerGrid.RaiseColumnCreated(New GridColumnCreatedEventArgs(d))
        Next
    End Sub

    Friend Sub Bind(source As IEnumerable, parentRow As Object)
        Dim rows As List(Of Object) = If(source Is Nothing, New List(Of Object), source.Cast(Of Object).ToList())
        Dim fields = FieldsOf(source, rows)
        ViewState("a") = fields.ToArray()
        EnsureColumns(fields)
        If parentRow IsNot Nothing Then
            For Each rel In ParentTableRelation
                Dim r = rel, key = Convert.ToString(ValueOf(parentRow, rel.MasterKeyField))
                rows = rows.Where(Function(x) Convert.ToString(ValueOf(x, r.DetailKeyField)) = key).ToList()
            Next
        End If

        Dim groupFields As List(Of GridGroupByField) = Nothing, labelFields As List(Of GridGroupByField) = Nothing
        If GroupByExpressions.Count > 0 AndAlso GroupByExpressions(0).GroupByFields.Count > 0 Then
            groupFields = GroupByExpressions(0).GroupByFields
            labelFields = If(GroupByExpressions(0).SelectFields.Count > 0, GroupByExpressions(0).SelectFields, groupFields)
            Dim ordered = rows.OrderBy(Function(x) GroupKey(x, groupFields(0)), Comparer(Of Object).Default)
            For Each f In groupFields.Skip(1)
                Dim g = f
                ordered = ordered.ThenBy(Function(x) GroupKey(x, g), Comparer(Of Object).Default)
            Next
            rows = ordered.ToList()
        End If

        Dim size = Math.Max(1, PageSize)
        Dim pages = If(AllowPaging, Math.Max(1, CInt(Math.Ceiling(rows.Count / size))), 1)
        ViewState("pc") = pages
        CurrentPageIndex = Math.Min(Math.Max(0, CurrentPageIndex), pages - 1)
        If AllowPaging Then rows = rows.Skip(CurrentPageIndex * size).Take(size).ToList()

        _keys = rows.Select(Function(x) KeysOf(x)).ToList()
        ViewState("dk") = New ArrayList(_keys)

        Dim kinds As New List(Of String)
        If CommandItemDisplay = GridCommandItemDisplay.Top Then kinds.Add("C")
        If pages > 1 AndAlso PagerStyle.Position <> GridPagerPosition.Bottom Then kinds.Add("P")
        If ShowHeader Then kinds.Add("H")
        If IsItemInserted Then kinds.Add(If(EditsInPlace, "I", "F"))
        Dim group As String = Nothing
        For i = 0 To rows.Count - 1
            If labelFields IsNot Nothing AndAlso GroupText(rows(i), labelFields) <> group Then
                group = GroupText(rows(i), labelFields)
                kinds.Add("G" & group)
            End If
            Dim edit = OwnerGrid.EditIndexes.Contains(HierIndex(i))
            kinds.Add(If(edit, "X", "D"))
            If HasDetailTables Then kinds.Add("N")
            If edit AndAlso Not EditsInPlace Then kinds.Add("E")
        Next
        If rows.Count = 0 Then kinds.Add("R")
        If pages > 1 AndAlso PagerStyle.Position <> GridPagerPosition.Top Then kinds.Add("P")
        ViewState("k") = kinds.ToArray()

        Controls.Clear()
        ClearChildViewState()
        Build(kinds, rows)
    End Sub

    ' On a postback the rows come back from view state, without data, before the postback events.
    Protected Overrides Sub LoadViewState(savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim kinds = TryCast(ViewState("k"), String())
        If kinds Is Nothing Then Return
        _keys = CType(ViewState("dk"), ArrayList).Cast(Of Hashtable).ToList()
        EnsureColumns(CType(ViewState("a"), String()))
        Build(kinds, Nothing)
        OwnerGrid.MarkBound()
    End Sub

    ' Builds the rows the kinds name: C command, P pager, H header, G group header, R no records,
    ' D data row, X data row in edit mode, I insert row, E/F edit/insert form, N nested detail tables.
    Private Sub Build(kinds As IList(Of String), rows As List(Of Object))
        Dim index = 0, row As Object = Nothing
        For Each k In kinds
            Dim item As GridItem
            Select Case k(0)
                Case "C"c
                    item = AddItem(New GridCommandItem, "rgCommandRow", -1)
                    item.AddSpanCell().Controls.Add(New LinkButton With {.Text = "Add new record", .CommandName = "InitInsert"})
                Case "P"c
                    item = AddItem(New GridPagerItem, "rgPager", -1)
                    Dim cell = item.AddSpanCell()
                    AddPageLink(cell, "&lt;", "Prev", CurrentPageIndex > 0)
                    For p = 1 To PageCount
                        AddPageLink(cell, CStr(p), CStr(p), p - 1 <> CurrentPageIndex)
                    Next
                    AddPageLink(cell, "&gt;", "Next", CurrentPageIndex < PageCount - 1)
                Case "H"c
                    item = AddItem(New GridHeaderItem, "rgHeader", -1)
                    For Each c In AllColumns
                        Dim th As New TableHeaderCell With {.Text = If(c.HeaderText = "", "&nbsp;", c.HeaderText)}
                        th.MergeStyle(c.HeaderStyle)
                        item.AddCell(c, th)
                    Next
                Case "G"c
                    item = AddItem(New GridGroupHeaderItem, "rgGroupHeader", -1)
                    item.AddSpanCell().Text = k.Substring(1)
                Case "R"c
                    item = AddItem(New GridNoRecordsItem, "rgNoRecords", -1)
                    item.AddSpanCell().Text = NoMasterRecordsText
                Case "E"c, "F"c
                    item = AddItem(New GridEditFormItem With {.IsInEditMode = True}, "rgEditForm", If(k = "E", index - 1, -1))
                    Dim form = Page.LoadControl(EditFormSettings.UserControlName)
                    form.ID = "EditFormControl"
                    item.AddSpanCell().Controls.Add(form)
                Case "N"c
                    item = AddItem(New GridNestedViewItem, "rgNestedRow", index - 1)
                    item.Style("display") = "none"
                    Dim cell = item.AddSpanCell()
                    For d = 0 To DetailTables.Count - 1
                        cell.Controls.Add(NewDetailView(DetailTables(d), item, d))
                    Next
                Case Else
                    Dim insert = k = "I"
                    If Not insert AndAlso rows IsNot Nothing Then row = rows(index)
                    item = AddItem(New GridDataItem With {.IsInEditMode = k <> "D", .DataItem = If(insert, Nothing, row)}, If(index Mod 2 = 0, "rgRow", "rgAltRow"), If(insert, -1, index))
                    If Not insert Then index += 1
                    For Each c In AllColumns
                        Dim td As New TableCell
                        td.MergeStyle(c.ItemStyle)
                        item.AddCell(c, td)
                        c.InitializeCell(td, item)
                    Next
            End Select
            OwnerGrid.RaiseItemCreated(New GridItemEventArgs(item))
            If rows Is Nothing Then Continue For
            If TypeOf item Is GridNestedViewItem Then
                For Each v In item.Cells(0).Controls.OfType(Of GridTableView).ToArray()
                    v.Bind(OwnerGrid.DetailSource(v.Definition), row)
                Next
            ElseIf TypeOf item Is GridDataItem AndAlso item.ItemIndex >= 0 Then
                For i = 0 To item.Cells.Count - 1
                    item.ColumnOf(i).FillCell(item.Cells(i), item, row)
                Next
            End If
            OwnerGrid.RaiseItemDataBound(New GridItemEventArgs(item))
        Next
    End Sub

    Private Function AddItem(item As GridItem, css As String, index As Integer) As GridItem
        item.ID = "ctl" & Controls.Count.ToString("00")
        item.CssClass = css
        item.ItemIndex = index
        item.OwnerTableView = Me
        Controls.Add(item)
        Return item
    End Function

    Private Shared Sub AddPageLink(cell As TableCell, text As String, argument As String, enabled As Boolean)
        cell.Controls.Add(New LinkButton With {.Text = text, .CommandName = "Page", .CommandArgument = argument, .Enabled = enabled, .CssClass = If(enabled, "", "rgCurrentPage")})
        cell.Controls.Add(New LiteralControl(" "))
    End Sub

    Private Function NewDetailView(def As GridTableView, parent As GridItem, index As Integer) As GridTableView
        Return New GridTableView(OwnerGrid) With {.Definition = def, .ParentItem = parent, .DetailIndex = index, .ID = "ctl" & index.ToString("00"),
            .Columns = def.Columns, .DataKeyNames = def.DataKeyNames, .DataMember = def.DataMember, .CommandItemDisplay = def.CommandItemDisplay,
            .EditMode = def.EditMode, .EditFormSettings = def.EditFormSettings, .PagerStyle = def.PagerStyle, .GroupByExpressions = def.GroupByExpressions,
            .DetailTables = def.DetailTables, .ParentTableRelation = def.ParentTableRelation, .ShowHeader = def.ShowHeader, .Width = def.Width,
            .NoMasterRecordsText = def.NoMasterRecordsText, ._allowPaging = def._allowPaging, ._autoGenerate = def._autoGenerate}
    End Function

    Private Function KeysOf(row As Object) As Hashtable
        Dim h As New Hashtable
        For Each k In DataKeyNames
            h(k) = DataBinder.GetPropertyValue(row, k)
        Next
        Return h
    End Function

    ' Nothing also for a field the row lacks (a command column that the page fills in ItemDataBound).
    Friend Shared Function ValueOf(row As Object, field As String) As Object
        If row Is Nothing OrElse String.IsNullOrEmpty(field) OrElse TypeDescriptor.GetProperties(row).Find(field, True) Is Nothing Then Return Nothing
        Return DataBinder.GetPropertyValue(row, field)
    End Function

    Private Shared Function GroupKey(row As Object, field As GridGroupByField) As Object
        Dim v = ValueOf(row, field.FieldName)
        Return If(TypeOf v Is DBNull, Nothing, v)
    End Function

    Private Shared Function GroupText(row As Object, fields As List(Of GridGroupByField)) As String
        Return String.Join("; ", fields.Select(Function(f) If(f.HeaderText = "", f.FieldName, f.HeaderText) & ": " &
                                                          String.Format(If(f.FormatString = "", "{0}", f.FormatString), ValueOf(row, f.FieldName))))
    End Function

    ' The fields of simple type that the rows have, for auto-generated columns.
    Private Shared Function FieldsOf(source As IEnumerable, rows As List(Of Object)) As List(Of String)
        Dim props As PropertyDescriptorCollection = Nothing
        If TypeOf source Is ITypedList Then
            props = CType(source, ITypedList).GetItemProperties(Nothing)
        ElseIf rows.Count > 0 Then
            props = TypeDescriptor.GetProperties(rows(0))
        ElseIf source IsNot Nothing Then
            Dim t = source.GetType().GetInterfaces().FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )))
            If t IsNot Nothing Then props = TypeDescriptor.GetProperties(t.GetGenericArguments()(0))
        End If
        Dim fields As New List(Of String)
        If props Is Nothing Then Return fields
        For Each p As PropertyDescriptor In props
            Dim t = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            If t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Date) OrElse t Is GetType(Decimal) OrElse t Is GetType(Guid) OrElse t Is GetType(TimeSpan) Then fields.Add(p.Name)
        Next
        Return fields
    End Function

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
        writer.AddAttribute(HtmlTextWriterAttribute.Class, If(ParentItem Is Nothing, "rgMasterTable", "rgDetailTable"))
        If Not Width.IsEmpty Then writer.AddStyleAttribute(HtmlTextWriterStyle.Width, Width.ToString())
        writer.RenderBeginTag(HtmlTextWriterTag.Table)
        RenderChildren(writer)
        writer.RenderEndTag()
    End Sub
End Class

Public Class GridColumnCollection
    Inherits System.Collections.ObjectModel.Collection(Of GridColumn)
End Class

Public Class GridEditFormSettings
    Public Property EditFormType As GridEditFormType
    Public Property UserControlName As String = ""
    Public Property ColumnNumber As Integer = 1
End Class

' Only the pager's position is followed; it always shows previous, page numbers and next.
Public Class GridPagerStyle
    Public Property Mode As GridPagerMode
    Public Property Position As GridPagerPosition
End Class

Public Class GridClientSettings
    Public ReadOnly Property Selecting As New GridClientSelectingSettings
End Class

Public Class GridClientSelectingSettings
    Public Property AllowRowSelect As Boolean
End Class

Public Class GridRelationFields
    Public Property MasterKeyField As String = ""
    Public Property DetailKeyField As String = ""
End Class

Public Class GridGroupByExpression
    Public ReadOnly Property GroupByFields As New List(Of GridGroupByField)
    Public ReadOnly Property SelectFields As New List(Of GridGroupByField)
End Class

Public Class GridGroupByField
    Public Property FieldName As String = ""
    Public Property HeaderText As String = ""
    Public Property FormatString As String = ""
End Class

''' <summary>
''' Telerik also has Bottom and TopAndBottom, which this stub lacks, so here the command item can
''' only be hidden or shown at the top.
''' </summary>
Public Enum GridCommandItemDisplay
    None
    Top
End Enum

''' <summary>
''' Telerik also has PopUp and Batch edit modes, which this stub lacks.
''' </summary>
Public Enum GridEditMode
    EditForms
    InPlace
End Enum

Public Enum GridEditFormType
    WebUserControl
End Enum

''' <summary>
''' Telerik also has LinkButton, its default, and PushButton. Here the only member is ImageButton,
''' so ButtonType defaults to ImageButton.
''' </summary>
Public Enum GridButtonColumnType
    ImageButton
End Enum

Public Enum GridPagerMode
    NextPrevAndNumeric
End Enum

''' <summary>
''' Telerik also has TopAndBottom. With only these two values, the pager here appears once, either
''' above or below the rows.
''' </summary>
Public Enum GridPagerPosition
    Bottom
    Top
End Enum

Public Enum GridChildLoadMode
    Client
End Enum

Public Enum GridGroupLoadMode
    Server
End Enum
