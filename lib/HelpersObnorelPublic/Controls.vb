Namespace HelpersObnorelPublic
    ''' <summary>Values of form controls.</summary>
    Public Class Controls
        ''' <summary>1 when the box is checked, else 0.</summary>
        Public Shared Function GetCheckBoxValue(cb As UI.WebControls.CheckBox) As Integer
            Return If(cb.Checked, 1, 0)
        End Function

        ''' <summary>Selects the item with this value; none when no item has it.</summary>
        Public Shared Sub SetSelectedItem(list As UI.WebControls.ListControl, value As String)
            list.ClearSelection()
            Dim item As UI.WebControls.ListItem = list.Items.FindByValue(value)
            If item IsNot Nothing Then item.Selected = True
        End Sub
    End Class
End Namespace
