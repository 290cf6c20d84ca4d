Namespace HelpersObnorelPublic
    ''' <summary>File reads and writes that report errors instead of throwing.</summary>
    Public Class InOut
        Public Shared Function FileToString(ByRef errorMessage As String, path As String) As String
            Try
                Return IO.File.ReadAllText(path)
            Catch ex As Exception
                errorMessage = ex.Message
                Return ""
            End Try
        End Function

        Public Shared Function FileToString(path As String, ByRef exception As Exception) As String
            exception = Nothing
            Return ReadTextData(path, exception)
        End Function

        Public Shared Function ReadTextData(path As String, ByRef exception As Exception) As String
            Try
                exception = Nothing
                Return IO.File.ReadAllText(path)
            Catch ex As Exception
                exception = ex
                Return ""
            End Try
        End Function

        Public Shared Function FileToByteArray(ByRef errorMessage As String, path As String) As Byte()
            Try
                Return IO.File.ReadAllBytes(path)
            Catch ex As Exception
                errorMessage = ex.Message
                Return Nothing
            End Try
        End Function

        Public Shared Function DeleteDirectory(path As String) As Boolean
            Try
                If IO.Directory.Exists(path) Then IO.Directory.Delete(path, True)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
