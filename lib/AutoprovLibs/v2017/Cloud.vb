Namespace AutoprovLibs.v2017
    Public Class Cloud
        ''' <summary>Key of the params_enc column (params stored encrypted in the database).</summary>
        Public Const AES_Encryption_DATABASE_INTERNAL_KEY As String = "params_enc"

        ''' <summary>AES-256 of UTF-8 text to Base64 and back; the key is derived from the key text.</summary>
        Public Class AESCrypto
            Private Shared Function Create(key As String) As Security.Cryptography.Aes
                Dim derived As New Security.Cryptography.Rfc2898DeriveBytes(If(key, ""), Text.Encoding.UTF8.GetBytes("AESCrypto"), 1000)
                Dim aes As Security.Cryptography.Aes = Security.Cryptography.Aes.Create()
                aes.Key = derived.GetBytes(32)
                aes.IV = derived.GetBytes(16)
                Return aes
            End Function

            Public Class Encryption
                Public Shared Function String2String(value As String, key As String) As String
                    Dim data As Byte() = Text.Encoding.UTF8.GetBytes(If(value, ""))
                    Using aes As Security.Cryptography.Aes = Create(key)
                        Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
                    End Using
                End Function
            End Class

            Public Class Decryption
                Public Shared Function String2String(value As String, key As String) As String
                    Dim data As Byte() = Convert.FromBase64String(If(value, ""))
                    Using aes As Security.Cryptography.Aes = Create(key)
                        Return Text.Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
                    End Using
                End Function
            End Class
        End Class

        Public Class Enums
            ''' <summary>The product a licence key was sold as; its name is stored with the polls and the statements.</summary>
            Public Enum LicenseLevelOfProduct
                Smartlicensing_SF_NinjaRMM_2023_CiscoHWRegister_Basic = 1
                Smartlicensing_SF_NinjaRMM_2023_CiscoHWRegister_Trial = 2
            End Enum
        End Class
    End Class
End Namespace
