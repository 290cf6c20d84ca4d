Imports System.Text.RegularExpressions

Namespace HelpersObnorelPublic
    ''' <summary>
    ''' HTML and CSS printed to PDF (A4) by headless Chromium (Debian's chromium). The layout is the
    ''' thread's own, so concurrent requests keep theirs: a caller sets all of it, then calls PrintPDF.
    ''' </summary>
    Public Class PDF
        Public Class Layout
            Public Class CSS
                <ThreadStatic> Public Shared Content As String
            End Class

            Public Class Header
                <ThreadStatic> Public Shared Show As Boolean
                ''' <summary>False: on the first page only.</summary>
                <ThreadStatic> Public Shared ShowOnEveryPage As Boolean
                ''' <summary>The least height of the header, in millimetres.</summary>
                <ThreadStatic> Public Shared Height As Integer
                <ThreadStatic> Public Shared Content As String
            End Class

            ''' <summary>There is no footer content: nothing is printed below the pages' content.</summary>
            Public Class Footer
                <ThreadStatic> Public Shared Show As Boolean
            End Class

            Public Class Content
                ''' <summary>Adds a blank page to an odd page count, for double-sided printing.</summary>
                <ThreadStatic> Public Shared AddBlankPageForDuplex As Boolean
                <ThreadStatic> Public Shared Content As String
            End Class
        End Class

        ''' <summary>The PDF of the layout; Nothing when Chromium made none.</summary>
        Public Shared Function PrintPDF() As Byte()
            Dim data As Byte() = Print(False)
            If data IsNot Nothing AndAlso Layout.Content.AddBlankPageForDuplex AndAlso PageCount(data) Mod 2 = 1 Then data = Print(True)
            Return data
        End Function

        Private Shared Function Print(blankPage As Boolean) As Byte()
            Dim header As String = String.Format("<div style=""min-height:{0}mm"">{1}</div>", Layout.Header.Height, Layout.Header.Content)
            Dim body As String = Layout.Content.Content
            If Layout.Header.Show AndAlso Layout.Header.ShowOnEveryPage Then
                ' A table's head is repeated on every page it runs over.
                body = String.Format("<table><thead><tr><td>{0}</td></tr></thead><tbody><tr><td>{1}</td></tr></tbody></table>", header, body)
            ElseIf Layout.Header.Show Then
                body = header & body
            End If
            If blankPage Then body &= "<div style=""break-before:page"">&nbsp;</div>"
            Dim html As String = String.Format("<!DOCTYPE html><html><head><meta charset=""utf-8""><style>@page {{ size:A4; margin:15mm; }} {0}</style></head><body>{1}</body></html>", Layout.CSS.Content, body)

            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "pdf_" & Common.NewGUID(32))
            IO.Directory.CreateDirectory(folder)
            Try
                Dim htmlFile As String = IO.Path.Combine(folder, "page.html")
                Dim pdfFile As String = IO.Path.Combine(folder, "page.pdf")
                IO.File.WriteAllText(htmlFile, html, New Text.UTF8Encoding(False))
                Dim args As String = String.Format("--headless --no-sandbox --disable-gpu --no-first-run --disable-background-networking --disable-component-update --disable-sync --user-data-dir=""{0}"" --no-pdf-header-footer --print-to-pdf=""{1}"" ""{2}""",
                                                   IO.Path.Combine(folder, "profile"), pdfFile, New Uri(htmlFile).AbsoluteUri)
                Dim info As New Diagnostics.ProcessStartInfo("chromium", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
                Using p As Diagnostics.Process = Diagnostics.Process.Start(info)
                    ' Its messages are read and dropped.
                    p.StandardOutput.ReadToEndAsync()
                    p.StandardError.ReadToEndAsync()
                    If Not p.WaitForExit(60000) Then p.Kill()
                End Using
                Return If(IO.File.Exists(pdfFile), IO.File.ReadAllBytes(pdfFile), Nothing)
            Finally
                InOut.DeleteDirectory(folder)
            End Try
        End Function

        Private Shared Function PageCount(data As Byte()) As Integer
            Return Regex.Matches(Text.Encoding.GetEncoding(28591).GetString(data), "/Type\s*/Page(?!s)").Count
        End Function
    End Class
End Namespace
