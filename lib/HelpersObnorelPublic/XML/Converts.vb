Namespace HelpersObnorelPublic
    Partial Public Class XML
        ''' <summary>
        ''' Converts an XmlDocument back to readable, indented text.
        ''' </summary>
        Public Class Converts
            ''' <summary>The document as indented text.</summary>
            Public Shared Function IndentXML(doc As Global.System.Xml.XmlDocument) As String
                Dim sb As New Text.StringBuilder
                ' OmitXmlDeclaration is true unless the document's first node is an XML
                ' declaration, so the output keeps a declaration only when the document had one.
                ' An empty document writes none.
                Dim settings As New Global.System.Xml.XmlWriterSettings With {.Indent = True, .OmitXmlDeclaration = doc.FirstChild Is Nothing OrElse doc.FirstChild.NodeType <> Global.System.Xml.XmlNodeType.XmlDeclaration}
                Using w As Global.System.Xml.XmlWriter = Global.System.Xml.XmlWriter.Create(sb, settings)
                    doc.Save(w)
                End Using
                ' The Using block disposes the writer first, so the StringBuilder holds the
                ' complete text when it is read.
                Return sb.ToString
            End Function
        End Class
    End Class
End Namespace
