' Stand-in for Telerik's RadGrid rows (Telerik.Web.UI): each row is a naming container whose cells
' are found by the UniqueName of their column; commands from the controls in it bubble up to the grid.
Public Class GridItem
    Inherits TableRow
    Implements INamingContainer

    Private ReadOnly _columns As New List(Of GridColumn)

    Public Property ItemIndex As Integer
    Public Property OwnerTableView As GridTableView
    Public Property DataItem As Object
    Public Property IsInEditMode As Boolean

    ' The cell of the column with this UniqueName, or Nothing.
    Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
        Get
            Dim i = _columns.FindIndex(Function(c) c IsNot Nothing AndAlso c.UniqueName = columnUniqueName)
            Return If(i < 0, Nothing, Cells(i))
        End Get
    End Property

    Public ReadOnly Property ItemIndexHierarchical As String
        Get
            Return OwnerTableView.HierIndex(ItemIndex)
        End Get
    End Property

    ' Whether the row is listed in the grid's EditIndexes; takes effect at the next binding.
    Public Property Edit As Boolean
        Get
            Return OwnerTableView.OwnerGrid.EditIndexes.Contains(ItemIndexHierarchical)
        End Get
        Set(value As Boolean)
            Dim indexes = OwnerTableView.OwnerGrid.EditIndexes
            indexes.Remove(ItemIndexHierarchical)
            If value Then indexes.Add(ItemIndexHierarchical)
        End Set
    End Property

    Friend Function ColumnOf(cellIndex As Integer) As GridColumn
        Return _columns(cellIndex)
    End Function

    Friend Sub AddCell(column As GridColumn, cell As TableCell)
        Cells.Add(cell)
        _columns.Add(column)
    End Sub

    ' One cell across all columns (command, pager, group, edit form, nested rows).
    Friend Function AddSpanCell() As TableCell
        Dim cell As New TableCell
        AddCell(Nothing, cell)
        Return cell
    End Function

    Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
        If TypeOf args Is GridCommandEventArgs OrElse Not TypeOf args Is CommandEventArgs Then Return False
        RaiseBubbleEvent(Me, New GridCommandEventArgs(Me, CType(args, CommandEventArgs)))
        Return True
    End Function

    ' Cells of invisible columns are kept but not rendered; a table with detail tables gets a first
    ' column whose link shows or hides the nested row under a data row.
    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        Dim view = OwnerTableView
        Dim span = view.AllColumns.Where(Function(c) c.Visible).Count() + If(view.HasDetailTables, 1, 0)
        If view.HasDetailTables AndAlso Not (_columns.Count = 1 AndAlso _columns(0) Is Nothing) Then
            If TypeOf Me Is GridHeaderItem Then
                writer.Write("<th class=""rgExpandCol""></th>")
            ElseIf ItemIndex >= 0 Then
                writer.Write("<td class=""rgExpandCol""><a href=""#"" onclick=""var r=this.parentNode.parentNode.nextElementSibling;r.style.display=r.style.display=='none'?'':'none';return false;"">+</a></td>")
            Else
                writer.Write("<td></td>")
            End If
        End If
        For i = 0 To Cells.Count - 1
            Dim c = _columns(i)
            If c Is Nothing Then
                Cells(i).ColumnSpan = span
            ElseIf Not c.Visible Then
                Continue For
            End If
            Cells(i).RenderControl(writer)
        Next
    End Sub
End Class

Public Class GridEditableItem
    Inherits GridItem

    Public ReadOnly Property EditManager As GridEditManager
        Get
            Return New GridEditManager(Me)
        End Get
    End Property

    ' The row's value of a DataKeyNames field; Nothing for an insert row or before the keys exist.
    Public Function GetDataKeyValue(keyName As String) As Object
        Dim keys = OwnerTableView.DataKeyValues
        If ItemIndex < 0 OrElse ItemIndex >= keys.Count Then Return Nothing
        Return keys(ItemIndex)(keyName)
    End Function
End Class

Public Class GridDataItem
    Inherits GridEditableItem
End Class

' The row under an edited row (or at the top, for an insert) holding the WebUserControl edit form.
Public Class GridEditFormItem
    Inherits GridEditableItem
End Class

Public Class GridCommandItem
    Inherits GridItem
End Class

Public Class GridHeaderItem
    Inherits GridItem
End Class

Public Class GridPagerItem
    Inherits GridItem
End Class

Public Class GridGroupHeaderItem
    Inherits GridItem
End Class

Public Class GridNoRecordsItem
    Inherits GridItem
End Class

Public Class GridNestedViewItem
    Inherits GridItem
End Class

Public Class GridEditManager
    Private ReadOnly _item As GridEditableItem

    Friend Sub New(item As GridEditableItem)
        _item = item
    End Sub

    ' The editor of a bound column of a row in in-place edit mode, or Nothing.
    Public Function GetColumnEditor(columnUniqueName As String) As GridColumnEditorBase
        Dim cell = _item(columnUniqueName)
        Dim tb = If(cell Is Nothing, Nothing, cell.Controls.OfType(Of TextBox).FirstOrDefault())
        Return If(tb Is Nothing, Nothing, New GridTextBoxColumnEditor(tb))
    End Function
End Class

Public MustInherit Class GridColumnEditorBase
End Class

Public Class GridTextBoxColumnEditor
    Inherits GridColumnEditorBase

    Public Sub New(textBox As TextBox)
        TextBoxControl = textBox
    End Sub

    Public ReadOnly Property TextBoxControl As TextBox
End Class
