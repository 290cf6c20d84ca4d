Namespace HelpersObnorelPublic
    ''' <summary>The rights of the logged-in agent, as the pages test them.</summary>
    Public Class PageRights
        ''' <summary>
        ''' A super admin has every right: setting isSuperAdmin clears the agent's Rights list
        ''' (Queries2.Common.SetSingleValue). Any other agent has the rights on its list.
        ''' </summary>
        Public Shared Function HasRight(agent As Structures.Agent, right As Integer) As Boolean
            If agent.AgentType = Enums.AgentType.admin Then Return True
            Return agent.Rights.Contains(right)
        End Function

        ''' <summary>Without the show right the page shows only the message, and the response ends.</summary>
        Public Shared Sub HasPageRights(agent As Structures.Agent, rightShow As Boolean, rightEdit As Boolean, message As String, editControls As Object)
            If rightShow Then Return
            Dim response As HttpResponse = HttpContext.Current.Response
            response.Clear()
            response.Write(HttpUtility.HtmlEncode(message))
            response.End()
        End Sub

        ''' <summary>Hides all the controls of the page's form and shows the message (HTML) instead.</summary>
        Public Shared Sub ClearPageControls(message As String)
            Dim form As UI.HtmlControls.HtmlForm = CType(HttpContext.Current.Handler, UI.Page).Form
            For Each c As UI.Control In form.Controls
                c.Visible = False
            Next
            form.Controls.Add(New UI.LiteralControl(message))
        End Sub

        ''' <summary>The same with the numbers of the show and edit rights.</summary>
        Public Shared Sub HasPageRights(agent As Structures.Agent, rightShow As Integer, rightEdit As Integer, message As String, editControls As Object)
            HasPageRights(agent, HasRight(agent, rightShow), HasRight(agent, rightEdit), message, editControls)
        End Sub
    End Class
End Namespace
