Imports System.Web
Imports System.Web.SessionState

Public Class polling : Implements System.Web.IHttpHandler, IRequiresSessionState




  Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

    Dim SV As SessionVars = Nothing
    ' Any exception while reading the session is swallowed, leaving the variable Nothing so the
    ' request ends below with an empty response.
    Try : SV = context.Session("SessionVariables") : Catch : End Try
    If (SV Is Nothing) Then : Exit Sub : End If
    If (SV.agent.GUID = "") Then : Exit Sub : End If

    Dim sSID As String = context.Request.QueryString("sid")
    Dim iPeriod As Integer = 1
    Dim iInterval As Integer = 300
    ' TryParse sets iPeriod to 0 when it fails, so the default of 1 is put back; a missing or
    ' non-numeric period gives 1, while "0" or a negative number passes through unchanged.
    If (Not Integer.TryParse(context.Request.QueryString("period"), iPeriod)) Then
      iPeriod = 1
    End If
    ' A missing or unparsable interval falls back to 300 in the same way.
    If (Not Integer.TryParse(context.Request.QueryString("interval"), iInterval)) Then
      iInterval = 300
    End If

    Dim result As List(Of AutoprovLibs.v2.Structures.DB.poll_counter) = Queries2.Stats.Polling.GetPollStats(sSID, iPeriod, iInterval)
    HelpersObnorelPublic.json.ResponseJSonObject(result)
  End Sub

  ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
    Get
      ' Not reusable, so ASP.NET creates a new handler instance for each request.
      Return False
    End Get
  End Property

End Class
