Namespace HelpersObnorelPublic
    ''' <summary>HTML from controls and small tags.</summary>
    Public Class HTML
        Public Enum LinkTarget
            _blank
        End Enum

        ''' <summary>The HTML the control renders.</summary>
        Public Shared Function RenderControl(control As UI.Control) As String
            Using sw As New IO.StringWriter, hw As New UI.HtmlTextWriter(sw)
                control.RenderControl(hw)
                Return sw.ToString
            End Using
        End Function

        ''' <summary>
        ''' Appends a cell to the last row unless newRow is set. An empty table always starts a new
        ''' row. The text is HTML.
        ''' </summary>
        Public Shared Sub AddTD(tbl As UI.WebControls.Table, newRow As Boolean, text As String, Optional cssClass As String = "", Optional colspan As Integer = 1)
            Dim tr As UI.WebControls.TableRow
            If tbl.Rows.Count = 0 Or newRow Then
                tr = New UI.WebControls.TableRow
                tbl.Rows.Add(tr)
            Else
                tr = tbl.Rows(tbl.Rows.Count - 1)
            End If
            Dim td As New UI.WebControls.TableCell
            tr.Cells.Add(td)
            td.ColumnSpan = colspan
            If cssClass <> "" Then td.Attributes.Add("class", cssClass)
            td.Text = text
        End Sub

        ''' <summary>An img tag; alt is also its tool tip, onclick (JavaScript) makes it clickable.</summary>
        Public Shared Function ImageTag(url As String, alt As String, onclick As String, cssClass As String) As String
            Dim sb As New Text.StringBuilder
            sb.AppendFormat("<img src=""{0}"" alt=""{1}"" title=""{1}"" border=""0""", HttpUtility.HtmlAttributeEncode(url), HttpUtility.HtmlAttributeEncode(alt))
            If onclick <> "" Then sb.AppendFormat(" onclick=""{0}"" style=""cursor:pointer""", HttpUtility.HtmlAttributeEncode(onclick))
            If cssClass <> "" Then sb.AppendFormat(" class=""{0}""", HttpUtility.HtmlAttributeEncode(cssClass))
            sb.Append(" />")
            Return sb.ToString
        End Function

        ''' <summary>An a tag around innerHtml.</summary>
        Public Shared Function LinkTag(url As String, innerHtml As String, cssClass As String, target As LinkTarget) As String
            Dim sb As New Text.StringBuilder
            sb.AppendFormat("<a href=""{0}"" target=""{1}""", HttpUtility.HtmlAttributeEncode(url), target.ToString)
            If cssClass <> "" Then sb.AppendFormat(" class=""{0}""", HttpUtility.HtmlAttributeEncode(cssClass))
            sb.AppendFormat(">{0}</a>", innerHtml)
            Return sb.ToString
        End Function
    End Class
End Namespace
