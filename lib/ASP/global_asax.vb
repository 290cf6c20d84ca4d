Namespace ASP
    ''' <summary>The application class the pages name; it is the compiled Global.asax class.</summary>
    Public Class global_asax
        Inherits Global.Global
    End Class
End Namespace
