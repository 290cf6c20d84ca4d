Namespace AutoprovLibs.v2017.Structures
    ''' <summary>A scheme's licence keys (not deleted): how many, and the sum of their licence counters.</summary>
    Public Class StatsLicensesCounters
        Public Property SchemeDescription As String
        Public Property LicensesQty As Integer
        Public Property LicensesSum As Integer
    End Class
End Namespace
