Namespace HelpersAutoprov
    Public Class Config
        Public Const APP_DATA_FOLDER As String = "C:\NinjaAutoprovAppData\"

        ''' <summary>Gives the folder of the brands' software (setup files), under the application's data folder.</summary>
        Public Shared Sub GetAppConfiguration(ByRef softwareFolderPath As String, ByRef templatesFolderPath As String, ByRef value1 As Integer, ByRef value2 As Integer, ByRef value3 As Integer, ByRef value4 As Integer, ByRef value5 As Integer, ByRef value6 As Integer)
            softwareFolderPath = APP_DATA_FOLDER & "Software\"
            templatesFolderPath = APP_DATA_FOLDER & "Templates\"
        End Sub
    End Class
End Namespace
