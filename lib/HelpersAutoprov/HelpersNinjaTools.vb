Namespace HelpersAutoprov
    ''' <summary>Text encryption with a key, as the editor's tools use it.</summary>
    Public Class HelpersNinjaTools
        Public Shared Function EncryptString(text As String, key As String) As String
            Return AutoprovLibs.v2017.Cloud.AESCrypto.Encryption.String2String(text, key)
        End Function

        Public Shared Function DecryptString(text As String, key As String) As String
            Return AutoprovLibs.v2017.Cloud.AESCrypto.Decryption.String2String(text, key)
        End Function
    End Class
End Namespace
