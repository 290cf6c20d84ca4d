' Stand-in for Telerik's RadGrid columns (Telerik.Web.UI): each fills its cell in every data row.
Public MustInherit Class GridColumn
    Private _uniqueName As String = ""

    Public Property UniqueName As String
        Get
            Return If(_uniqueName = "", DefaultUniqueName, _uniqueName)
        End Get
        Set(value As String)
            _uniqueName = value
        End Set
    End Property

    Public Property HeaderText As String = ""
    ' An invisible column keeps its cells, which are not rendered; Display False renders them hidden.
    Public Property Visible As Boolean = True
    Public Property Display As Boolean = True
    Public ReadOnly Property HeaderStyle As New TableItemStyle
    Public ReadOnly Property ItemStyle As New TableItemStyle
    Public Property OwnerTableView As GridTableView

    Protected Overridable ReadOnly Property DefaultUniqueName As String
        Get
            Return ""
        End Get
    End Property

    ' Adds the cell's controls; runs again for every postback that rebuilds the rows.
    Friend Overridable Sub InitializeCell(cell As TableCell, item As GridItem)
    End Sub

    ' Puts the row's values in the cell when the grid binds.
    Friend Overridable Sub FillCell(cell As TableCell, item As GridItem, row As Object)
    End Sub

    Friend Overridable Sub ExtractValues(values As IDictionary, cell As TableCell)
    End Sub

    Protected Shared Function Editing(item As GridItem) As Boolean
        Return item.IsInEditMode AndAlso item.OwnerTableView.EditsInPlace
    End Function

    Protected Shared Function IsEmpty(value As Object) As Boolean
        Return value Is Nothing OrElse TypeOf value Is DBNull
    End Function

    Friend Shared Function MakeButton(type As GridButtonColumnType, commandName As String, commandArgument As String, text As String, imageUrl As String, confirmText As String) As WebControl
        Dim b As IButtonControl
        Select Case type
            Case GridButtonColumnType.ImageButton
                b = New ImageButton With {.ImageUrl = imageUrl, .AlternateText = text, .ToolTip = text}
            Case GridButtonColumnType.PushButton
                b = New Button With {.Text = text}
            Case Else
                b = New LinkButton With {.Text = text}
        End Select
        b.CommandName = commandName
        b.CommandArgument = commandArgument
        b.CausesValidation = False
        Dim c = CType(b, WebControl)
        If confirmText <> "" Then c.Attributes("onclick") = "if(!confirm('" & HttpUtility.JavaScriptStringEncode(confirmText) & "'))return false;"
        Return c
    End Function
End Class

' Shows the field's value (DataFormatString, "&nbsp;" when empty); a TextBox in in-place edit mode.
Public Class GridBoundColumn
    Inherits GridColumn

    Public Property DataField As String = ""
    Public Property DataFormatString As String = "{0}"
    Public Property [ReadOnly] As Boolean

    Protected Overrides ReadOnly Property DefaultUniqueName As String
        Get
            Return DataField
        End Get
    End Property

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        If Editing(item) AndAlso Not [ReadOnly] Then cell.Controls.Add(New TextBox)
    End Sub

    Friend Overrides Sub FillCell(cell As TableCell, item As GridItem, row As Object)
        Dim value = ValueOfRow(row)
        Dim tb = cell.Controls.OfType(Of TextBox).FirstOrDefault()
        If tb IsNot Nothing Then
            tb.Text = If(IsEmpty(value), "", Convert.ToString(value))
        Else
            Dim text = If(IsEmpty(value), "", String.Format(DataFormatString, value))
            cell.Text = If(text = "", "&nbsp;", text)
        End If
    End Sub

    Friend Overrides Sub ExtractValues(values As IDictionary, cell As TableCell)
        Dim tb = cell.Controls.OfType(Of TextBox).FirstOrDefault()
        If tb IsNot Nothing Then values(DataField) = tb.Text
    End Sub

    Private Function ValueOfRow(row As Object) As Object
        Return GridTableView.ValueOf(row, DataField)
    End Function
End Class

' A CheckBox showing a Boolean field; enabled only in in-place edit mode.
Public Class GridCheckBoxColumn
    Inherits GridColumn

    Public Property DataField As String = ""
    Public Property [ReadOnly] As Boolean

    Protected Overrides ReadOnly Property DefaultUniqueName As String
        Get
            Return DataField
        End Get
    End Property

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        cell.Controls.Add(New CheckBox With {.Enabled = Editing(item) AndAlso Not [ReadOnly]})
    End Sub

    Friend Overrides Sub FillCell(cell As TableCell, item As GridItem, row As Object)
        Dim value = GridTableView.ValueOf(row, DataField)
        CType(cell.Controls(0), CheckBox).Checked = Not IsEmpty(value) AndAlso CBool(value)
    End Sub

    Friend Overrides Sub ExtractValues(values As IDictionary, cell As TableCell)
        Dim cb = CType(cell.Controls(0), CheckBox)
        If cb.Enabled Then values(DataField) = cb.Checked
    End Sub
End Class

' A button raising CommandName for its row (cell.Controls(0) is the button); ConfirmText asks first.
Public Class GridButtonColumn
    Inherits GridColumn

    Public Property CommandName As String = ""
    Public Property CommandArgument As String = ""
    Public Property Text As String = ""
    Public Property ImageUrl As String = ""
    Public Property ButtonType As GridButtonColumnType
    Public Property ConfirmText As String = ""

    Protected Overrides ReadOnly Property DefaultUniqueName As String
        Get
            Return CommandName
        End Get
    End Property

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        If item.ItemIndex >= 0 Then cell.Controls.Add(MakeButton(ButtonType, CommandName, CommandArgument, Text, ImageUrl, ConfirmText))
    End Sub
End Class

' Edit button; Update (PerformInsert on the insert row) and Cancel in in-place edit mode.
' CommandName is the stand-in's: the name the edit button raises (Telerik's is always "Edit");
' the grid puts the row in edit mode for it as for "Edit".
Public Class GridEditCommandColumn
    Inherits GridColumn

    Public Property CommandName As String = "Edit"
    Public Property ButtonType As GridButtonColumnType
    Public Property EditText As String = "Edit"
    Public Property UpdateText As String = "Update"
    Public Property InsertText As String = "Insert"
    Public Property CancelText As String = "Cancel"
    Public Property EditImageUrl As String = ""
    Public Property UpdateImageUrl As String = ""
    Public Property InsertImageUrl As String = ""
    Public Property CancelImageUrl As String = ""

    Protected Overrides ReadOnly Property DefaultUniqueName As String
        Get
            Return "EditCommandColumn"
        End Get
    End Property

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        If Editing(item) Then
            If item.ItemIndex < 0 Then
                cell.Controls.Add(MakeButton(ButtonType, "PerformInsert", "", InsertText, If(InsertImageUrl = "", UpdateImageUrl, InsertImageUrl), ""))
            Else
                cell.Controls.Add(MakeButton(ButtonType, "Update", "", UpdateText, UpdateImageUrl, ""))
            End If
            cell.Controls.Add(New LiteralControl(" "))
            cell.Controls.Add(MakeButton(ButtonType, "Cancel", "", CancelText, CancelImageUrl, ""))
        ElseIf item.ItemIndex >= 0 Then
            cell.Controls.Add(MakeButton(ButtonType, CommandName, "", EditText, EditImageUrl, ""))
        End If
    End Sub
End Class

Public Class GridTemplateColumn
    Inherits GridColumn

    Public Property ItemTemplate As ITemplate
    Public Property EditItemTemplate As ITemplate

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        Dim t = If(Editing(item) AndAlso EditItemTemplate IsNot Nothing, EditItemTemplate, ItemTemplate)
        If t IsNot Nothing Then t.InstantiateIn(cell)
    End Sub

    Friend Overrides Sub FillCell(cell As TableCell, item As GridItem, row As Object)
        cell.DataBind()
    End Sub
End Class
