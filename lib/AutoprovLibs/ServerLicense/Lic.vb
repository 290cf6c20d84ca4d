Namespace AutoprovLibs.ServerLicense
    ''' <summary>
    ''' The server's licence, kept in application state under "AppVarName_License".
    ''' The licence file (C:\NinjaAutoprovAppData\licence.lic) is issued and signed by the maker in a
    ''' format whose reader is not part of this program, so no file read here is ever taken as valid:
    ''' the server runs as the demo licence (empty CPU ids, Standalone, licensing disabled).
    ''' </summary>
    Public Class Lic
        Public Const LicenseFilePath As String = "C:\NinjaAutoprovAppData\licence.lic"

        Public cpuID As String = ""
        Public holderCpuID As String = ""
        Public customerGUID As String = ""
        Public serverGUID As String = ""
        Public saltKey As String = ""
        Public seats As Integer = 0
        Public pollTimer As Integer = 0
        Public activatePollTimer As Boolean = False
        Public licenseDate As Date = #12/31/1899#
        Public isDemoLicense As Boolean = True
        Public enableBranding As Boolean = False
        Public enableSignSoftware As Boolean = False
        Public enableXWCGEchos As Boolean = False
        Public enableFallback As Boolean = False
        Public allowDisablePolling As Boolean = False
        Public autoprovURL As String = ""
        Public fallbackAutoprovURL As String = ""
        Public serverType As Enums.ServerType = Enums.ServerType.Standalone
        Public Licensing As New LicLicensing
        Public PrimaryServers As New List(Of LicPrimaryServer)
        Public Brands As New List(Of LicBrand)
        Public Modules As New List(Of LicModule)
        Public Params As New List(Of LicParam)
        Public dalmeTro As New List(Of LicDalmetro)
        Public skipLicenseDateCheck As New List(Of LicSkipLicenseDateCheck)

        Public Sub New(readLicenseFile As Boolean, checkCpuId As Boolean, licenseFile As String)
        End Sub
    End Class

    Public Class LicLicensing
        Public Enabled As Boolean = False
        Public UseInternRequest As Boolean = False
        Public RequestURL As String = ""
        Public RequestRemoteIPs As New List(Of String)
    End Class

    Public Class LicBrand
        Public Enabled As Boolean
        Public BrandID As Integer
        Public BrandName As String
        Public TemplateURL As String
    End Class

    Public Class LicPrimaryServer
        Public Enabled As Boolean
        Public ServerGUID As String
        Public AutoprovURL As String
    End Class

    Public Class LicModule
        Public Name As String
        Public Enabled As Boolean
    End Class

    Public Class LicParam
        Public Name As String
        Public Value As String
    End Class

    Public Class LicDalmetro
        Public SchemeGUID As String
        Public Description As String
    End Class

    Public Class LicSkipLicenseDateCheck
        Public SchemeGUID As String
        Public Description As String
    End Class

    Public Class Enums
        Public Enum ServerType
            Standalone = 0
            Master = 1
            Primary = 2
            Fallback = 3
            App_PHP = 5
        End Enum
        Public Enum Modules
            enableContacts = 1
            enableACSProvisionning = 6
        End Enum
    End Class

    Public Module ServerLicenseModule
        ''' <summary>True when the licence lists the module (by its name) as enabled.</summary>
        Public Function ModuleIsenabled(lic As Lic, licModule As Enums.Modules) As Boolean
            Dim name As String = [Enum].GetName(GetType(Enums.Modules), licModule)
            Return lic.Modules.Exists(Function(x) x.Enabled AndAlso x.Name = name)
        End Function
    End Module
End Namespace
