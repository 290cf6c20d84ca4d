Namespace Helpers
    ''' <summary>
    ''' Build information of a scheme's compiled setup: the newest file in the software folder's
    ''' Setups\&lt;scheme GUID&gt;\. getBuildVersionNumber leaves its results in BuildInfo and BuildDate.
    ''' </summary>
    Public Class BrandSetups
        Public Shared NoVersionInfoText As String = ""
        ''' <summary>{0} is the setup's file version, {1} its product version.</summary>
        Public Shared VersionInfoFormat As String = "{0}/{1}"
        Public Shared BuildInfo As String = ""
        Public Shared BuildDate As Date = #12/31/1899#

        ''' <summary>Returns BuildInfo; BuildDate is set only when setBuildDate is.</summary>
        Public Shared Function getBuildVersionNumber(softwareFolderPath As String, schemeGUID As String, setBuildDate As Boolean) As String
            Dim folder As New IO.DirectoryInfo(IO.Path.Combine(softwareFolderPath, "Setups", schemeGUID))
            Dim setup As IO.FileInfo = If(folder.Exists, folder.GetFiles().OrderByDescending(Function(f) f.LastWriteTime).FirstOrDefault(), Nothing)
            If setup Is Nothing Then
                BuildInfo = NoVersionInfoText
                If setBuildDate Then BuildDate = #12/31/1899#
            Else
                Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(setup.FullName)
                BuildInfo = String.Format(VersionInfoFormat, If(info.FileVersion, "---"), If(info.ProductVersion, "---"))
                If setBuildDate Then BuildDate = setup.LastWriteTime
            End If
            Return BuildInfo
        End Function
    End Class
End Namespace
