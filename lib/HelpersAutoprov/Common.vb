Namespace HelpersAutoprov
    Public Class Common
        ''' <summary>True when the licence's CPU id or its holder's CPU id is one of this machine's CPU ids.</summary>
        Public Shared Function IsValidCpuId(cpuID As String, holderCpuID As String) As Boolean
            For Each id As String In HelpersObnorelPublic.Common.GetCPUID
                If id > "" AndAlso (id = cpuID OrElse id = holderCpuID) Then Return True
            Next
            Return False
        End Function

        ''' <summary>The customer whose licensed server runs the licence calculation of every partner.</summary>
        Private Const GlobalAldeVanCustomerGUID As String = "5724c85885ed4c5b9a0d124ce1c30c4e"

        ''' <summary>True for a super admin (agent type admin) on a server licensed to that customer.</summary>
        Public Shared Function IsGlobalAldeVanSuperAdmin(customerGUID As String, agentType As HelpersObnorelPublic.Enums.AgentType) As Boolean
            Return HelpersObnorelPublic.Common.StringsEqual(customerGUID, GlobalAldeVanCustomerGUID) AndAlso agentType = HelpersObnorelPublic.Enums.AgentType.admin
        End Function

        ''' <summary>The same check under the name the pages use.</summary>
        Public Shared Function IsMelvaRexSuperAdmin(customerGUID As String, agentType As HelpersObnorelPublic.Enums.AgentType) As Boolean
            Return IsGlobalAldeVanSuperAdmin(customerGUID, agentType)
        End Function
    End Class
End Namespace
