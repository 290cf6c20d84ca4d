Imports System.Web
Imports System.Web.SessionState

Public Class removeUploadedFile
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim sesvars As SessionVars = context.Session("SessionVariables")

        If Not sesvars Is Nothing AndAlso Not sesvars.agent Is Nothing AndAlso sesvars.agent.GUID > "" Then
            ' The GUID comes from the "guid" query string. A missing or unknown value finds
            ' nothing, so the list is left unchanged.
            Dim uploadedFile As Structures.FileUpload.UploadedFile = sesvars.UploadedFiles.Find(Function(x) x.GUID = context.Request.QueryString("guid"))
            ' No response body is written in any case, so the caller cannot tell whether a file
            ' was removed.
            If Not uploadedFile Is Nothing Then sesvars.UploadedFiles.Remove(uploadedFile)
        End If
    End Sub


    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
