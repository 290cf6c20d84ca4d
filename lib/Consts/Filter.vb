Namespace Consts
    ''' <summary>Search filters of the accounts and contacts lists.</summary>
    Public Class Filter
        Public Class Accounts
            Public Enum fieldType
                None = 0
                DisplayName = 1
                Username = 2
                Description = 3
            End Enum
            ''' <summary>
            ''' A new filter starts with field None and an empty value; None is 0, the enum's
            ''' default.
            ''' </summary>
            Public Property field As fieldType = fieldType.None
            Public Property value As String = ""
        End Class

        Public Class Contacts
            Public Enum fieldType
                None = 0
                Name = 1
                PhoneNumber = 2
                Entity = 3
                AccountSlot = 4
            End Enum
            ''' <summary>
            ''' Same defaults as Accounts; group starts as "" as well.
            ''' </summary>
            Public Property field As fieldType = fieldType.None
            Public Property value As String = ""
            Public Property group As String = ""
        End Class
    End Class
End Namespace
