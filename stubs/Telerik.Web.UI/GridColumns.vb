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
    ' An invisible column keeps its cells, which are not rendered.
    Public Property Visible As Boolean = True
    Public ReadOnly Property HeaderStyle As New TableItemStyle
    Public ReadOnly Property ItemStyle As New TableItemStyle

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

    Friend Shared Function MakeButton(commandName As String, text As String, imageUrl As String, confirmText As String) As WebControl
        Dim b As New ImageButton With {.ImageUrl = imageUrl, .AlternateText = text, .ToolTip = text, .CommandName = commandName, .CausesValidation = False}
        If confirmText <> "" Then b.Attributes("onclick") = "if(!confirm('" & HttpUtility.JavaScriptStringEncode(confirmText) & "'))return false;"
        Return b
    End Function
End Class

' Shows the field's value ("&nbsp;" when empty); a TextBox in in-place edit mode.
Public Class GridBoundColumn
    Inherits GridColumn

    Public Property DataField As String = ""

    Protected Overrides ReadOnly Property DefaultUniqueName As String
        Get
            Return DataField
        End Get
    End Property

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        If Editing(item) Then cell.Controls.Add(New TextBox)
    End Sub

    Friend Overrides Sub FillCell(cell As TableCell, item As GridItem, row As Object)
        Dim value = ValueOfRow(row)
        Dim text = If(IsEmpty(value), "", Convert.ToString(value))
        Dim tb = cell.Controls.OfType(Of TextBox).FirstOrDefault()
        If tb IsNot Nothing Then
            tb.Text = text
        Else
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

    Protected Overrides ReadOnly Property DefaultUniqueName As String
        Get
            Return DataField
        End Get
    End Property

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        cell.Controls.Add(New CheckBox With {.Enabled = Editing(item)})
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
        If item.ItemIndex >= 0 Then cell.Controls.Add(MakeButton(CommandName, Text, ImageUrl, ConfirmText))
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
    Public Property CancelImageUrl As String = ""

    Protected Overrides ReadOnly Property DefaultUniqueName As String
        Get
            Return "EditCommandColumn"
        End Get
    End Property

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
        If Editing(item) Then
            If item.ItemIndex < 0 Then
                cell.Controls.Add(MakeButton("PerformInsert", InsertText, UpdateImageUrl, ""))
            Else
                cell.Controls.Add(MakeButton("Update", UpdateText, UpdateImageUrl, ""))
            End If
            cell.Controls.Add(New LiteralControl(" "))
            cell.Controls.Add(MakeButton("Cancel", CancelText, CancelImageUrl, ""))
        ElseIf item.ItemIndex >= 0 Then
            cell.Controls.Add(MakeButton(CommandName, EditText, EditImageUrl, ""))
        End If
    End Sub
End Class
