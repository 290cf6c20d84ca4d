' Returns, as a JSON array, the stored license calculations of one customer and scheme pair. After
' the same session, license and super-admin checks, ProcessRequest strips both query GUIDs and
' queries the license_calculation_cisco table. It turns the rows into
' ninja_keys_request_license_calculation_hardcopy objects for the client.
Imports AutoprovConsts
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions
Imports AutoprovLibs.v2.Structures.DB
Imports HelpersObnorelPublic
Imports HelpersObnorelPublic.SQL2
Imports HelpersAutoprov

Public Class licenseCalcHardCopies
    Implements System.Web.IHttpHandler, Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Removes every character other than ASCII letters, digits and hyphens, and turns Nothing into
    ''' "". For example, "a'b" becomes "ab".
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
        If Not HelpersAutoprov.Common.IsGlobalAldeVanSuperAdmin(lic.customerGUID, sessionVariables.agent.AgentType) Then
            'not allowed
            Exit Sub
        End If

        Dim request As HttpRequest = HttpContext.Current.Request

        ' A missing cid or sid becomes "", so the filter compares against an empty GUID.
        Dim customerGUID As String = SqlSafeGuid(request.QueryString("cid"))
        Dim schemeGUID As String = SqlSafeGuid(request.QueryString("sid"))


        'get the stored calculations
        Dim tblName As String = DB.GetTableName(dbTables.license_calculation_cisco)
        Dim whereClause As String = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}'", customerGUID, schemeGUID)
        ' The query returns the GUID, the year, the month and the PDF byte length rather than the
        ' PDF itself, sorted by the auto-increment column ascending. Each GUID can be passed as
        ' guid to licenseCalcDownloadPDF, which reads the same table.
        Dim tbl As DataTable = SELECT_FROM_TABLE(tblName, "GUID, YEAR(CalculationMonth) AS Year, Month(CalculationMonth) AS Month, LENGTH(PDF) AS DataLength", "", SQL2.OrderBY.AutoIncrementing_Asc, whereClause, 0)
        Dim rows As IList(Of ninja_keys_request_license_calculation_hardcopy) = HelpersObnorelPublic.Data.DataTableToList(Of ninja_keys_request_license_calculation_hardcopy)(tbl)
        ' If no rows match, the array is empty.
        json.ResponseJSonObject(rows)

    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
