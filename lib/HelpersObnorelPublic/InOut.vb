Namespace HelpersObnorelPublic
    ''' <summary>File reads and writes that report errors instead of throwing.</summary>
    Public Class InOut
        ''' <summary>
        ''' On failure, errorMessage gets the exception's message and "" is returned. On success,
        ''' errorMessage keeps the caller's value.
        ''' </summary>
        Public Shared Function FileToString(ByRef errorMessage As String, path As String) As String
            Try
                Return IO.File.ReadAllText(path)
            Catch ex As Exception
                errorMessage = ex.Message
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' A Nothing exception afterwards means the read succeeded. ReadTextData resets it too.
        ''' </summary>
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

        ''' <summary>
        ''' Returns Nothing on failure, unlike the text readers, which return "".
        ''' </summary>
        Public Shared Function FileToByteArray(ByRef errorMessage As String, path As String) As Byte()
            Try
                Return IO.File.ReadAllBytes(path)
            Catch ex As Exception
                errorMessage = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>The first length bytes of the stream.</summary>
        Public Shared Function StreamToByteArray(stream As IO.Stream, length As Integer) As Byte()
            ' The array always has length elements. length 0 gives an empty array.
            Dim bytes(length - 1) As Byte
            Dim read As Integer = 0
            Do While read < length
                Dim n As Integer = stream.Read(bytes, read, length - read)
                ' Read returns 0 at the end of the stream. A stream shorter than length leaves the
                ' rest zero: length 10 with 6 bytes available gives 6 bytes followed by 4 zeros.
                If n = 0 Then Exit Do
                read += n
            Loop
            Return bytes
        End Function

        ''' <summary>
        ''' True also when the directory didn't exist. False only when the recursive delete throws.
        ''' </summary>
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
