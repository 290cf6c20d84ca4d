Namespace AutoprovConsts
    ''' <summary>
    ''' The database tables. Where the parts name one table in several ways, the other names are
    ''' aliases with the same value, so HelpersAutoprov.DB.GetTableName gives all of them one table.
    ''' VB names are case-insensitive: Schemes and schemes, Groups and groups are one member.
    ''' </summary>
    Public Enum dbTables
        schemes = 1
        params
        agents
        groups
        Accounts
        Credentials
        Files
        Contacts
        contact_groups
        configurations
        administrators
        Messages
        messages_aa
        messages_tc
        messages_ts
        trapsSent
        backups_prv
        logs_DB
        PollMessages
        PollMessageEditor
        Forms
        Logs
        PollRequests
        extern_settings
        extern_polls
        ninja_poll_counter
        ninja_poll_incoming_month_distinct
        keys_licenseCodes
        keys_licenseCodes_phoneIDs
        keys_licenseCodes_logs
        keys_licenseCodes_params
        keys_licenseErrorLogs
        keys_licensePricing
        keys_request_customers
        keys_request_history
        keys_request_licenseCalculation
        service_licenseCalculation_requestCalculationHardcopy
        service_licenseCalculation_requestCalculationUpdates
        service_licenseCalculation_requestCalculationCancellations
        poll_incoming_calculation_lite_pdf
        license_calculation_cisco2023_pdf
        GlobalIPRestrictions
        sync_phoneIds_deletes
        pollReload

        ' Scheme rows: Queries2.SchemesGroups.vb (tSchemes), schemes.aspx (tblScheme), Queries2.Licensing.vb joins
        ' (extern_schemes: GUID, Description, IsBrand) and Queries2.ContactsPolling.vb GetActivePollsCounts
        ' (alvatorLicences: GUID, pollTimer, Active, Deleted, ValidUntil, GUID matched to the
        ' polls' SchemeGUID) all read columns of the scheme table.
        tSchemes = schemes
        tblScheme = schemes
        extern_schemes = schemes
        alvatorLicences = schemes
        ' params_error is exported with the schemes as "Deleted=0 AND schemeGUID IN (...)" and
        ' "paramsType=1": the scheme params.
        tParams = params
        params_error = params
        agents_prv = agents
        tGroups = groups
        tAccounts = Accounts
        tFiles = Files
        phone_params_brand_file = Files
        ContactGroups = contact_groups
        messages_prv = Messages
        ' SchemeGUID, PollCount, CreatedDate: the daily poll counters (literal `ninja_poll_counter`
        ' in 003 and 008).
        pollCounter = ninja_poll_counter
        AllUnprovPolls = ninja_poll_counter
        ' Same columns (GUID, CustomerGUID, SchemeGUID, SchemeDesc, CalculationStart, ...).
        LicensePricing = keys_licensePricing
        ' Licence keys of a scheme: LicenseKey, SchemeGUID, CustomerNumber, InvoiceNumber, LicenseDate.
        cust2tel_licenseCodes = keys_licenseCodes
        service_licenseCalculation_requestHistory = keys_request_history
        service_licenseCalculation_requestCustomers = keys_request_customers
        service_licenseCalculation_requestCalculation = keys_request_licenseCalculation
        ' GUID, CustomerGUID, SchemeGUID, CalculationMonth, PDF: the stored partner statements
        ' (007 reads them into ninja_keys_request_license_calculation_hardcopy).
        license_calculation_cisco = service_licenseCalculation_requestCalculationHardcopy
        ' The 2023 page lists the PDFs that 007 licCalc2023_genPDF writes.
        license_calculation_cisco_pdf = license_calculation_cisco2023_pdf
    End Enum
End Namespace
