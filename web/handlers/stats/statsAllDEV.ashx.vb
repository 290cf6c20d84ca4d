Imports System.Web
Imports System.Web.SessionState
Imports System.Text
Imports AutoprovLibs.v2.Helpers.SQL2
Imports AutoprovLibs.v2.Helpers.JSON
Imports HelpersObnorelPublic

Public Class statsAllDEV : Implements System.Web.IHttpHandler, IRequiresSessionState

  Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

    Dim SV As SessionVars = Nothing
    Try : SV = context.Session("SessionVariables") : Catch : End Try
    If (SV Is Nothing) Then : Exit Sub : End If
    ' Requests without a session or without an agent GUID end here with nothing written.
    If (String.IsNullOrEmpty(SV.agent.GUID)) Then : Exit Sub : End If

    Dim lItems As List(Of PollsCounter) = New List(Of PollsCounter)
    Dim sql As New StringBuilder

    With sql
      ' Lite rows get "_LITE" appended to their SchemeGUID, so one scheme's lite and full counts
      ' come out as separate series; for example, scheme "abc" with IsLite true becomes
      ' "abc_LITE".
      .AppendLine("SELECT IF(IsLite, CONCAT(SchemeGUID, '_LITE'), SchemeGUID) AS SchemeGUID, IsLite, CreatedDate AS PollsDate, PollCount AS PollsCount")
      .AppendLine(" FROM `ninja_poll_counter`")
      .AppendLine(" ORDER BY PollsDate ASC;")

      ' The second statement in the same batch gives today's live figures, counting each LICID
      ' once per SchemeGUID and IsLite pair.
      .AppendLine("SELECT IF(IsLite, CONCAT(SchemeGUID, '_LITE'), SchemeGUID) AS SchemeGUID, IsLite, CURDATE() AS PollsDate, COUNT(DISTINCT(LICID)) AS PollsCount")
      .AppendLine(" FROM `ninja_poll_incoming`")
      .AppendLine(" GROUP BY SchemeGUID, IsLite;")
    End With

    ' The name array is matched to the result sets by position, so the two lookups below depend on
    ' the SELECT order above.
    Dim dSet As DataSet = SQL2.GetDataSet(sql.ToString, New String() {"ninja_poll_counter", "ninja_poll_incoming"})
    lItems = HelpersObnorelPublic.Data.DataTableToList(Of PollsCounter)(dSet.Tables("ninja_poll_counter"))
    ' Historical rows come first in date order, followed by today's rows from the incoming table.
    lItems.AddRange(HelpersObnorelPublic.Data.DataTableToList(Of PollsCounter)(dSet.Tables("ninja_poll_incoming")))

    json.ResponseJSonObject(lItems)

  End Sub

  ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
    Get
      Return False
    End Get
  End Property

  Public Class PollsCounter


    ''' <summary>
    ''' Property names match the column aliases of both SELECTs.
    ''' </summary>
    Public Property SchemeGUID As String
    Public Property IsLite As Boolean
    Public Property PollsDate As DateTime
    Public Property PollsCount As Integer

  End Class

End Class
