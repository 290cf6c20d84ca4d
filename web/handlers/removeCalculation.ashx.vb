''' <summary>
''' Removes a partner statement of licenseCalculationTER (guid: the statement's GUID) with the
''' calculation of its month, so that the next billing run calculates that month again. Answers
''' "1" when removed, "0" otherwise. Behind the same licence and right as the page.
''' </summary>
Public Class removeCalculation
    Implements IHttpHandler, SessionState.IRequiresSessionState

    ''' <summary>
    ''' Checks the session agent, server licensing and a page right, then looks up the statement by
    ''' the guid query value. If it is found, it collects the month's calculation rows for that
    ''' statement's customer, scheme and month, deletes the statement, then deletes each collected
    ''' row, and writes "1" or "0" as plain text.
    ''' </summary>
    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim vars As SessionVars = CType(context.Session("SessionVariables"), SessionVars)
        ' Returns an empty response, not "0", without a session agent; the rights check below does
        ' the same.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Return
        Dim lic As AutoprovLibs.ServerLicense.Lic = CType(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)
        If Not (lic.Licensing.Enabled And HelpersObnorelPublic.PageRights.HasRight(vars.agent, 131)) Then Return

        Dim hardcopies As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestCalculationHardcopy)
        Dim calculations As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.service_licenseCalculation_requestCalculation)
        Dim removed As Boolean = False
        ' A missing guid is passed as an empty string rather than Nothing.
        Dim hardCopy As DataRow = HelpersObnorelPublic.SQL2.SELECT_ROW_FROM_TABLE(hardcopies, If(context.Request.QueryString("guid"), ""), "GUID", "GUID, CustomerGUID, SchemeGUID, CalculationMonth")
        If hardCopy IsNot Nothing Then
            ' Collected before any delete, keyed on values from the statement row.
            Dim monthRows As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(String.Format("SELECT GUID FROM {0} WHERE CustomerGUID=@p0 AND SchemeGUID=@p1 AND CalculationMonth=@p2", calculations),
                                                                                New Object() {hardCopy("CustomerGUID"), hardCopy("SchemeGUID"), hardCopy("CalculationMonth")})
            removed = HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE(hardcopies, hardCopy("GUID"), "GUID")
            For Each row As DataRow In monthRows.Rows
                ' Each delete still runs after a failure, but one failure leaves the result "0";
                ' with no rows, the result is the statement delete alone.
                removed = removed And HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE(calculations, row("GUID"), "GUID")
            Next
        End If
        context.Response.ContentType = "text/plain"
        ' An unknown guid also answers "0".
        context.Response.Write(If(removed, "1", "0"))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
