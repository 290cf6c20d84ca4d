Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Each request gets a new instance, since IsReusable returns False. Files posted in the request
''' are checked against the session's upload list, read into memory, added to that list, and
''' reported back one entry per file.
''' </summary>
Public Class fileUpload
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim uploadedFiles As New List(Of Structures.HandlerResponse.FileUpload.UploadFile)
        Dim sesvars As SessionVars = context.Session("SessionVariables")

        ' Work happens only when the session holds SessionVars with an agent whose GUID is
        ' non-empty. Otherwise the JSON response is an empty list.
        If Not sesvars Is Nothing AndAlso Not sesvars.agent Is Nothing AndAlso sesvars.agent.GUID > "" Then
            Try
                Dim hfc As HttpFileCollection
                Dim i As Integer
                Dim fileByteArray() As Byte
                Dim fileDate As Date
                Dim fileBase64Str As String
                Dim fileName As String
                Dim MyStream As IO.Stream
                Dim uploadedFileObj As Structures.FileUpload.UploadedFile
                Dim dUpdated As Double

                hfc = context.Request.Files

                If hfc.Count > 0 Then
                    For i = 0 To hfc.Count - 1
                        Dim criteriaFileName As String = hfc(i).FileName
                        Dim criteriaFileSize As Integer = hfc(i).ContentLength
                        ' A file counts as a duplicate when a session entry has the same name and
                        ' byte length. It gets a rejected entry with FileAlreadyOnList, and its
                        ' stream is never read.
                        If Not sesvars.UploadedFiles.Find(Function(x) x.FileName = criteriaFileName And x.FileSize = criteriaFileSize) Is Nothing Then
                            uploadedFiles.Add(New Structures.HandlerResponse.FileUpload.UploadFile With {
                                          .FileAccepted = False,
                                          .Errors = New Structures.HandlerResponse.FileUpload.UploadFile.Error(Structures.HandlerResponse.FileUpload.UploadFile.ErrorType.FileAlreadyOnList, Nothing)})
                        Else

                            Dim sUpdated As String = ""

                            ' The first form key ending in hid_lastModified supplies the
                            ' timestamp, whatever its prefix. The same value is found for every
                            ' file in the request, so all files of one post share one date.
                            Dim requestKeys As Specialized.NameObjectCollectionBase.KeysCollection = context.Request.Form.Keys
                            For Each reqKey As String In requestKeys
                                If Not String.IsNullOrEmpty(reqKey) AndAlso reqKey.EndsWith("hid_lastModified") Then
                                    sUpdated = context.Request.Form(reqKey)
                                    Exit For
                                End If
                            Next

                            fileDate = #12/31/1899#
                            ' Only a numeric value is converted, treated as a Unix timestamp. An
                            ' empty or non-numeric value such as "abc" leaves the fixed fallback
                            ' date set just above.
                            If Not String.IsNullOrEmpty(sUpdated) AndAlso IsNumeric(sUpdated) Then dUpdated = Double.Parse(sUpdated) : fileDate = HelpersObnorelPublic.Converts.UnixTimeStamp2Date(dUpdated)

                            fileName = hfc(i).FileName
                            MyStream = hfc(i).InputStream
                            ' The upper bound is Length - 1, so the array holds exactly Length
                            ' bytes. A zero-length stream gives ReDim(-1), an empty array.
                            ReDim fileByteArray(MyStream.Length - 1)
                            MyStream.Read(fileByteArray, 0, MyStream.Length)
                            MyStream.Dispose()
                            MyStream.Close()

                            uploadedFileObj = New Structures.FileUpload.UploadedFile(fileName, fileDate, fileByteArray)

                            uploadedFiles.Add(New Structures.HandlerResponse.FileUpload.UploadFile With {
                                              .FileAccepted = True,
                                              .UploadedFile = uploadedFileObj})

                            ' Adding to the session list makes the file visible to the duplicate
                            ' check on later posts, to getUploadedFiles, and to the batch save in
                            ' uploadFilesBatch.
                            sesvars.UploadedFiles.Add(uploadedFileObj)
                        End If
                    Next
                End If

            Catch ex As Exception
                ' An exception ends the loop, so later files in the same post are skipped. Files
                ' accepted before it stay both in the response and in the session list, followed
                ' by this single error entry.
                uploadedFiles.Add(New Structures.HandlerResponse.FileUpload.UploadFile With {
                                  .FileAccepted = False,
                                  .Errors = New Structures.HandlerResponse.FileUpload.UploadFile.Error(Structures.HandlerResponse.FileUpload.UploadFile.ErrorType.Exception, ex)})
            End Try
        End If

        ' The list is written even when the session check failed, so the client always gets a JSON
        ' array.
        HelpersObnorelPublic.json.ResponseJSonObject(uploadedFiles)
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
