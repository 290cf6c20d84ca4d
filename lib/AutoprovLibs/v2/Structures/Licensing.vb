Namespace AutoprovLibs.v2.Structures
    ''' <summary>A price tier of a partner's profile.</summary>
    Public Class LicensePricing
        Public Property GUID As String
        Public Property CustomerGUID As String
        Public Property SchemeGUID As String
        Public Property CalculationStart As Date
        ''' <summary>
        ''' A Double, not a Decimal, so amounts computed from it carry binary floating-point
        ''' rounding.
        ''' </summary>
        Public Property UnitPrice As Double
        Public Property LowerQuantityLimit As Integer
    End Class

    ''' <summary>A partner/profile pair that has licence requests.</summary>
    Public Class LicenseCalculationScheme
        ''' <summary>
        ''' Carries the partner's and profile's descriptions beside their GUIDs, so a list of pairs
        ''' can be shown without further lookups.
        ''' </summary>
        Public Property SchemeGUID As String
        Public Property CustomerGUID As String
        Public Property CustomerDesc As String
        Public Property SchemeDesc As String
    End Class

    ''' <summary>Contents of extern_scheme_definitions.xml.</summary>
    <Xml.Serialization.XmlRoot("extern_schemes")>
    Public Class ExternSchemesDefinition
        ''' <summary>
        ''' XmlElement on a list writes each customer as a &lt;customer&gt; element directly under
        ''' &lt;extern_schemes&gt;, with no wrapping element; ExternSchemes does the same with
        ''' &lt;scheme&gt;, e.g. &lt;customer guid=".." description=".."&gt;&lt;scheme guid=".."
        ''' is_lite="true"/&gt;&lt;/customer&gt;.
        ''' </summary>
        <Xml.Serialization.XmlElement("customer")> Public Property Customers As New List(Of Customer)

        Public Class Customer
            <Xml.Serialization.XmlAttribute("guid")> Public Property CustomerGUID As String
            <Xml.Serialization.XmlAttribute("description")> Public Property Description As String
            <Xml.Serialization.XmlElement("scheme")> Public Property ExternSchemes As New List(Of ExternScheme)

            Public Class ExternScheme
                <Xml.Serialization.XmlAttribute("guid")> Public Property SchemeGUID As String
                <Xml.Serialization.XmlAttribute("description")> Public Property Description As String
                ''' <summary>A name of AutoprovLibs.v2017.Cloud.Enums.LicenseLevelOfProduct, or none.</summary>
                <Xml.Serialization.XmlAttribute("license_level_of_product")> Public Property LicenseLevelOfProduct As String
                ''' <summary>
                ''' A missing is_lite attribute leaves False; XmlSerializer reads only "true",
                ''' "false", "1" or "0" here and fails on other text.
                ''' </summary>
                <Xml.Serialization.XmlAttribute("is_lite")> Public Property IsLite As Boolean
            End Class
        End Class
    End Class
End Namespace
