Namespace HelpersObnorelTelerik
    Public Class RadComboBox
        ''' <summary>Selects the item with this value; none when no item has it.</summary>
        Public Shared Sub SetSelectedItemList(cmb As Telerik.Web.UI.RadComboBox, value As String)
            cmb.SelectedValue = value
        End Sub
    End Class
End Namespace
