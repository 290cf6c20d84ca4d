Namespace HelpersAutoprov
    Public Class Log
        ''' <summary>Appends a line to App_Data\log.txt (to the temp folder outside a web request).</summary>
        Public Shared Sub WriteLog(source As String, message As String)
            Try
                Dim folder As String = If(HttpContext.Current Is Nothing, IO.Path.GetTempPath(), HttpContext.Current.Server.MapPath("~/App_Data"))
                IO.File.AppendAllText(IO.Path.Combine(folder, "log.txt"), String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}: {2}{3}", Now, source, message, Environment.NewLine))
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
