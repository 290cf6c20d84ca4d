Namespace AutoprovLibs.v2.Structures
    ''' <summary>The editor application's own settings.</summary>
    Public Class Config
        ''' <summary>True until the database checks of Global.asax have run once.</summary>
        Public Property AppCheckDB As Boolean = True
    End Class
End Namespace
