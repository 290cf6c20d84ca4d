Namespace AutoprovLibs.v2
    ''' <summary>A scheme's params text read into path/value pairs.</summary>
    Public Class libParams
        Public Property AprParams As Dictionary(Of String, String)

        Public Sub New(params As String)
            AprParams = HelpersAutoprov.Params.ToDictionary(params)
        End Sub

        ''' <summary>
        ''' Shared, so it reads this class's AprParams or any other path/value dictionary passed in.
        ''' </summary>
        Public Shared Function GetParamValue(aprParams As Dictionary(Of String, String), path As String) As String
            Dim value As String = ""
            ' TryGetValue sets value to Nothing when the path is absent, so a missing path returns
            ' Nothing, not the "" assigned above.
            aprParams.TryGetValue(path, value)
            Return value
        End Function
    End Class
End Namespace
