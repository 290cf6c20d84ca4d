' Serves a stored license calculation PDF as a download from the license_calculation_cisco table,
' the same table licenseCalcHardCopies lists. ProcessRequest applies the same session, license and
' super-admin checks as the other handlers and then strips the GUID. It reads the PDF column of
' the matching row and builds the file name from the y, m, cus and sch query values. Unlike the
' 2023 download, these values are put into the name as raw text, without numeric formatting.
Imports AutoprovConsts
Imports HelpersObnorelPublic.HTTP
Imports HelpersObnorelPublic.SQL2
Imports HelpersAutoprov
Imports System.Web
Imports System.Text.RegularExpressions

Public Class licenseCalcDownloadPDF
    Implements System.Web.IHttpHandler, Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Every character listed by Path.GetInvalidFileNameChars is replaced with "_", so "a/b"
    ''' becomes "a_b". All other characters pass through unchanged.
    ''' </summary>
    Private Function RemoveInvalidFileNameChars(ByVal fileName As String) As String
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(c, "_")
        Next
        Return fileName
    End Function

    ''' <summary>
    ''' Removes every character other than ASCII letters, digits and hyphens, and turns Nothing into
    ''' "". The result sits inside the quoted GUID filter below.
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

        ' This table is different from the 2023 PDF table. A GUID therefore has to come from this
        ' table, for example one listed by licenseCalcHardCopies.
        Dim tblName As String = DB.GetTableName(dbTables.license_calculation_cisco)

        Dim pdfData() As Byte = SELECT_SCALAR_FROM_TABLE(tblName, "PDF", String.Format("GUID='{0}'", pdfGuid), GetType(Byte))

        Dim yearText As String = request.QueryString("y")
        Dim monthText As String = request.QueryString("m")
        Dim customerDesc As String = request.QueryString("cus")
        Dim schemeDesc As String = request.QueryString("sch")

        ' Example: y=5, m=3, cus=A/B, sch=S gives "calculation_5_3_A_B_S.pdf".
        Dim fileName As String = RemoveInvalidFileNameChars(String.Format("calculation_{0}_{1}_{2}_{3}.pdf", yearText, monthText, customerDesc, schemeDesc))
        ' RemoveInvalidFileNameChars has already replaced characters such as "/", so the query
        ' values cannot add path separators to the download name.
        ResponseBYTE(pdfData, fileName, ResponseType.Download, Nothing, False, True)

    End Sub

    ''' <summary>
    ''' ASP.NET creates a new instance per request because this returns False.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
