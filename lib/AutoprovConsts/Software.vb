Namespace AutoprovConsts
    Public Class Software
        ''' <summary>
        ''' The query string parameters of a software's fetch URL (xwcg.aspx): each name with its value,
        ''' whose %%tokens%% are replaced by the values of the request.
        ''' </summary>
        Public Class FetchURL
            Public Class Names
                Public Const Base As String = "base"
                Public Const SipUserData As String = "sipuser"
                Public Const SipUserPwd As String = "sippwd"
            End Class

            Public Class Values
                Public Const Base As String = "%%license_id%%|%%oldlicense_id%%|%%lcid%%|%%tagstr%%|%%winuser%%|%%winworkgroup%%|%%windomain%%|%%wincomputername%%|%%winlocalip%%"
                Public Const SipUserData As String = "%%intusername%%|%%userid%%|%%authusername%%|%%displayname%%"
                Public Const SipUserPwd As String = "%%intpassword%%|%%password%%"
            End Class
        End Class
    End Class
End Namespace
