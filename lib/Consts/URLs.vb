Namespace Consts
    ''' <summary>
    ''' URLs of the site's style sheets and images. They are relative, as the pages use them in raw
    ''' HTML too: every page is two folders below the site root (editor/folder/page.aspx).
    ''' </summary>
    Public Class URLs
        ''' <summary>
        ''' Kendo UI style sheets, kept under skins/kendo rather than in the images folder.
        ''' </summary>
        Public Class CSS
            ''' <summary>
            ''' On a page at /editor/schemes/list.aspx, "../../skins/kendo/kendo.common.min.css"
            ''' resolves to /skins/kendo/kendo.common.min.css; on a page at any other depth it would
            ''' point elsewhere.
            ''' </summary>
            Public Const kendoCommon As String = "../../skins/kendo/kendo.common.min.css"
            Public Const kendoSilver As String = "../../skins/kendo/kendo.silver.min.css"
        End Class

        Public Class Images
            ''' <summary>
            ''' Every icon constant below is built as FolderPath &amp; file name, which Visual Basic
            ''' folds at compile time, so they stay Const and all follow a change to FolderPath.
            ''' </summary>
            Public Const FolderPath As String = "../../skins/default/images/"

            ''' <summary>Icon file names: ico + size + _ + name, e.g. ico16_edit.png.</summary>
            Public Class Icons
                ''' <summary>
                ''' Holds the icons whose file names begin with ico16_, as x32 and x48 hold those
                ''' beginning ico32_ and ico48_.
                ''' </summary>
                Public Class x16
                    ''' <summary>{0} is True or False.</summary>
                    Public Const true_false As String = FolderPath & "ico16_{0}.png"
                    ''' <summary>
                    ''' [true] and [false] are bracketed because True and False are Visual Basic
                    ''' keywords; the file names keep the capital letter, matching Boolean's text.
                    ''' </summary>
                    Public Const [true] As String = FolderPath & "ico16_True.png"
                    Public Const [false] As String = FolderPath & "ico16_False.png"
                    Public Const accounts As String = FolderPath & "ico16_accounts.png"
                    Public Const add As String = FolderPath & "ico16_add.png"
                    Public Const billing_true As String = FolderPath & "ico16_billing_true.png"
                    ''' <summary>
                    ''' brand_, filter_ and sync_ carry the trailing underscore of their file names;
                    ''' brandX is a separate file.
                    ''' </summary>
                    Public Const brand_ As String = FolderPath & "ico16_brand_.png"
                    Public Const brandX As String = FolderPath & "ico16_brandX.png"
                    Public Const clock As String = FolderPath & "ico16_clock.png"
                    Public Const compile As String = FolderPath & "ico16_compile.png"
                    Public Const contacts As String = FolderPath & "ico16_contacts.png"
                    Public Const delete As String = FolderPath & "ico16_delete.png"
                    Public Const download As String = FolderPath & "ico16_download.png"
                    Public Const duplicate As String = FolderPath & "ico16_duplicate.png"
                    Public Const edit As String = FolderPath & "ico16_edit.png"
                    Public Const filter As String = FolderPath & "ico16_filter.png"
                    Public Const filter_ As String = FolderPath & "ico16_filter_.png"
                    Public Const folder As String = FolderPath & "ico16_folder.png"
                    Public Const logs As String = FolderPath & "ico16_logs.png"
                    Public Const params As String = FolderPath & "ico16_params.png"
                    Public Const paramsEditor As String = FolderPath & "ico16_paramsEditor.png"
                    Public Const restore As String = FolderPath & "ico16_restore.png"
                    Public Const sendMessage As String = FolderPath & "ico16_sendMessage.png"
                    Public Const setup As String = FolderPath & "ico16_setup.png"
                    Public Const stats As String = FolderPath & "ico16_stats.png"
                End Class

                Public Class x32
                    Public Const duplicate As String = FolderPath & "ico32_duplicate.png"
                    Public Const info As String = FolderPath & "ico32_info.png"
                    Public Const upload As String = FolderPath & "ico32_upload.png"
                End Class

                Public Class x48
                    Public Const downloadfile As String = FolderPath & "ico48_downloadfile.png"
                    Public Const import As String = FolderPath & "ico48_import.png"
                    ''' <summary>
                    ''' The only .gif among the icons; all the others are .png.
                    ''' </summary>
                    Public Const loading As String = FolderPath & "ico48_loading.gif"
                    Public Const pdf As String = FolderPath & "ico48_pdf.png"
                    Public Const sync_ As String = FolderPath & "ico48_sync_.png"
                End Class
            End Class
        End Class
    End Class
End Namespace
