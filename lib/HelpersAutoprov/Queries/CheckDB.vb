Imports AutoprovConsts

Namespace HelpersAutoprov.Queries
    ''' <summary>
    ''' Creates the tables the editor reads and writes, with the columns its code uses, and the
    ''' default configuration row and super admin.
    ''' </summary>
    Public Class CheckDB

        ' Column types. Every column has a default, so an insert may set only some of them.
        Private Const KEY As String = "GUID VARCHAR(32) NOT NULL PRIMARY KEY"
        ''' <summary>
        ''' Columns that hold another row's GUID use the same VARCHAR(32) as KEY, so any key value
        ''' fits. The '' default lets an insert leave the link out.
        ''' </summary>
        Private Const GUID_ As String = " VARCHAR(32) DEFAULT ''"
        ''' <summary>
        ''' Text longer than 255 characters needs LONGTXT instead.
        ''' </summary>
        Private Const TXT As String = " VARCHAR(255) DEFAULT ''"
        Private Const LONGTXT As String = " MEDIUMTEXT DEFAULT ''"
        ''' <summary>
        ''' TINYINT(1) holds the 0/1 flags. The active columns use FLAG1, so a row inserted without
        ''' them starts active, while Deleted uses FLAG0.
        ''' </summary>
        Private Const FLAG0 As String = " TINYINT(1) DEFAULT 0"
        Private Const FLAG1 As String = " TINYINT(1) DEFAULT 1"
        Private Const INT0 As String = " INT DEFAULT 0"
        Private Const DBL0 As String = " DOUBLE DEFAULT 0"
        ' 1899-12-31 is the code's "no date" (e.g. ValidUntil unlimited).
        Private Const DATE0 As String = " DATETIME DEFAULT '1899-12-31'"
        ''' <summary>
        ''' Unlike the other types, BLOB has no DEFAULT clause, so an insert that omits a file or
        ''' PDF column stores NULL there.
        ''' </summary>
        Private Const BLOB As String = " LONGBLOB"
        ''' <summary>
        ''' CREATED is a complete column definition, not a suffix, so it is passed alone.
        ''' CURRENT_TIMESTAMP fills in the time of the insert.
        ''' </summary>
        Private Const CREATED As String = "CreatedDate DATETIME DEFAULT CURRENT_TIMESTAMP"

        ''' <summary>
        ''' Creates every missing table (MySQL/MariaDB). All tables are created whatever the licence
        ''' says, so a licence installed later finds its tables. Throws when a statement fails.
        ''' </summary>
        Public Shared Sub CheckDbTables(serverType As AutoprovLibs.ServerLicense.Enums.ServerType, licensingEnabled As Boolean, useInternRequest As Boolean)
            ' editor
            CreateTable(dbTables.schemes, KEY, "Description" & TXT, "active" & FLAG1, "isBrand" & FLAG0, "phoneId" & TXT,
                        "disablePoll" & FLAG0, "pollTimer" & INT0, "priorPoll" & INT0, "pollIndex" & INT0, "setupTemplate" & TXT,
                        "brandId" & INT0, "ACSActive" & FLAG0, "ACSServer" & TXT, "maxLicences" & INT0, "validUntil" & DATE0,
                        "trialDays" & INT0, "forceDisplayName" & FLAG0, "forceUsername" & FLAG0, "forceAuthUsername" & FLAG0,
                        "forcePassword" & FLAG0, "fetchUrlSequence" & INT0, "Deleted" & FLAG0)
            ' No statement declares a foreign key. The SchemeGUID, GroupGUID and AccountGUID links
            ' are kept only by the code, and the tables can be created in any order.
            CreateTable(dbTables.params, KEY, "SchemeGUID" & GUID_, "active" & FLAG1, "paramsType" & INT0, "lcid" & TXT,
                        "params" & LONGTXT, "params_enc" & LONGTXT, "messageType" & INT0, "Deleted" & FLAG0)
            CreateTable(dbTables.groups, KEY, "SchemeGUID" & GUID_, "active" & FLAG1, "description" & TXT, "priorPoll" & INT0,
                        "pollIndex" & INT0, "params" & LONGTXT, "Deleted" & FLAG0)
            CreateTable(dbTables.Accounts, KEY, "SchemeGUID" & GUID_, "GroupGUID" & GUID_, "active" & FLAG1, "description" & TXT,
                        "pollIndex" & INT0, "intUsername" & TXT, "intPassword" & TXT, "pcInfo" & LONGTXT, "CostUnit" & TXT, "Deleted" & FLAG0)
            CreateTable(dbTables.Credentials, KEY, "AccountGUID" & GUID_, "CredentialsIndex" & INT0, "DisplayName" & TXT,
                        "Username" & TXT, "AuthUsername" & TXT, "Password" & TXT)
            ' BIGINT is spelled out because no constant covers it; INT would stop at about 2 GB.
            ' The file's bytes live in the row itself, in FileBytes.
            CreateTable(dbTables.Files, KEY, "SchemeGUID" & GUID_, "FileName" & TXT, "FileSize BIGINT DEFAULT 0", "FileDate" & DATE0,
                        "FileBytes" & BLOB, CREATED)
            ' ExternGUID is TXT rather than GUID_, so it takes values of up to 255 characters,
            ' longer than a key.
            CreateTable(dbTables.Contacts, KEY, "ExternGUID" & TXT, "SchemeGUID" & GUID_, "GroupGUID" & GUID_, "Persistent" & FLAG0,
                        "ReadOnly" & FLAG0, "Firstname" & TXT, "Lastname" & TXT, "Company" & TXT, "Position" & TXT, "Email" & TXT,
                        "SDI" & INT0, "Street" & TXT, "Zip" & TXT, "City" & TXT, "Country" & TXT, "Phone1" & TXT, "Phone2" & TXT,
                        "Phone3" & TXT, "Phone4" & TXT, "Entity" & TXT, "AccountSlot" & TXT, "IsPresenceRelevant" & FLAG0, "Remark" & LONGTXT)
            CreateTable(dbTables.contact_groups, KEY, "ExternGUID" & TXT, "SchemeGUID" & GUID_, "Persistent" & FLAG0, "ReadOnly" & FLAG0,
                        "Expanded" & FLAG0, "Designation" & TXT)
            ' Rights is a text list: CheckDefaultAgent writes it as numbers joined by ";".
            CreateTable(dbTables.agents, KEY, "active" & FLAG1, "isSuperAdmin" & FLAG0, "Rights" & LONGTXT, "Schemes" & LONGTXT,
                        "LoginName" & TXT, "LoginPsw" & TXT, "Salutation" & INT0, "Firstname" & TXT, "Lastname" & TXT, "Email" & TXT, "Deleted" & FLAG0)
            ' CheckDefaultConfig adds the first row of this table when it is empty.
            CreateTable(dbTables.configurations, KEY, "active" & FLAG1, "AprTemplatePath" & TXT, "DownloadContentType" & TXT,
                        "DownloadFileName" & TXT, "UseCryptedParams" & FLAG0, "Deleted" & FLAG0)
            CreateTable(dbTables.administrators, KEY, "Deleted" & FLAG0)
            CreateTable(dbTables.Messages, KEY, "active" & FLAG1, "messageType" & INT0, "LCID" & TXT, "messageId" & INT0,
                        "messageXML" & LONGTXT, "Deleted" & FLAG0)
            CreateTable(dbTables.messages_aa, KEY, "SchemeGUID" & GUID_)
            CreateTable(dbTables.messages_tc, KEY, "SchemeGUID" & GUID_, "Deleted" & FLAG0)
            CreateTable(dbTables.messages_ts, KEY, "SchemeGUID" & GUID_, "Deleted" & FLAG0)
            CreateTable(dbTables.trapsSent, KEY, "AccountGUID" & GUID_)
            CreateTable(dbTables.PollMessages, KEY, "MessageEditorGUID" & GUID_, "SchemeGUID" & GUID_, "GroupGUID" & GUID_,
                        "AccountGUID" & GUID_, "PollMessageID" & TXT, "MessageLevel" & INT0, "MessageDateLimit" & DATE0, CREATED)
            CreateTable(dbTables.PollMessageEditor, KEY, "Message" & LONGTXT, "Width" & INT0, "Height" & INT0, "Modal" & INT0,
                        "FadeInMS" & INT0, "FormBorder" & INT0, "Position" & INT0, "TopMost" & INT0)
            CreateTable(dbTables.Forms, KEY, "isActive" & FLAG1, "formType" & INT0, "description" & TXT, "content" & LONGTXT,
                        "width" & INT0, "height" & INT0, "positioning" & INT0, "Deleted" & FLAG0)
            ' Logs has no KEY and so no primary key. Every insert adds a row, duplicates included,
            ' and rows differ only by content and CreatedDate. The same holds for the other tables
            ' created without KEY.
            CreateTable(dbTables.Logs, "schemeGUID" & GUID_, "accountGUID" & GUID_, "reqLIC" & TXT, "reqLCID" & TXT, "LicenseKey" & TXT,
                        "VersionID" & TXT, "WindowsUser" & TXT, "LocalIP" & TXT, "reqDisplayName" & TXT, "reqUsername" & TXT,
                        "reqAuthUsername" & TXT, "reqPassword" & TXT, "reqIntUsername" & TXT, "reqIntPassword" & TXT, "errorIndex" & INT0, CREATED)
            CreateTable(dbTables.backups_prv, KEY, "DataLength" & INT0, "CntTables" & INT0, "CntRows" & INT0, "CntErrors" & INT0, CREATED)
            ' SQL2 writes its command log here.
            CreateTable(dbTables.logs_DB, "CallerFunction" & TXT, "SqlText" & LONGTXT, CREATED)
            ' extern_settings is keyed by settingType instead of a GUID. Each type therefore has
            ' at most one row, and a second insert of the same type fails on the primary key.
            CreateTable(dbTables.extern_settings, "settingType INT NOT NULL PRIMARY KEY", "settingName" & TXT, "settingValue" & LONGTXT, "settingData" & BLOB)
            CreateTable(dbTables.GlobalIPRestrictions, KEY, "Description" & TXT, "IPAddresses" & LONGTXT, "ValidUntil" & DATE0,
                        "CreatedBy" & GUID_, "LastChangeBy" & GUID_)

            ' polls: requests, incoming polls (RoboTimeStamp read as UTC), daily and monthly counts
            CreateTable(dbTables.PollRequests, "PollDate" & DATE0, "LICID" & TXT, "SchemeGUID" & GUID_)
            CreateTable(dbTables.pollReload, KEY, "SchemeGUID" & GUID_, "GroupGUID" & GUID_, "AccountGUID" & GUID_, "pollTimer" & INT0, CREATED)
            ' RoboTimeStamp is the only TIMESTAMP column. MySQL converts it from the session time
            ' zone to UTC on storage and back on reading. Its range begins in 1970, so DATE0's
            ' 1899 value cannot be used here.
            CreateTable(dbTables.extern_polls, "SchemeGUID" & GUID_, "LICID" & TXT, "IsLite" & FLAG0, "RoboTimeStamp TIMESTAMP DEFAULT CURRENT_TIMESTAMP")
            ' GetTableName maps this member to "ninja_poll_counter", so the prefix is not doubled.
            CreateTable(dbTables.ninja_poll_counter, KEY, "SchemeGUID" & GUID_, "IsLite" & FLAG0, "PollCount" & INT0, CREATED)
            ' CreatedDateYear and CreatedDateMonth hold 0 unless an insert sets them, since no
            ' statement here derives them from CreatedDate.
            CreateTable(dbTables.ninja_poll_incoming_month_distinct, "LICID" & TXT, "SchemeGUID" & GUID_, "IsLite" & FLAG0,
                        "LicenseLevelOfProduct" & TXT, CREATED, "CreatedDateYear" & INT0, "CreatedDateMonth" & INT0)

            ' licensing
            CreateTable(dbTables.keys_licenseCodes, KEY, "SchemeGUID" & GUID_, "CustomerGUID" & GUID_, "CustomerNumber" & TXT,
                        "InvoiceNumber" & TXT, "LicenseKey" & TXT, "IsTestKey" & FLAG0, "Deleted" & FLAG0, "LicenseDate" & DATE0,
                        "DeletedDate" & DATE0, "Billing" & FLAG0, "validUntil" & DATE0, "LicenseCounter" & INT0, "Factor" & DBL0)
            ' This table has no KEY, so one licence key may have many PhoneID rows.
            CreateTable(dbTables.keys_licenseCodes_phoneIDs, "LicenseKey" & TXT, "PhoneID" & TXT, "MD5" & TXT, CREATED)
            CreateTable(dbTables.keys_licenseCodes_logs, "LicenseKey" & TXT, "PhoneID" & TXT, CREATED)
            CreateTable(dbTables.keys_licenseCodes_params, KEY, "LicenseCodeGUID" & GUID_, "Params" & LONGTXT)
            CreateTable(dbTables.keys_licenseErrorLogs, "LicenseKey" & TXT, CREATED)
            ' UnitPrice is DOUBLE, binary floating point, so prices may show rounding in their
            ' last digits.
            CreateTable(dbTables.keys_licensePricing, KEY, "CustomerGUID" & GUID_, "SchemeGUID" & GUID_, "SchemeDesc" & TXT,
                        "CalculationStart" & DATE0, "UnitPrice" & DBL0, "LowerQuantityLimit" & INT0)
            CreateTable(dbTables.keys_request_customers, KEY, "Company" & TXT)
            ' RequestType defaults to 0, which Enums.ServiceRequestType names AddLicense, so an
            ' insert that omits it records an added licence.
            CreateTable(dbTables.keys_request_history, "CustomerGUID" & GUID_, "SchemeGUID" & GUID_, "RequestType" & INT0,
                        "InvoiceNumber" & TXT, "CustomerNumber" & TXT, "LicenseKey" & TXT, "Quantity" & INT0, "DateOfTermination" & DATE0, CREATED)
            CreateTable(dbTables.keys_request_licenseCalculation, KEY, "CustomerGUID" & GUID_, "SchemeGUID" & GUID_, "InvoiceNumber" & TXT,
                        "CustomerNumber" & TXT, "LicenseKey" & TXT, "UnitPrice" & DBL0, "Quantity" & INT0, "CalculationDays" & INT0,
                        "CalculationMonth" & DATE0, "LicenceDate" & DATE0, "DeletedDate" & DATE0, "Billing" & FLAG0)
            ' The PDF column holds the whole document as LONGBLOB bytes, up to 4 GB by type. The
            ' two PDF tables at the end store their documents the same way.
            CreateTable(dbTables.service_licenseCalculation_requestCalculationHardcopy, KEY, "CustomerGUID" & GUID_, "SchemeGUID" & GUID_,
                        "CalculationMonth" & DATE0, "PDF" & BLOB)
            CreateTable(dbTables.service_licenseCalculation_requestCalculationUpdates, KEY, "CustomerGUID" & GUID_, "SchemeGUID" & GUID_,
                        "InvoiceNumber" & TXT, "CustomerNumber" & TXT, "LicenseKey" & TXT, "Quantity" & INT0, "CalculationMonth" & DATE0)
            CreateTable(dbTables.service_licenseCalculation_requestCalculationCancellations, KEY, "CustomerGUID" & GUID_, "SchemeGUID" & GUID_,
                        "InvoiceNumber" & TXT, "CustomerNumber" & TXT, "LicenseKey" & TXT, "CalculationMonth" & DATE0)
            CreateTable(dbTables.poll_incoming_calculation_lite_pdf, KEY, "SchemeGUID" & GUID_, "CalculationMonth" & DATE0, "PDF" & BLOB)
            CreateTable(dbTables.license_calculation_cisco2023_pdf, KEY, "SchemeGUID" & GUID_, "LicenseLevelOfProduct" & TXT,
                        "CalculationMonth" & DATE0, "PDF" & BLOB)
        End Sub

        ''' <summary>
        ''' Builds one statement. CreateTable(dbTables.administrators, KEY, "Deleted" &amp; FLAG0)
        ''' runs CREATE TABLE IF NOT EXISTS `ninja_administrators` (GUID VARCHAR(32) NOT NULL
        ''' PRIMARY KEY, Deleted TINYINT(1) DEFAULT 0) DEFAULT CHARSET=utf8mb4. Column texts go in
        ''' unchecked, so each must be a complete column definition.
        ''' </summary>
        Private Shared Sub CreateTable(table As dbTables, ParamArray columns As String())
            Dim name As String = DB.GetTableName(table)
            ' IF NOT EXISTS leaves an existing table untouched, so a column added to a list above
            ' reaches only tables created from then on. utf8mb4 stores any Unicode character,
            ' four-byte ones included.
            If Not HelpersObnorelPublic.SQL2.ExecuteCommand(String.Format("CREATE TABLE IF NOT EXISTS `{0}` ({1}) DEFAULT CHARSET=utf8mb4", name, String.Join(", ", columns))) Then
                ' Throwing stops CheckDbTables at the first failure; the tables created before it
                ' remain.
                Throw New Exception(String.Format("Could not create the table {0}.", name))
            End If
        End Sub

        ''' <summary>
        ''' False: no base configuration file (App_Data\base_configuration.bin) is shipped, so there
        ''' is nothing to import.
        ''' </summary>
        Public Shared ReadOnly Property ImportBaseConfiguration As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property BaseConfigurationData As Byte()
            Get
                ' Returns Nothing, as there is no configuration to import while
                ' ImportBaseConfiguration is False.
                Return Nothing
            End Get
        End Property

        ''' <summary>Adds an active configurations row when the table has none.</summary>
        Public Shared Sub CheckDefaultConfig()
            ' Once the count is above zero this returns at once, so repeated calls add the row
            ' just once.
            If HelpersObnorelPublic.SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(dbTables.configurations), "") > 0 Then Return
            ' A failed save throws rather than leaving the table empty without notice.
            If Not Queries2.Config.Save("", "", "", "", 0) Then Throw New Exception("Could not add the default configuration.")
        End Sub

        ''' <summary>
        ''' Adds the default super admin (login admin / admin, every right) when the agents table has
        ''' no row.
        ''' </summary>
        Public Shared Sub CheckDefaultAgent()
            ' Same guard as in CheckDefaultConfig, applied to the agents table.
            If HelpersObnorelPublic.SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(dbTables.agents), "") > 0 Then Return
            Dim rights As New List(Of String)
            ' Every member of Rights except NotSet goes into the list, sorted by value. A right
            ' added to the enum is therefore granted to any default agent created after that.
            For Each r As Global.Enums.Rights In System.Enum.GetValues(GetType(Global.Enums.Rights))
                ' The numeric value is stored, not the name: members with values 3 and 7 give
                ' "3;7". Renumbering a member changes what stored rights mean, while renaming it
                ' does not.
                If r <> Global.Enums.Rights.NotSet Then rights.Add(CInt(r).ToString)
            Next
            ' If the save fails, the exception stops the caller, as for the configuration row.
            If Not Queries2.Agents.Save("", 1, 1, String.Join(";", rights), True, "", True, "admin", "admin", True, "Administrator", "", "", 0, True) Then Throw New Exception("Could not add the default agent.")
        End Sub

    End Class
End Namespace
