Namespace HelpersObnorelTelerik.Style
    ''' <summary>The grids' look (the classes the Telerik stand-in renders), in the page header.</summary>
    Public Class RadGrid
        ''' <summary>
        ''' Every call builds the same rules and registers them under one fixed key. Repeated calls
        ''' in a request therefore add the style block to the header only once.
        ''' </summary>
        Public Shared Sub SetStyle_Autoprov()
            Dim css As New Text.StringBuilder
            css.AppendLine(".RadGrid table { border-collapse:collapse; width:100%; }")
            css.AppendLine(".RadGrid th, .RadGrid td { padding:3px 5px; border-bottom:1px solid #ddd; font-size:12px; }")
            css.AppendLine(".RadGrid .rgHeader th { background:#e8edf3; }")
            css.AppendLine(".RadGrid .rgAltRow { background:#f7f9fb; }")
            css.AppendLine(".RadGrid .rgRowDeleted { color:gray; text-decoration:line-through; }")
            css.AppendLine(".RadGrid .rgCommandRow td, .RadGrid .rgPager td { background:#f0f0f0; }")
            css.AppendLine(".RadGrid .rgCurrentPage { font-weight:bold; }")
            ' The StringBuilder itself is passed. RegisterStyleBlock calls its ToString, and the
            ' block is written into the header at PreRenderComplete.
            HelpersObnorelPublic.Styles.RegisterStyleBlock(css, "HelpersObnorelTelerik.Style.RadGrid")
        End Sub
    End Class
End Namespace
