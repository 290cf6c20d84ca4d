Namespace HelpersAutoprov
    Public Class XmlParams2
        ''' <summary>
        ''' A parameter's default from the default template XML (C:\NinjaAutoprovAppData\Templates\params.xml:
        ''' elements &lt;param name="\path" value="..." /&gt;); "" when the file or the parameter is missing.
        ''' </summary>
        Public Shared Function getParamValue(path As String) As String
            Try
                Dim doc As New XmlDocument
                doc.Load(Config.APP_DATA_FOLDER & "Templates\params.xml")
                For Each node As XmlNode In doc.GetElementsByTagName("param")
                    If node.Attributes("name") IsNot Nothing AndAlso node.Attributes("name").Value = path Then Return node.Attributes("value").Value
                Next
            Catch ex As Exception
            End Try
            Return ""
        End Function
    End Class
End Namespace
