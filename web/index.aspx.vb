' Redirects every request during Init to a builder login page, and holds helpers and XML-mapped
' types for provisioning settings. One helper sets the value attribute of a named XML element
' inside text that may carry a prefix. Another rewrites a param line in a file with a regular
' expression and writes the result to the response. A seeding routine builds one random poll row
' per minute over a past window and saves them in one batch. The nested CloudLicense types map a
' license document through XmlSerializer attributes, and their constructors fill in default
' brands, params and modules.
Imports Libraries.Profile.Config

Public Class index
    Inherits System.Web.UI.Page

    Private Class XXX
        Public Property [bool] As Boolean
        Public Property number As Integer
    End Class

    ''' <summary>
    ''' Splits the input at the first "&lt;?xml", ignoring case, and keeps the text before it
    ''' verbatim. It parses the rest, sets the value attribute of the first element whose name
    ''' attribute equals nodeAttributeName, then returns the prefix plus the re-indented document.
    ''' Input with no declaration comes back unchanged. For example, "HDR&lt;?xml
    ''' version="1.0"?&gt;&lt;r&gt;&lt;p name="a" value="1"/&gt;&lt;/r&gt;" with "a" and "2" gives
    ''' "HDR" followed by the indented XML now holding value="2".
    ''' </summary>
    Private Shared Function ReplaceEXMLNodeAttributeValue(exmlString As String, nodeAttributeName As String, newValue As String) As String
        Dim exmlStart As String = ""
        Dim eXML As String = ""
        Dim exmlTagStart As String = "<?xml"
        Dim ret As String = Nothing
        ' IndexOf returns -1 when the declaration is absent, which selects the pass-through
        ' branch.
        Dim exmlTagStartPos As Integer = exmlString.IndexOf(exmlTagStart, StringComparison.InvariantCultureIgnoreCase)

        If exmlTagStartPos > -1 Then
            ' The prefix is kept aside so it can be put back unchanged in front of the rewritten
            ' XML.
            exmlStart = exmlString.Substring(0, exmlTagStartPos) : eXML = exmlString.Substring(exmlTagStartPos)
            Dim xDoc = New System.Xml.XmlDocument
            ' The XML text becomes UTF-8 bytes because XmlReader is fed from a stream here.
            Dim ms As System.IO.Stream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(eXML))
            ' Comments are kept in the loaded document, so they survive into the returned text.
            Dim settings = New System.Xml.XmlReaderSettings With {.IgnoreComments = False}
            Using reader = System.Xml.XmlReader.Create(ms, settings)
                xDoc.Load(reader)
            End Using
            ' The name sits inside a single-quoted XPath literal, so it must not contain a single
            ' quote. Only the first matching element in document order is changed.
            Dim xn = xDoc.SelectSingleNode(String.Format("//*[@name='{0}']", nodeAttributeName))
            If xn IsNot Nothing Then
                ' Only an existing attribute called value is overwritten. An element without one
                ' is left as it is, and nothing is added.
                For Each a As System.Xml.XmlAttribute In xn.Attributes
                    If HelpersObnorelPublic.Common.StringsEqual(a.Name, "value") Then a.Value = newValue
                Next
            End If
            ret = exmlStart + HelpersObnorelPublic.XML.Converts.IndentXML(xDoc)
        Else
            ret = exmlString
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reads an XML file from a fixed path and replaces each SystemBrandApplicationIcon param line
    ''' with one carrying a fixed value. It then writes the whole text to the response.
    ''' </summary>
    Private Sub ReplaceEXMLNodeAttributeValue_BIS()
        Dim xmlPath As String = "C:\NinjaAutoprovAppData\AAAA.xml"
        Dim err = New Exception
        Dim xmlString As String = HelpersObnorelPublic.InOut.FileToString(xmlPath, err)
        Dim replaceStart As String = "<param name=""SystemBrandApplicationIcon"" value="""
        Dim pt = "<param name=""SystemBrandApplicationIcon"" value=.* />"
        ' Multiline does not let "." cross a newline, so the greedy ".*" runs only to the last "
        ' />" on the same line as the param.
        Dim rg As New System.Text.RegularExpressions.Regex(pt, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Multiline)
        Dim MM = rg.Matches(xmlString)
        For Each Match As Text.RegularExpressions.Match In MM
            ' String.Replace changes every copy of the matched text. Identical lines are therefore
            ' all rewritten on the first pass, and later matches find nothing left to replace.
            If Match.Success Then xmlString = xmlString.Replace(Match.Value, String.Format("<param name=""SystemBrandApplicationIcon"" value=""{0}"" />", "ABCDEF"))
        Next
        Me.Response.Write(xmlString)
    End Sub

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        ' Replace removes every "../", so the target becomes "editor/builder/login.aspx", resolved
        ' against the current page's folder. Response.Redirect with one argument ends the
        ' response, so later page events do not run for this request.
        Response.Redirect(Replace("../../editor/builder/login.aspx", "../", ""))
    End Sub

    ''' <summary>
    ''' Builds seed poll rows and saves them in one call. The loop runs 0 To 72*60, giving 4321
    ''' rows, one per minute, from 72 hours ago up to about now.
    ''' </summary>
    Private Sub InsertPolls()
        Dim ps As String() = {"8be856dbc5644cffb46724c78a3f6ac4", "28811010cb854f7691faf906150604cb", "6dce26e9030e49b998a6eb15f584921f", "da3aa8f19ec54729921d888778b4f2e8", "31a7dee0203c4b9493e3cb352896e1ef", "96063b5f68104f1bb635429bbc93ef9e"}
        Dim MaxHours As Integer = 72
        Dim polls As New List(Of List(Of HelpersObnorelPublic.SQL2.FieldValue))
        For I As Integer = 0 To MaxHours * 60
            Dim p As New List(Of HelpersObnorelPublic.SQL2.FieldValue)
            ' Picks one of the ps scheme GUIDs at random, passing index bounds 0 and ps.Length - 1
            ' to GetRandomNumber.
            p.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", ps(HelpersObnorelPublic.Common.GetRandomNumber(0, ps.Length - 1))))
            p.Add(New HelpersObnorelPublic.SQL2.FieldValue("PollCount", HelpersObnorelPublic.Common.GetRandomNumber(1, 80)))
            ' Now is read again on every pass, so the timestamps also drift by the loop's own run
            ' time.
            p.Add(New HelpersObnorelPublic.SQL2.FieldValue("CreatedDate", Now.AddHours(-MaxHours).AddMinutes(I)))
            polls.Add(p)
        Next
        Dim t = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.AllUnprovPolls)
        Dim retun As Integer
        ' Every row goes to the table name resolved for AllUnprovPolls in a single SaveMultiRows
        ' call.
        HelpersObnorelPublic.SQL2.SaveMultiRows(t, polls, "GUID", GetType(String), True, retun)
    End Sub

    ''' <summary>
    ''' Root type of the license document, whose single license element carries all settings.
    ''' </summary>
    <Serializable> Public Class CloudLicense

        <System.Xml.Serialization.XmlElement(ElementName:="license")>
        Public Property License As licLicense
        ''' <summary>
        ''' Maps each property to a snake_case XML element. The lists are created at declaration, so
        ''' they exist before New adds its defaults.
        ''' </summary>
        <Serializable> Public Class licLicense
            <System.Xml.Serialization.XmlElement("force_is_demo")> Public Property ForceIsDemo As Boolean
            <System.Xml.Serialization.XmlElement("enable_branding")> Public Property EnableBranding As Boolean
            <System.Xml.Serialization.XmlElement("enable_sign_software")> Public Property EnableSignSoftware As Boolean
            <System.Xml.Serialization.XmlElement("allow_disable_poll")> Public Property AllowDisablePolling As Boolean
            <System.Xml.Serialization.XmlElement("enable_xwcg_echo")> Public Property EnableXWCGEchos As Boolean
            <System.Xml.Serialization.XmlElement("license_date")> Public Property LicenseDate As Date
            <System.Xml.Serialization.XmlElement("is_demo_license")> Public Property IsDemoLicense As Boolean
            <System.Xml.Serialization.XmlElement("customer_guid")> Public Property CustomerGUID As String
            <System.Xml.Serialization.XmlElement("cpu_id")> Public Property CpuID As String
            <System.Xml.Serialization.XmlElement("holder_cpu_id")> Public Property HolderCpuID As String
            <System.Xml.Serialization.XmlElement("salt_key")> Public Property SaltKey As String
            <System.Xml.Serialization.XmlElement("server_type")> Public Property ServerType As Enums.ServerType
            <System.Xml.Serialization.XmlElement("server_guid")> Public Property ServerGUID As String
            <System.Xml.Serialization.XmlElement("enable_fallback")> Public Property EnableFallback As Boolean
            <System.Xml.Serialization.XmlElement("seats")> Public Property Seats As Integer

            <System.Xml.Serialization.XmlElement("activate_poll_timer")> Public Property ActivatePollTimer As Boolean
            <System.Xml.Serialization.XmlElement("poll_timer")> Public Property PollTimer As Integer
            <System.Xml.Serialization.XmlElement("autoprov_url")> Public Property AutoprovURL As String
            <System.Xml.Serialization.XmlElement("fallback_autoprov_url")> Public Property FallbackAutoprovURL As String
            <System.Xml.Serialization.XmlElement("fallback_description")> Public Property FallbackDescription As String
            <System.Xml.Serialization.XmlElement("fallback_server_guid")> Public Property FallbackServerGUID As String
            <System.Xml.Serialization.XmlElement("append_is_demo_to_poll_fetch_url")> Public Property AppendIsDemoToPollFetchURL As Boolean
            ''' <summary>
            ''' These initializers run before the body of New, which is why New can call Add on
            ''' these lists without creating them.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("master_license_online_check")> Public Property MasterLicenseOnlineCheck As New LicMasterLicenseOnlineCheck
            ''' <summary>
            ''' XmlSerializer fills a list property by adding to the instance already there. Items
            ''' read from XML therefore follow the defaults that New put in.
            ''' </summary>
            <Xml.Serialization.XmlArrayItem("brand")> <Xml.Serialization.XmlArray("brands")> Public Property Brands As New List(Of LicBrand)
            <Xml.Serialization.XmlArray("primary_servers")> <Xml.Serialization.XmlArrayItem("primary_server")> Public Property PrimaryServers As New List(Of LicPrimaryServer)
            <Xml.Serialization.XmlArrayItem("param")> <Xml.Serialization.XmlArray("params")> Public Property Params As New List(Of LicParam)
            <Xml.Serialization.XmlArray("modules")> <Xml.Serialization.XmlArrayItem("module")> Public Property Modules As New List(Of LicModule)
            <Xml.Serialization.XmlElement("licensing")> Public Property Licensing As New LicLicensing
            ''' <summary>
            ''' Produces nested &lt;dalmetro&gt; elements inside an &lt;dalmetro&gt; wrapper.
            ''' </summary>
            <Xml.Serialization.XmlArray("dalmetro")> <Xml.Serialization.XmlArrayItem("dalmetro")> Public Property dalmeTro As New List(Of LicDalmetro)

            ''' <summary>
            ''' With no serialization attribute, this public property is written as an element named
            ''' Err.
            ''' </summary>
            Public Property Err As Enums.LicError

            ''' <summary>
            ''' Seeds the defaults a freshly built license carries. These are a primary server type,
            ''' two enabled brands, nine params mostly set to "0", and two enabled modules.
            ''' </summary>
            Public Sub New()
                Me.LicenseDate = #12/31/1899#
                Me.ServerType = Enums.ServerType.Primary

                Me.Brands.Add(New LicBrand() With {.Enabled = CBool(True), .BrandID = CInt(20), .BrandName = CStr("NinjaE"), .TemplateURL = "http://downloads.vendor.example/ninja/Enterprise/NinjaEnt.exe"})
                Me.Brands.Add(New LicBrand() With {.Enabled = CBool(True), .BrandID = CInt(100), .BrandName = CStr("Juggler"), .TemplateURL = "http://downloads.vendor.example/juggler/JugglerEnt.exe"})
                ' Param values are kept as strings, so CStr(16) stores "16" and CStr(0) stores
                ' "0".
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.OutlookPlugin__MaxVersion, .Value = CStr(16)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.OutlookPlugin__IsLicensed, .Value = CStr(0)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.Tapi__Enabled, .Value = CStr(0)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.P2PEncryption__Enabled, .Value = CStr(0)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.DesktopSharing__Enabled, .Value = CStr(0)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.System__Codecs__1080, .Value = CStr(0)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.System__Codecs__1080LicenseCount, .Value = CStr(2)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.System__Videocodecs__1001, .Value = CStr(0)})
                Me.Params.Add(New LicParam() With {.Type = Enums.Parameter.System__Videocodecs__1002, .Value = CStr(0)})

                ' In VB, CBool("1") reads the string as a number, so each module is enabled.
                Me.Modules.Add(New LicModule() With {.Enabled = CBool("1"), .Type = Enums.Modules.Contacts})
                Me.Modules.Add(New LicModule() With {.Enabled = CBool("1"), .Type = Enums.Modules.ACS_Provisioning})

            End Sub

        End Class


        Public Class Enums
            Public Enum LicError
                NotSet
                cannot_write_licence_file
                cannot_read_licence_file
                licence_file_is_empty
                error_reading_xml_to_dataset
                wrong_licence_file
                cpu_id_does_not_match
                licence_expired

                expected_CPU_ID
                expected_HOLDER_CPU_ID
                expected_SALT_KEY
                expected_SIMULTANEOUS_POLLS
                expected_POLL_TIMER
                expected_BRAND_ID
                expected_BRAND_NAME
                expected_AUTOPROV_URL
                expected_SETUP_DOWNLOAD_URL
            End Enum
            Public Enum ServerType
                ''' <summary>
                ''' XmlEnum makes the server type appear in XML as "0" or "1" rather than as the
                ''' member name.
                ''' </summary>
                <System.Xml.Serialization.XmlEnum("0")> Primary
                <System.Xml.Serialization.XmlEnum("1")> Fallback
            End Enum
            ''' <summary>
            ''' Member names encode a backslash path, with a double underscore standing for each
            ''' backslash, as LicParam converts them.
            ''' </summary>
            Public Enum Parameter
                NotSet
                OutlookPlugin__MaxVersion
                OutlookPlugin__IsLicensed
                Tapi__Enabled
                P2PEncryption__Enabled
                DesktopSharing__Enabled
                System__Codecs__1080
                System__Codecs__1080LicenseCount
                System__Videocodecs__1001
                System__Videocodecs__1002
            End Enum
            Public Enum Modules
                NotSet
                Contacts
                ''' <summary>
                ''' ACS_Provisioning is fixed at 6 while Contacts is 1, so the stored numbers are
                ''' not contiguous.
                ''' </summary>
                ACS_Provisioning = 6
            End Enum
        End Class


        ''' <summary>
        ''' Written as attributes on the master_license_online_check element. The initializers give
        ''' an enabled check every 30 minutes, with a limit of 20 and a counter starting at 0.
        ''' </summary>
        <Serializable> Public Class LicMasterLicenseOnlineCheck
            <System.Xml.Serialization.XmlAttribute("enabled")> Public Property Enabled As Boolean = True
            <System.Xml.Serialization.XmlAttribute("timer")> Public Property TimerMinutes As Integer = 30
            <System.Xml.Serialization.XmlAttribute("url")> Public Property URL As String = "https://www.provisioning.example/NinjaAutoprov/services.aspx?check_master_license"
            <System.Xml.Serialization.XmlAttribute("max_failures_enabled")> Public Property MaxFailuresEnabled As Integer = 20
            <System.Xml.Serialization.XmlAttribute("failures_counter")> Public Property FailuresCounter As Integer = 0
        End Class

        ''' <summary>
        ''' Public fields with XmlAttribute, so each brand is one brand element whose data sits
        ''' entirely in attributes.
        ''' </summary>
        <Serializable> Public Class LicBrand
            <System.Xml.Serialization.XmlAttribute("enabled")> Public Enabled As Boolean
            <System.Xml.Serialization.XmlAttribute("brand_id")> Public BrandID As Integer
            <System.Xml.Serialization.XmlAttribute("brand_name")> Public BrandName As String
            <System.Xml.Serialization.XmlAttribute("brand_template_url")> Public TemplateURL As String
        End Class

        <Serializable> Public Class LicPrimaryServer
            <System.Xml.Serialization.XmlAttribute("enabled")> Public Enabled As Boolean = False
            <System.Xml.Serialization.XmlAttribute("server_guid")> Public ServerGUID As String
            <System.Xml.Serialization.XmlAttribute("autoprov_url")> Public AutoprovURL As String
            <System.Xml.Serialization.XmlAttribute("description")> Public Description As String

            Public Sub New()
                ' In VB, a Nothing string compares equal to "", so an unset AutoprovURL takes this
                ' first branch.
                If AutoprovURL = "" Then
                    String.Format("http://{0}/NinjaAutoprov/", "localhost")
                Else
                    If Not AutoprovURL.StartsWith("http", StringComparison.InvariantCultureIgnoreCase) Then
                        AutoprovURL.Insert(0, "http://{0}")
                    End If
                    If Not AutoprovURL.EndsWith("/") Then
                        AutoprovURL = AutoprovURL & "/"
                    End If
                End If
            End Sub
        End Class

        <Serializable> Public Class LicParam
            ''' <summary>
            ''' Has no serialization attribute, so XmlSerializer writes it as a child element named
            ''' Type beside the name and value attributes.
            ''' </summary>
            Public Type As Enums.Parameter
            <System.Xml.Serialization.XmlAttribute("name")> Public Name As String
            <System.Xml.Serialization.XmlAttribute("value")> Public Value As String
            Public Sub New()
                ' Name and Type mirror each other. Name is the enum name with each "__" turned
                ' into "\" and a leading "\" added, so System__Codecs__1080 gives
                ' "\System\Codecs\1080".
                If Name = "" Then
                    Name = System.Enum.GetName(GetType(Enums.Parameter), Type)
                    Name = "\" & Replace(Name, "__", "\")
                End If
                If Type = Enums.Parameter.NotSet Then
                    ' The reverse mapping turns "\System\Codecs\1080" into
                    ' "__System__Codecs__1080". The leading "__" is then dropped so TryParse can
                    ' match the member name.
                    Dim n As String = Replace(Name, "\", "__")
                    ' "" < n holds only for a non-empty string, and a Nothing string counts as
                    ' empty here, so StartsWith is never called on Nothing.
                    If "" < n AndAlso n.StartsWith("__") Then n = n.Substring(2)
                    ' On failure, TryParse sets Type to the default value 0, which is NotSet.
                    System.Enum.TryParse(n, Type)
                End If
            End Sub
        End Class

        <Serializable> Public Class LicModule
            Public Type As Enums.Modules
            <System.Xml.Serialization.XmlAttribute("name")> Public Name As String
            <System.Xml.Serialization.XmlAttribute("enabled")> Public Enabled As Boolean
            Public Sub New()
                If Name = "" Then
                    Name = System.Enum.GetName(GetType(Enums.Parameter), Type)
                End If
                ' Falls back to parsing Name only when Type is still NotSet. An unknown name
                ' leaves Type as NotSet.
                If Type = Enums.Modules.NotSet Then System.Enum.TryParse(Name, Type)
            End Sub
        End Class

        ''' <summary>
        ''' Flags and the request URL are written as attributes. TrialDays has no attribute, so it
        ''' is written as a child element and defaults to 7.
        ''' </summary>
        <Serializable> Public Class LicLicensing
            <System.Xml.Serialization.XmlAttribute("enabled")> Public Enabled As Boolean = False
            <System.Xml.Serialization.XmlAttribute("use_intern_request")> Public UseInternRequest As Boolean = False
            <System.Xml.Serialization.XmlAttribute("request_url")> Public RequestURL As String = ""
            <System.Xml.Serialization.XmlAttribute("request_remote_ips")> Public RequestRemoteIPs As New List(Of String)
            Public TrialDays As Integer = 7

        End Class

        ''' <summary>
        ''' Each entry is an inner dalmetro element with schemeGUID and description attributes.
        ''' </summary>
        <Serializable> Public Class LicDalmetro
            <System.Xml.Serialization.XmlAttribute("schemeGUID")> Public SchemeGUID As String
            <System.Xml.Serialization.XmlAttribute("description")> Public Description As String
        End Class

    End Class

End Class
