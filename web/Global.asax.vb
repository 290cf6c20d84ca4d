Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports System.Web.HttpContext

Imports AutoprovSharedLibs
Imports HelpersObnorelPublic
Imports HelpersAutoprov

Imports AutoprovLibs.v2.Structures.Schemes
Imports AutoprovLibs.v2.Consts.Filter


Public Class [Global]
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' Set only in Global_BeginRequest and read only in Global_Error. Nothing here resets it, so
    ''' once set it stays on this application instance for the later requests it serves.
    ''' </summary>
    Dim pApplicationErrorString As String = ""

    ''' <summary>
    ''' Runs only while the configuration's AppCheckDB flag is set. For standalone servers, the
    ''' table check (with its optional base configuration import), the default config check and the
    ''' default agent check each have their own Try, so one failure is logged and the others still
    ''' run. The flag is cleared and saved only when none of them failed, so failed checks are
    ''' retried on the next page request. For other server types nothing runs and the flag is
    ''' cleared at once.
    ''' </summary>
    Private Sub CheckDb()
        Dim cfg As AutoprovLibs.v2.Structures.Config = AutoprovLibs.v2.Config.GetConfig(False, 0)
        If cfg.AppCheckDB = True Then 'Check db file updates
            Application.Lock()

            Dim lic As AutoprovLibs.ServerLicense.Lic = CType(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)

            Dim bRes As Boolean = True
            If lic.serverType = AutoprovLibs.ServerLicense.Enums.ServerType.Standalone Then
                Try
                    HelpersAutoprov.Queries.CheckDB.CheckDbTables(AutoprovLibs.ServerLicense.Enums.ServerType.Standalone, lic.Licensing.Enabled, lic.Licensing.UseInternRequest)
                    If HelpersAutoprov.Queries.CheckDB.ImportBaseConfiguration Then
                        Queries2.ImportExport.ImportData(HelpersAutoprov.Queries.CheckDB.BaseConfigurationData, False, 0, 0, 0, 0, False, False)
                    End If
                Catch ex As Exception
                    bRes = False
                    HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDbTables()", ex.Message)
                End Try

                Try
                    HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()
                Catch ex As Exception
                    bRes = False
                    HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()", ex.Message)
                End Try
                Try
                    HelpersAutoprov.Queries.CheckDB.CheckDefaultAgent()
                Catch ex As Exception
                    bRes = False
                    HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDefaultAgent()", ex.Message)
                End Try
            End If

            If bRes Then
                cfg = AutoprovLibs.v2.Config.GetConfig(True, 0)
                cfg.AppCheckDB = False
                AutoprovLibs.v2.Config.SaveConfig(cfg)
            End If
            Application.UnLock()
        End If
    End Sub

    ''' <summary>
    ''' Standalone servers go to the setup wizard when SQL2 reports no database type (-1). Master
    ''' servers go to the fallback wizard when the license lists more enabled primary servers than
    ''' the connection list held in application state. For example, 3 enabled servers against 2
    ''' stored connections triggers a redirect.
    ''' </summary>
    Private Sub CheckDbConnectionDefinition()
        Dim lic As AutoprovLibs.ServerLicense.Lic = CType(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)
        If lic.serverType = AutoprovLibs.ServerLicense.Enums.ServerType.Standalone Then
            'Check the connection to db
            If HelpersObnorelPublic.SQL2.GetDbType() = -1 Then
                RedirectToWizard("../../editor/wizard/wizard.aspx")
            End If
        ElseIf lic.serverType = AutoprovLibs.ServerLicense.Enums.ServerType.Master Then
            Dim list As List(Of SQL2.DB_Connection) = CType(Application("AppDbConnections"), List(Of SQL2.DB_Connection))
            If lic.PrimaryServers.FindAll(Function(x) x.Enabled = True).Count > list.Count Then
                RedirectToWizard("../../editor/wizard/wizard_fallback.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds an absolute wizard URL from the current one. If the current URL already ends with the
    ''' wizard's file name, such as "/wizard.aspx", nothing happens, which keeps the wizard page
    ''' itself from redirecting in a loop. Otherwise the URL is cut after "/editor/wizard/" if
    ''' present, or else after its last slash, and the wizard path is appended without its "../"
    ''' parts.
    ''' </summary>
    Private Sub RedirectToWizard(wizardUrl As String)
        Dim sUrl As String = Request.Url.AbsoluteUri()
        If Not sUrl.ToLower().EndsWith(wizardUrl.Substring(wizardUrl.LastIndexOf("/"))) Then
            Dim iPos As Integer = CInt(IIf(sUrl.LastIndexOf("/editor/wizard/") > 0, sUrl.LastIndexOf("/editor/wizard/"), sUrl.LastIndexOf("/")))
            sUrl = Left(Request.Url.AbsoluteUri(), iPos + 1)
            sUrl += Replace(wizardUrl, "../", "")
            ' For example, from a URL ending in /app/editor/builder/page.aspx the cut leaves
            ' /app/editor/builder/, appending gives /app/editor/builder/editor/wizard/wizard.aspx,
            ' and this replace collapses it to /app/editor/wizard/wizard.aspx.
            sUrl = Replace(sUrl, "/editor/builder/editor/", "/editor/")
            Response.Redirect(HelpersObnorelPublic.HTTP.Replace_HTTP_HOST(sUrl))
        End If
    End Sub

    ''' <summary>
    ''' After the page or handler has run, .aspx, .ashx and .xml responses are marked non-cacheable.
    ''' They get an expiry an hour in the past plus no-store, no server caching and no browser
    ''' history. Any exception while setting these is ignored.
    ''' </summary>
    Private Sub Global_PostRequestHandlerExecute(sender As Object, e As EventArgs) Handles Me.PostRequestHandlerExecute
        Try
            Dim extension As String = IO.Path.GetExtension(Current.Request.Path)
            If extension.EndsWith(".aspx", StringComparison.InvariantCultureIgnoreCase) Or
                extension.EndsWith(".ashx", StringComparison.InvariantCultureIgnoreCase) Or
                extension.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase) Then

                Response.Cache.SetCacheability(HttpCacheability.Server)
                Response.Cache.SetExpires(Now.AddHours(-1)) 'No Cache
                Response.Cache.SetNoStore()
                Response.Cache.SetNoServerCaching()
                Response.Cache.SetAllowResponseInBrowserHistory(False)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Global_BeginRequest(sender As Object, e As EventArgs) Handles Me.BeginRequest
        Dim extension As String = IO.Path.GetExtension(Current.Request.Path)
        ' Only .aspx pages run the checks below; static files, handlers and all other requests
        ' return here.
        If Not extension.EndsWith(".aspx", StringComparison.InvariantCultureIgnoreCase) Then
            Return
        End If

        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        ' These calls run before the connection and database checks below, which read the license
        ' and the AppDbConnections list back from application state.
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_BaseURL", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_NinjaToolsHelper", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("AppVarName_License", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("AppAllowCloseDbConnection", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_Context", False)
        HelpersAutoprov.Application.SetDbConnectionsII(False)

        CheckDbConnectionDefinition()

        CheckDb()

        ' This message only surfaces if an unhandled error later reaches Global_Error; a request
        ' that succeeds shows nothing.
        If Not HelpersObnorelPublic.SQL2.DbIsAccessible() Then
            pApplicationErrorString = "Data base is not accessible!<br>Please start the autoprovisioning editor to difine database connection or chech the config.ini file!"
        End If

        Dim lic As AutoprovLibs.ServerLicense.Lic = CType(HelpersAutoprov.Application.GetApplicationGlobalVariable("AppVarName_License"), AutoprovLibs.ServerLicense.Lic)

        ' A standalone server whose database returns no first agent GUID gets this message, which
        ' replaces the previous one when both conditions apply.
        If lic IsNot Nothing AndAlso lic.serverType = AutoprovLibs.ServerLicense.Enums.ServerType.Standalone AndAlso HelpersAutoprov.Queries.GlobalQueries.GetFirstAgentGUID() = "" Then
            pApplicationErrorString = "No data could be requested from database<br>DevArt connector is not registered!"
        End If

        'Response API V2
        Dim sType As AutoprovSharedLibs.Enums.Services.ServiceType = HelpersAutoprov.Service.GetServiceType
        ' Queue service calls still pass through all the checks above before the license variable
        ' is set with True and "1" is written as the response.
        If sType = AutoprovSharedLibs.Enums.Services.ServiceType.Queue Then
            HelpersAutoprov.Application.SetApplicationGlobalVariable("AppVarName_License", True)
            HelpersObnorelPublic.HTTP.ResponseString(CStr(1))
        End If
    End Sub

    Private Sub Global_EndRequest(sender As Object, e As EventArgs) Handles Me.EndRequest
    End Sub

    Private Sub Global_Error(sender As Object, e As EventArgs) Handles Me.Error
        ' Acts only when BeginRequest recorded a message; other errors keep ASP.NET's normal
        ' handling. Any non-empty string compares greater than "", so this works as a non-empty
        ' test.
        If pApplicationErrorString > "" Then
            Dim ctx As HttpContext = Current
            Dim lastError As Exception = ctx.Server.GetLastError()
            Dim errorInfo As New StringBuilder()
            errorInfo.AppendFormat("Error:<br>{0}", pApplicationErrorString)
            errorInfo.AppendFormat("<br><br>URL: {0}", ctx.Server.HtmlEncode(ctx.Request.Url.ToString()))
            errorInfo.AppendFormat("<br><br>Source: {0}", ctx.Server.HtmlEncode(lastError.Source))
            errorInfo.AppendFormat("<br><br>Message: {0}", ctx.Server.HtmlEncode(lastError.Message))
            ' The stack trace is HTML-encoded before its line breaks become <br>, so those tags
            ' survive while the trace text itself stays encoded.
            errorInfo.AppendFormat("<br><br>Stack trace:<br>{0}", Replace(ctx.Server.HtmlEncode(lastError.StackTrace), Environment.NewLine, "<br>"))
            ctx.Response.Clear()
            ctx.Response.Write(errorInfo)
            ' Clearing the error stops ASP.NET from showing its own error page, and Response.End
            ' then ends the request with only this text.
            ctx.Server.ClearError()
            ctx.Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Application state is shared by all application instances, so disposing any one of them
    ''' clears the license and tools helper entries for every instance until they are set again.
    ''' </summary>
    Private Sub Global_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Application.Lock()

        Application("Application_NinjaToolsHelper") = Nothing
        Application("AppVarName_License") = Nothing

        Application.UnLock()
    End Sub

End Class
