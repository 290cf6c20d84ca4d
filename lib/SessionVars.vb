' Holds per-session state for the web editor: filter objects, language, uploaded files, the
' signed-in agent, page sizes for list views, the page title and the software folder path. Most
' getters never hand back Nothing or zero. An empty backing field falls back to a new object, a
' default constant or a configuration lookup, so callers can read the properties without null
' checks. Setters store values as given, except the two filter setters, which replace Nothing with
' a new instance.
Option Strict On
Option Explicit On
Option Infer Off

Imports AutoprovLibs.AgentManagementBase
Imports HelpersObnorelPublic

Imports AutoprovLibs.v2.Structures.Schemes
Imports Consts.Filter
Imports Consts.ConfigManager


Public Class SessionVars
    Public Property FilterSchemes As Structures.Schemes.Filter = New Structures.Schemes.Filter()
    ''' <summary>
    ''' IIf evaluates both of its arguments, so a new Accounts is built on every read even when the
    ''' field is set. When the field is Nothing, the new instance is returned without being stored
    ''' in _filterAccounts, so changes made to it are not kept.
    ''' </summary>
    Public Property filterAccounts As Accounts
        Get
            Return CType(IIf(_filterAccounts Is Nothing, New Accounts, _filterAccounts), Accounts)
        End Get
        Set(value As Accounts)
            If value Is Nothing Then value = New Accounts()
            _filterAccounts = value
        End Set
    End Property
    Dim _filterAccounts As Accounts
    ''' <summary>
    ''' Same pattern as filterAccounts: reads never return Nothing, and a fresh Contacts returned
    ''' for an empty field is not kept in _filterContacts.
    ''' </summary>
    Public Property filterContacts As Contacts
        Get
            Return CType(IIf(_filterContacts Is Nothing, New Contacts, _filterContacts), Contacts)
        End Get
        Set(value As Contacts)
            If value Is Nothing Then value = New Contacts()
            _filterContacts = value
        End Set
    End Property
    Dim _filterContacts As Contacts
    Public Property Language As HelpersObnorelPublic.Enums.Language = HelpersObnorelPublic.Enums.Language.English
    Public Property UploadedFiles As List(Of Structures.FileUpload.UploadedFile) = New List(Of Structures.FileUpload.UploadedFile)

    ' System Vars
    Dim pSys_recordsetCountSchemes As Integer = DEFAULT_COUNT_SCHEMES
    Dim pSys_recordsetCountGroups As Integer = DEFAULT_COUNT_GROUPS
    Dim pSys_recordsetCountAccounts As Integer = DEFAULT_COUNT_ACCOUNTS
    Dim pSys_recordsetCountAgents As Integer = DEFAULT_COUNT_AGENTS
    Dim pSys_recordsetCountLogs As Integer = DEFAULT_COUNT_LOGS
    Dim pSys_recordsetCountAllLogs As Integer = DEFAULT_COUNT_ALL_LOGS
    Dim pSys_pageTitle As String = DEFAULT_PAGE_TITLE
    Dim pSys_softwareFolderPath As String


    ''' <summary>
    ''' Unlike the filter properties, this getter stores the new Agent it creates, so later reads
    ''' return the same instance. Assigning Nothing yields a fresh Agent on the next read.
    ''' </summary>
    Public Property agent As HelpersObnorelPublic.Structures.Agent
        Get
            If _agent Is Nothing Then _agent = New HelpersObnorelPublic.Structures.Agent
            Return _agent
        End Get
        Set(value As HelpersObnorelPublic.Structures.Agent)
            _agent = value
        End Set
    End Property
    Private _agent As HelpersObnorelPublic.Structures.Agent



    ''' <summary>
    ''' Zero means unset here. A stored 0 reads back as DEFAULT_COUNT_SCHEMES, while any non-zero
    ''' value, negative ones included, is returned as stored. The five count properties below follow
    ''' the same rule with their own defaults.
    ''' </summary>
    Public Property sys_recordsetCountSchemes As Integer
        Get
            Return CInt(IIf(pSys_recordsetCountSchemes = 0, DEFAULT_COUNT_SCHEMES, pSys_recordsetCountSchemes))
        End Get
        Set(value As Integer)
            pSys_recordsetCountSchemes = value
        End Set
    End Property
    Public Property sys_recordsetCountGroups As Integer
        Get
            Return CInt(IIf(pSys_recordsetCountGroups = 0, DEFAULT_COUNT_GROUPS, pSys_recordsetCountGroups))
        End Get
        Set(value As Integer)
            pSys_recordsetCountGroups = value
        End Set
    End Property
    Public Property sys_recordsetCountAccounts As Integer
        Get
            Return CInt(IIf(pSys_recordsetCountAccounts = 0, DEFAULT_COUNT_ACCOUNTS, pSys_recordsetCountAccounts))
        End Get
        Set(value As Integer)
            pSys_recordsetCountAccounts = value
        End Set
    End Property
    Public Property sys_recordsetCountAgents As Integer
        Get
            Return CInt(IIf(pSys_recordsetCountAgents = 0, DEFAULT_COUNT_AGENTS, pSys_recordsetCountAgents))
        End Get
        Set(value As Integer)
            pSys_recordsetCountAgents = value
        End Set
    End Property
    Public Property sys_recordsetCountLogs As Integer
        Get
            Return CInt(IIf(pSys_recordsetCountLogs = 0, DEFAULT_COUNT_LOGS, pSys_recordsetCountLogs))
        End Get
        Set(value As Integer)
            pSys_recordsetCountLogs = value
        End Set
    End Property
    Public Property sys_recordsetCountAllLogs As Integer
        Get
            Return CInt(IIf(pSys_recordsetCountAllLogs = 0, DEFAULT_COUNT_ALL_LOGS, pSys_recordsetCountAllLogs))
        End Get
        Set(value As Integer)
            pSys_recordsetCountAllLogs = value
        End Set
    End Property


    ''' <summary>
    ''' An empty title, or Nothing (which VB treats as equal to "" in this comparison), reads back
    ''' as the fixed text rather than as DEFAULT_PAGE_TITLE.
    ''' </summary>
    Public Property sys_pageTitle As String
        Get
            Return CStr(IIf(pSys_pageTitle = "", "Autoprovisioning Cloud", pSys_pageTitle))
        End Get
        Set(value As String)
            pSys_pageTitle = value
        End Set
    End Property

    ''' <summary>
    ''' While the backing field is empty, each read calls GetAppConfiguration with the field as its
    ''' first argument and then returns whatever the field holds. The lookup therefore repeats on
    ''' every read until a non-empty path is stored.
    ''' </summary>
    Public Property sys_softwareFolderPath As String
        Get
            If pSys_softwareFolderPath = "" Then
                HelpersAutoprov.Config.GetAppConfiguration(pSys_softwareFolderPath, "", 0, 0, 0, 0, 0, 0)
            End If
            Return pSys_softwareFolderPath
        End Get
        Set(value As String)
            pSys_softwareFolderPath = value
        End Set
    End Property

    Private pBrands As Boolean
End Class
