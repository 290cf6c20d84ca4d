' Serves one stored monthly calculation PDF as a file download to a logged-in agent who passes the
' IsGlobalAldeVanSuperAdmin check. ProcessRequest reads the session, checks the application
' license and the agent type, and then takes the row GUID from the query string. It reads the PDF
' column of that row from the 2023 calculation PDF table and names the file from the y, m and desc
' query values. When any check fails, the handler returns without writing output.
Imports AutoprovConsts
Imports HelpersObnorelPublic.HTTP
Imports HelpersObnorelPublic.SQL2
Imports HelpersAutoprov
Imports System.Web
Imports System.Text.RegularExpressions

Public Class licCalc2023_dlPDF
    Implements System.Web.IHttpHandler, Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Every character listed by Path.GetInvalidFileNameChars becomes "_", so a description such as
    ''' "A/B" ends up as "A_B".
    ''' </summary>
    Private Function RemoveInvalidFileNameChars(ByVal fileName As String) As String
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(c, "_")
        Next
        Return fileName
    End Function

    ''' <summary>
    ''' Keeps only ASCII letters, digits and hyphens, so the value cannot close the quoted literal
    ''' in the WHERE filter. Nothing becomes "". For example, "ab'c-1" becomes "abc-1".
    ''' </summary>
    Private Shared Function SqlSafeGuid(ByVal value As String) As String
        Return Regex.Replace(If(value, ""), "[^0-9A-Za-z\-]", "")
    End Function


    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        Dim sessionVariables As SessionVars = HttpContext.Current.Session("SessionVariables")
        If sessionVariables Is Nothing OrElse sessionVariables.agent.GUID = "" Then
            'not authenticated
            Exit Sub
        End If

        'check user authorization
        Dim lic As AutoprovLibs.ServerLicense.Lic = Application.GetApplicationGlobalVariable("AppVarName_License")
        If lic Is Nothing Then Exit Sub
        If Not Common.IsGlobalAldeVanSuperAdmin(lic.customerGUID, sessionVariables.agent.AgentType) Then
            'not allowed
            Exit Sub
        End If

        Dim request As HttpRequest = HttpContext.Current.Request

        Dim pdfGuid As String = SqlSafeGuid(request.QueryString("guid"))

        Dim tblName As String = DB.GetTableName(dbTables.license_calculation_cisco2023_pdf)

        ' These are the rows that SavePDF in licCalc2023_genPDF writes, keyed by the GUID it
        ' returns as pdf_guid.
        Dim pdfData() As Byte = SELECT_SCALAR_FROM_TABLE(tblName, "PDF", String.Format("GUID='{0}'", pdfGuid), GetType(Byte))

        Dim yearText As String = request.QueryString("y")
        Dim monthText As String = request.QueryString("m")
        Dim desc As String = request.QueryString("desc")

        ' Val reads the leading number of each text. The formats then pad the year to four digits
        ' and the month to two. For example, y=7, m=3 and desc "A/B" give
        ' "calculation_0007_03_A_B.pdf".
        Dim fileName As String = RemoveInvalidFileNameChars(String.Format("calculation_{0:0000}_{1:00}_{2}.pdf", Val(yearText), Val(monthText), desc))
        ResponseBYTE(pdfData, fileName, ResponseType.Download, Nothing, False, True)

    End Sub

    ''' <summary>
    ''' False makes ASP.NET create a new handler instance for each request.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
