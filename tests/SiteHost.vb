Imports System.Web
Imports System.Web.Hosting

''' <summary>Runs inside the site's application domain and hands requests to the ASP.NET runtime.</summary>
Public Class SiteHost
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Returning Nothing gives the proxy an unlimited lease, so it stays valid across the whole
    ''' test run.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' This runs in the site's domain, and the returned SiteResponse is serializable, so it is
    ''' copied back to the caller.
    ''' </summary>
    Public Function Request(method As String, path As String, query As String, contentType As String, body As Byte(), cookies As String) As SiteResponse
        Dim wr As New Worker(method, path, query, contentType, body, cookies)
        HttpRuntime.ProcessRequest(wr)
        ' ProcessRequest may finish on another thread, so this waits for EndOfRequest. After 120
        ' seconds it returns whatever the response holds by then.
        wr.Done.WaitOne(TimeSpan.FromSeconds(120))
        Return wr.Response
    End Function

    ''' <summary>Puts a licence of the test's own into application state, as the licence page does after an upload.</summary>
    Public Sub SetLicence(customerGUID As String, licensingEnabled As Boolean, Optional enableBranding As Boolean = False)
        Dim lic As New AutoprovLibs.ServerLicense.Lic(False, False, "")
        lic.customerGUID = customerGUID
        lic.Licensing.Enabled = licensingEnabled
        lic.enableBranding = enableBranding
        ' This finds the factory's private static field of its own type, which holds the single
        ' factory instance.
        Dim factoryType As Type = GetType(HttpApplication).Assembly.GetType("System.Web.HttpApplicationFactory")
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        Dim factory As Object = factoryType.GetFields(flags).First(Function(f) f.FieldType Is factoryType).GetValue(Nothing)
        flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' Next it takes the factory's instance field of type HttpApplicationState, which holds the
        ' application state the site's pages read.
        Dim state As HttpApplicationState = factoryType.GetFields(flags).First(Function(f) f.FieldType Is GetType(HttpApplicationState)).GetValue(factory)
        ' The licence already under this key is replaced.
        state("AppVarName_License") = lic
    End Sub

    Private Class Worker
        Inherits SimpleWorkerRequest

        ''' <summary>
        ''' This is set only by EndOfRequest, and Request waits on it.
        ''' </summary>
        Public ReadOnly Done As New Threading.ManualResetEvent(False)
        ''' <summary>
        ''' The Send overrides fill this in as the runtime writes the response.
        ''' </summary>
        Public ReadOnly Response As New SiteResponse
        Private ReadOnly pMethod, pContentType, pCookies As String
        Private ReadOnly pBody As Byte()
        Private ReadOnly pOut As New IO.MemoryStream
        Private ReadOnly pPage As String

        Public Sub New(method As String, path As String, query As String, contentType As String, body As Byte(), cookies As String)
            ' The base class gets the path without its leading slash. Output goes through
            ' SendResponseFromMemory, not the StringWriter.
            MyBase.New(path.TrimStart("/"c), query, New IO.StringWriter)
            pMethod = method : pContentType = contentType : pBody = body : pCookies = cookies : pPage = path.TrimStart("/"c)
        End Sub

        Public Overrides Function GetUriPath() As String
            Return "/" & pPage
        End Function

        Public Overrides Function GetFilePath() As String
            Return "/" & pPage
        End Function

        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function

        Public Overrides Function GetFilePathTranslated() As String
            ' This maps the page onto the copied folder, where the runtime looks for the .aspx
            ' file.
            Return IO.Path.Combine(GetAppPathTranslated(), pPage)
        End Function

        Public Overrides Function GetHttpVerbName() As String
            Return pMethod
        End Function

        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            Select Case index
                Case HeaderCookie : Return pCookies
                Case HeaderContentType : Return pContentType
                ' A GET passes no body, so no length is reported.
                Case HeaderContentLength : Return If(pBody Is Nothing, Nothing, pBody.Length.ToString)
                Case HeaderHost : Return "localhost"
            End Select
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return pBody
        End Function

        ''' <summary>
        ''' The whole body comes from GetPreloadedEntityBody, so the runtime never asks for more.
        ''' </summary>
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
            Response.Status = statusCode
        End Sub

        Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
            ' Known headers are turned into their names and stored in the same list.
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
        End Sub

        Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
            ' Lines take the form "Name: value", which SiteResponse.Header parses.
            Response.Headers.Add(name & ": " & value)
        End Sub

        Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
            ' Chunks are appended in order, and EndOfRequest turns them into the body.
            pOut.Write(data, 0, length)
        End Sub

        Public Overrides Sub EndOfRequest()
            Response.Body = pOut.ToArray()
            Done.Set()
        End Sub
    End Class
End Class

<Serializable>
Public Class SiteResponse
    ''' <summary>
    ''' The status stays 200 unless the runtime calls SendStatus.
    ''' </summary>
    Public Status As Integer = 200
    Public Headers As New List(Of String)
    Public Body As Byte() = New Byte() {}

    Public Function Header(name As String) As String
        ' The match is case-insensitive, and the first matching header wins.
        Dim line = Headers.FirstOrDefault(Function(h) h.StartsWith(name & ":", StringComparison.OrdinalIgnoreCase))
        ' For example, "Location: /x" gives "/x". A missing header gives Nothing.
        Return If(line Is Nothing, Nothing, line.Substring(name.Length + 1).Trim())
    End Function

    Public ReadOnly Property Text As String
        Get
            ' The body is always decoded as UTF-8, whatever charset the headers name.
            Return System.Text.Encoding.UTF8.GetString(Body)
        End Get
    End Property
End Class
