' Internal enumerations and build data of the autoprovisioning editor.
Namespace AutoprovConsts.Intern
    Public Enum MessagePosition
        Center = 0
    End Enum

    Public Enum MessageLevel
        ForScheme = 1
        ForGroup = 2
        ForAccount = 3
        Scheme = ForScheme
        Group = ForGroup
        Account = ForAccount
    End Enum

    Public Enum SettingType
        LastAutoBackup = 1
    End Enum

    Public Class Application
        ''' <summary>The date this assembly was built, read from its file.</summary>
        Public Shared ReadOnly Property CompilationDate As Date
            Get
                Return IO.File.GetLastWriteTime(GetType(Application).Assembly.Location)
            End Get
        End Property
    End Class
End Namespace
