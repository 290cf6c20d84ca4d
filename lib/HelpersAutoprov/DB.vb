Namespace HelpersAutoprov
    ''' <summary>
    ''' Only the names that differ from the lower-cased member name need a case here. PollRequests
    ''' gives "poll_requests" rather than "pollrequests", extern_polls maps to a different name, and
    ''' keys_request_licenseCalculation gains an underscore. Cases such as schemes or Accounts give
    ''' what Case Else would give anyway.
    ''' </summary>
    Public Class DB

        ''' <summary>
        ''' The table name of a dbTables value: "ninja_" and the member name in lower case, the
        ''' prefix the SQL literals of the parts use (`ninja_schemes`, `ninja_poll_counter`,
        ''' `ninja_poll_requests`, ...). Aliases share their value and so their name. Needs no
        ''' HttpContext and no database: it runs in Shared field initialisers.
        ''' </summary>
        Public Shared Function GetTableName(table As AutoprovConsts.dbTables) As String
            Dim name As String
            Select Case table
                Case AutoprovConsts.dbTables.schemes : name = "schemes"
                Case AutoprovConsts.dbTables.params : name = "params"
                Case AutoprovConsts.dbTables.agents : name = "agents"
                Case AutoprovConsts.dbTables.groups : name = "groups"
                Case AutoprovConsts.dbTables.Accounts : name = "accounts"
                Case AutoprovConsts.dbTables.Files : name = "files"
                Case AutoprovConsts.dbTables.contact_groups : name = "contact_groups"
                Case AutoprovConsts.dbTables.Messages : name = "messages"
                Case AutoprovConsts.dbTables.PollRequests : name = "poll_requests"
                Case AutoprovConsts.dbTables.extern_polls : name = "poll_incoming"
                ' The member already carries the prefix. Without this case the result would be
                ' "ninja_ninja_poll_counter"; here it becomes "ninja_poll_counter".
                Case AutoprovConsts.dbTables.ninja_poll_counter : name = "poll_counter"
                Case AutoprovConsts.dbTables.ninja_poll_incoming_month_distinct : name = "poll_incoming_month_distinct"
                Case AutoprovConsts.dbTables.keys_licensePricing : name = "keys_licensepricing"
                Case AutoprovConsts.dbTables.keys_licenseCodes : name = "keys_licensecodes"
                Case AutoprovConsts.dbTables.keys_request_history : name = "keys_request_history"
                Case AutoprovConsts.dbTables.keys_request_customers : name = "keys_request_customers"
                Case AutoprovConsts.dbTables.keys_request_licenseCalculation : name = "keys_request_license_calculation"
                Case AutoprovConsts.dbTables.service_licenseCalculation_requestCalculationHardcopy : name = "keys_request_license_calculation_hardcopy"
                Case AutoprovConsts.dbTables.service_licenseCalculation_requestCalculationUpdates : name = "keys_request_license_calculation_updates"
                Case AutoprovConsts.dbTables.service_licenseCalculation_requestCalculationCancellations : name = "keys_request_license_calculation_cancellations"
                Case AutoprovConsts.dbTables.license_calculation_cisco2023_pdf : name = "license_calculation_cisco2023_pdf"
                ' Any other member is named after itself, so Credentials gives
                ' "ninja_credentials". A number that is no member of dbTables makes GetName return
                ' Nothing, and the ToLower below then throws a NullReferenceException.
                Case Else : name = System.Enum.GetName(GetType(AutoprovConsts.dbTables), table)
            End Select
            ' The explicit names are lower-cased too, so their case above does not matter.
            ' Renaming a member that falls to Case Else renames its table.
            Return "ninja_" & name.ToLower()
        End Function

    End Class
End Namespace
