' Stand-in for Telerik's RadGrid event arguments (Telerik.Web.UI).
Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs

    Public Sub New(isFromDetailTable As Boolean)
        Me.IsFromDetailTable = isFromDetailTable
    End Sub

    Public ReadOnly Property IsFromDetailTable As Boolean
End Class

Public Class GridColumnCreatedEventArgs
    Inherits EventArgs

    Public Sub New(ownerTableView As GridTableView)
        Me.OwnerTableView = ownerTableView
    End Sub

    Public ReadOnly Property OwnerTableView As GridTableView
End Class

Public Class GridItemEventArgs
    Inherits EventArgs

    Public Sub New(item As GridItem)
        Me.Item = item
    End Sub

    Public ReadOnly Property Item As GridItem
End Class

' CommandName and CommandArgument of the button, the row it is in; Canceled skips the grid's own handling.
Public Class GridCommandEventArgs
    Inherits CommandEventArgs

    Public Sub New(item As GridItem, originalArgs As CommandEventArgs)
        MyBase.New(originalArgs)
        Me.Item = item
    End Sub

    Public ReadOnly Property Item As GridItem
    Public Property Canceled As Boolean
End Class
