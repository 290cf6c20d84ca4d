Imports System.Web
Imports System.Web.SessionState
Imports System.Text
Imports AutoprovLibs.v2.Helpers.SQL2
Imports AutoprovLibs.v2.Helpers.JSON
Imports HelpersObnorelPublic

Public Class statsDEV : Implements System.Web.IHttpHandler, IRequiresSessionState


  Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

    Dim SV As SessionVars = Nothing
    Try : SV = context.Session("SessionVariables") : Catch : End Try
    If (SV Is Nothing) Then : Exit Sub : End If
    If (String.IsNullOrEmpty(SV.agent.GUID)) Then : Exit Sub : End If


    Dim sSID As String = context.Request.QueryString("sid")
    ' A request without a sid gets no response body.
    If (String.IsNullOrEmpty(sSID)) Then : Exit Sub : End If
    ' Backslashes and single quotes are doubled before the value goes inside the quoted SQL
    ' literals below; for example, O'x becomes O''x.
    Dim sSafeSID As String = sSID.Replace("\", "\\").Replace("'", "''")
    Dim lItems As List(Of PollsCounter) = New List(Of PollsCounter)
    Dim sql As New StringBuilder

    With sql
      .Append("SELECT PollCount AS PollsCount, CreatedDate AS PollsDate")
      .Append(" FROM `ninja_poll_counter`")
      .AppendFormat(" WHERE SchemeGUID='{0}'", sSafeSID)
      ' Sorting by date keeps the history in ascending order ahead of the entry appended for
      ' today.
      .Append(" ORDER BY PollsDate ASC")
    End With

    Dim dt As DataTable = SQL2.GetDataTable(sql)
    lItems = HelpersObnorelPublic.Data.DataTableToList(Of PollsCounter)(dt)

    ' Counts the distinct LICIDs in the incoming table for the same scheme, using the same escaped
    ' filter, and converts the result to Integer.
    Dim iCurrentPollsCounter As Integer = SQL2.SELECT_SCALAR_FROM_TABLE("ninja_poll_incoming", "COUNT(DISTINCT(LICID))", String.Format("SchemeGUID='{0}'", sSafeSID), GetType(String))
    ' Today's live count is added last, dated at midnight of the server's current date, after the
    ' stored history.
    lItems.Add(New PollsCounter With {
               .PollsDate = Today,
               .PollsCount = iCurrentPollsCounter})
    json.ResponseJSonObject(lItems)


  End Sub

  ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
    Get
      Return False
    End Get
  End Property

  Public Class PollsCounter

    ''' <summary>
    ''' Property names match the aliases PollsDate and PollsCount used in the query.
    ''' </summary>
    Public Property PollsDate As DateTime
    Public Property PollsCount As Integer

  End Class

End Class
