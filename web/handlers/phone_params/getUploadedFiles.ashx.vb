Imports System.Web
Imports System.Web.SessionState

Public Class getUploadedFiles
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim uploadedFiles As New List(Of Structures.HandlerResponse.FileUpload.UploadedFile)
        Dim sesvars As SessionVars = context.Session("SessionVariables")

        If Not sesvars Is Nothing AndAlso Not sesvars.agent Is Nothing AndAlso sesvars.agent.GUID > "" Then
            ' Only GUID, name and size are copied into the response. File bytes and dates stay in
            ' the session.
            For Each ufile As Structures.FileUpload.UploadedFile In sesvars.UploadedFiles
                uploadedFiles.Add(New Structures.HandlerResponse.FileUpload.UploadedFile With {.GUID = ufile.GUID, .FileName = ufile.FileName, .FileSize = ufile.FileSize})
            Next
        End If

        ' Without a valid session agent, the loop is skipped and an empty JSON array is returned.
        HelpersObnorelPublic.json.ResponseJSonObject(uploadedFiles)
    End Sub


    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
