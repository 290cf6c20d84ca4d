Imports System.Web
Imports System.Web.SessionState

Public Class uploadFilesBatch
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim uploadFilesBatch As New Structures.HandlerResponse.FileUpload.UploadFilesBatch
        Dim sesvars As SessionVars = context.Session("SessionVariables")

        If Not sesvars Is Nothing AndAlso Not sesvars.agent Is Nothing AndAlso Not String.IsNullOrEmpty(sesvars.agent.GUID) Then
            ' A missing or empty "sid" query value stops the batch with SessionNotSpecified before
            ' any file is touched.
            If String.IsNullOrEmpty(context.Request.QueryString("sid")) Then
                uploadFilesBatch.Errors = New Structures.HandlerResponse.FileUpload.UploadFilesBatch.Error(Structures.HandlerResponse.FileUpload.UploadFilesBatch.ErrorType.SessionNotSpecified, Nothing)
            ElseIf sesvars.UploadedFiles.Count = 0 Then
                uploadFilesBatch.Errors = New Structures.HandlerResponse.FileUpload.UploadFilesBatch.Error(Structures.HandlerResponse.FileUpload.UploadFilesBatch.ErrorType.NoFilesOnList, Nothing)
            Else
                Try
                    ' The total is recorded before saving so the client can compare it with the
                    ' success list. For example, three queued files with two saves give a count of
                    ' 3 and two GUIDs.
                    uploadFilesBatch.FilesToUploadCount = sesvars.UploadedFiles.Count

                    'upload
                    Dim sid As String = context.Request.QueryString("sid")
                    sesvars.UploadedFiles.ForEach(Sub(fileItem As Structures.FileUpload.UploadedFile)
                                                      Dim isreplaced As Boolean
                                                      ' Only a True return counts as success. A failed
                                                      ' file stays in the session list, so a later batch
                                                      ' call tries it again.
                                                      If Queries2.Files.SaveFile(sid, fileItem.FileName, fileItem.FileSize, fileItem.FileDate, fileItem.FileBytes, True, isreplaced) Then
                                                          uploadFilesBatch.SuccessfulyUploadedFileGUIDs.Add(fileItem.GUID)
                                                          ' isreplaced is filled by SaveFile. Replaced names
                                                          ' are reported in addition to the GUID, not instead
                                                          ' of it.
                                                          If isreplaced Then uploadFilesBatch.ReplacedFiles.Add(fileItem.FileName)
                                                      End If
                                                  End Sub)

                    'remove uploaded files from session
                    uploadFilesBatch.SuccessfulyUploadedFileGUIDs.ForEach(Sub(guid As String)
                                                                              ' Removal runs in a separate pass after all saves.
                                                                              ' Removing inside the first ForEach would change the
                                                                              ' list it is iterating.
                                                                              Dim uploadedFileObj As Structures.FileUpload.UploadedFile = sesvars.UploadedFiles.Find(Function(x) x.GUID = guid)
                                                                              If Not uploadedFileObj Is Nothing Then sesvars.UploadedFiles.Remove(uploadedFileObj)
                                                                          End Sub)

                Catch ex As Exception
                    ' An exception during saving skips the removal pass. Files already saved then
                    ' appear in the success list but also remain queued in the session.
                    uploadFilesBatch.Errors = New Structures.HandlerResponse.FileUpload.UploadFilesBatch.Error(Structures.HandlerResponse.FileUpload.UploadFilesBatch.ErrorType.UncaughtException, ex)
                End Try
            End If
        End If

        ' The batch object is always returned. When the session check fails, it carries no error
        ' and no counts.
        HelpersObnorelPublic.json.ResponseJSonObject(uploadFilesBatch)
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
