Namespace AutoprovLibs.v2.Structures
    ''' <summary>Rows of the editor's tables, filled by Data.DataTableToList by column name.</summary>
    Public Class DB
        ''' <summary>
        ''' Property names match the table's column names, since DataTableToList fills by column
        ''' name. The connection string built by Application.SetDbConnectionsII sets
        ''' TreatTinyAsBoolean=false, so MySQL tiny integer columns come back as numbers and fit
        ''' Integer properties such as active and Deleted.
        ''' </summary>
        Public Class Scheme
            Public Property GUID As String
            Public Property Description As String
            Public Property active As Integer
            Public Property isBrand As Integer
            Public Property phoneId As String
            Public Property disablePoll As Integer
            Public Property pollTimer As Integer
            Public Property priorPoll As Integer
            Public Property pollIndex As Integer
            Public Property setupTemplate As String
            Public Property brandId As Integer
            Public Property ACSActive As Integer
            Public Property ACSServer As String
            Public Property maxLicences As Integer
            Public Property validUntil As Date
            Public Property trialDays As Integer
            Public Property forceDisplayName As Integer
            Public Property forceUsername As Integer
            Public Property forceAuthUsername As Integer
            Public Property forcePassword As Integer
            Public Property fetchUrlSequence As AutoprovConsts.fetchUrlSequence
            Public Property Deleted As Integer
            Public Property SkipLicenseDateCheck As Boolean
            Public Property HasAlternativeSetupTemplate As Boolean
        End Class

        ''' <summary>
        ''' One params text per scheme, tied to it by SchemeGUID; libParams turns such text into
        ''' path/value pairs.
        ''' </summary>
        Public Class Params
            Public Property SchemeGUID As String
            Public Property params As String
        End Class

        ''' <summary>
        ''' [ReadOnly] is bracketed because ReadOnly is a Visual Basic keyword; the same holds in
        ''' Contact below.
        ''' </summary>
        Public Class ContactGroup
            Public Property GUID As String
            Public Property ExternGUID As String
            Public Property SchemeGUID As String
            Public Property Persistent As Integer
            Public Property [ReadOnly] As Integer
            Public Property Expanded As Integer
            Public Property Designation As String
        End Class

        Public Class Contact
            Public Property ExternGUID As String
            Public Property SchemeGUID As String
            Public Property GroupGUID As String
            Public Property Persistent As Integer
            Public Property [ReadOnly] As Integer
            Public Property Firstname As String
            Public Property Lastname As String
            Public Property Company As String
            Public Property Position As String
            Public Property Email As String
            Public Property SDI As String
            Public Property Street As String
            Public Property Zip As String
            Public Property City As String
            Public Property Country As String
            Public Property Phone1 As String
            Public Property Phone2 As String
            Public Property Phone3 As String
            Public Property Phone4 As String
            Public Property Entity As String
            Public Property AccountSlot As String
            Public Property IsPresenceRelevant As Integer
            Public Property Remark As String
        End Class

        ''' <summary>
        ''' Poll counts per time slice, with TimeSlice as a Date; poll_counter_temp below has the
        ''' same fields but TimeSlice as a Double, so each must be filled from a column of its own
        ''' kind.
        ''' </summary>
        Public Class poll_counter
            Public Property PollCount As Integer
            Public Property TimeSlice As Date
        End Class

        Public Class poll_counter_temp
            Public Property PollCount As Integer
            Public Property TimeSlice As Double
        End Class

        ''' <summary>A stored calculation PDF as listed: its size, not its data.</summary>
        Public Class ninja_keys_request_license_calculation_hardcopy
            Public Property GUID As String
            Public Property Year As Integer
            Public Property Month As Integer
            Public Property DataLength As Integer
        End Class

        ''' <summary>An entry of the global IP allow-list; ValidUntil 1899-12-31 is no expiry.</summary>
        Public Class Global_IP_Restrictions
            ''' <summary>
            ''' The "" defaults give a new, unsaved entry (such as Get_Global_IP_Restriction returns
            ''' when no row matches) non-Nothing text, so IPs can split IPAddresses without a null
            ''' check.
            ''' </summary>
            Public Property GUID As String = ""
            Public Property Description As String = ""
            ''' <summary>The addresses joined with ";".</summary>
            Public Property IPAddresses As String = ""
            ''' <summary>
            ''' #12/31/1899# is the no-expiry value named in the class summary;
            ''' BrandSetups.BuildDate uses the same date to mean none.
            ''' </summary>
            Public Property ValidUntil As Date = #12/31/1899#

            Public ReadOnly Property IPs As String()
                Get
                    Return IPAddresses.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                End Get
            End Property
        End Class
    End Class
End Namespace
