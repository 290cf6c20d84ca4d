Imports System.Runtime.CompilerServices
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace HelpersObnorelTelerik
    ''' <summary>
    ''' Builds a grid's columns from a list of GridColumn (in the list's order) and its command row.
    ''' The pages call it in the grid's Init, on every request.
    ''' </summary>
    Public Module RadGrid
        ''' <summary>Folder of the images named below and in the columns (ImgURL*, GridColumn img).</summary>
        Public Property ImgFolder As String = ""
        Public Property ImgURLEdit As String = ""
        Public Property ImgURLUpdate As String = ""
        Public Property ImgURLCancel As String = ""

        ''' <summary>A column of a grid and how it shows.</summary>
        Public Class GridColumn
            Public Enum ColumnKind
                Bound
                CheckBox
                EditCommand
                Button
            End Enum

            Public Property Name As String
            Public Property Visible As Boolean
            Public Property HeaderText As String = ""
            ''' <summary>Pixels; 0 leaves the width to the browser.</summary>
            Public Property Width As Integer
            Public Property HeaderAlign As HorizontalAlign = HorizontalAlign.NotSet
            Public Property ItemAlign As HorizontalAlign = HorizontalAlign.NotSet
            Public Property Kind As ColumnKind
            Public Property ButtonType As GridButtonColumnType
            Public Property Text As String = ""
            Public Property ConfirmText As String = ""
            Public Property Img As String = ""

            ''' <summary>The field's value as text (a command or Show* column when the data has no such field).</summary>
            Public Sub New(name As String, visible As Boolean, header As String, width As Integer, headerAlign As HorizontalAlign, itemAlign As HorizontalAlign)
                Me.Name = name : Me.Visible = visible : HeaderText = header : Me.Width = width
                Me.HeaderAlign = headerAlign : Me.ItemAlign = itemAlign
                Kind = ColumnKind.Bound
            End Sub

            ''' <summary>A check box showing a Boolean field.</summary>
            Public Sub New(name As String, visible As Boolean, header As String, width As Integer)
                Me.Name = name : Me.Visible = visible : HeaderText = header : Me.Width = width
                ItemAlign = HorizontalAlign.Center
                Kind = ColumnKind.CheckBox
            End Sub

            ''' <summary>The edit button (raising the command name), then Update and Cancel in edit mode, with the ImgURL* images.</summary>
            Public Sub New(name As String, visible As Boolean, width As Integer, buttonType As GridButtonColumnType, text As String)
                Me.Name = name : Me.Visible = visible : Me.Width = width
                Me.ButtonType = buttonType : Me.Text = text
                Kind = ColumnKind.EditCommand
            End Sub

            ''' <summary>A button raising the command name; a confirm text asks first; img is in ImgFolder.</summary>
            Public Sub New(name As String, visible As Boolean, header As String, width As Integer, buttonType As GridButtonColumnType, text As String, confirm As String, img As String)
                Me.Name = name : Me.Visible = visible : HeaderText = header : Me.Width = width
                Me.ButtonType = buttonType : Me.Text = text : ConfirmText = confirm : Me.Img = img
                Kind = ColumnKind.Button
            End Sub

            Friend Function Create() As Telerik.Web.UI.GridColumn
                Select Case Kind
                    Case ColumnKind.CheckBox
                        Return New GridCheckBoxColumn With {.DataField = Name}
                    Case ColumnKind.EditCommand
                        Return New GridEditCommandColumn With {.CommandName = Name, .ButtonType = ButtonType, .EditText = Text,
                            .EditImageUrl = ImgFolder & ImgURLEdit, .UpdateImageUrl = ImgFolder & ImgURLUpdate, .CancelImageUrl = ImgFolder & ImgURLCancel}
                    Case ColumnKind.Button
                        Return New GridButtonColumn With {.CommandName = Name, .ButtonType = ButtonType, .Text = Text, .ConfirmText = ConfirmText,
                            .ImageUrl = If(Img = "", "", ImgFolder & Img)}
                    Case Else
                        Return New GridBoundColumn With {.DataField = Name}
                End Select
            End Function

            Friend Sub Apply(c As Telerik.Web.UI.GridColumn)
                c.UniqueName = Name
                c.Visible = Visible
                c.HeaderText = HeaderText
                c.HeaderStyle.HorizontalAlign = HeaderAlign
                c.ItemStyle.HorizontalAlign = ItemAlign
                If Width > 0 Then c.HeaderStyle.Width = Unit.Pixel(Width)
            End Sub
        End Class

        ''' <summary>Paging, skin and size (0 = not set) of a grid whose columns come from RenderTableView.</summary>
        <Extension>
        Public Sub SetGeneralSettings(grid As Telerik.Web.UI.RadGrid, allowPaging As Boolean, skin As String, width As Integer, height As Integer)
            grid.AllowPaging = allowPaging
            grid.Skin = skin
            grid.AutoGenerateColumns = False
            If width > 0 Then grid.Width = Unit.Pixel(width)
            If height > 0 Then grid.Height = Unit.Pixel(height)
        End Sub

        ''' <summary>Replaces the view's columns with those of the list.</summary>
        <Extension>
        Public Sub RenderTableView(view As GridTableView, cols As List(Of GridColumn))
            view.AutoGenerateColumns = False
            view.Columns.Clear()
            For Each col In cols
                Dim c = col.Create()
                view.Columns.Add(c)
                col.Apply(c)
            Next
        End Sub

        ''' <summary>On ColumnCreated: sets the columns of the list as listed; hideOthers hides the columns not in it.</summary>
        Public Sub RenderColumnCreated(cols As List(Of GridColumn), columns As GridColumnCollection, hideOthers As Boolean)
            For Each c In columns
                Dim name = c.UniqueName
                Dim col = cols.Find(Function(x) x.Name = name)
                If col IsNot Nothing Then
                    col.Apply(c)
                ElseIf hideOthers Then
                    c.Visible = False
                End If
            Next
        End Sub

        ''' <summary>
        ''' The command row as an image and a text: a click runs onclick, or, when onclick is empty,
        ''' raises InitInsert (the grid's insert row or form).
        ''' </summary>
        Public Sub RenderCommandRow(item As GridCommandItem, text As String, onclick As String, img As String)
            Dim cell As TableCell = item.Cells(0)
            cell.Controls.Clear()
            Dim html As String = String.Format("<img src=""{0}"" alt="""" style=""vertical-align:middle"" /> {1}", ImgFolder & img, text)
            If onclick = "" Then
                cell.Controls.Add(New LinkButton With {.Text = html, .CommandName = "InitInsert", .CausesValidation = False})
            Else
                Dim link As New HyperLink With {.Text = html, .NavigateUrl = "#"}
                link.Attributes("onclick") = onclick & " return false;"
                cell.Controls.Add(link)
            End If
        End Sub

        ''' <summary>A DataKeyNames value of the row that item is (or that holds item, e.g. an edit form); Nothing before the keys exist.</summary>
        Public Function GetKeyValue(item As UI.Control, keyName As String) As Object
            Dim row As GridEditableItem = TryCast(item, GridEditableItem)
            If row Is Nothing Then Return Nothing
            Return row.GetDataKeyValue(keyName)
        End Function
    End Module
End Namespace
