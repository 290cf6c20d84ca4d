''' <summary>
''' Holds nested data classes shared across the program: search filters for schemes and licenses,
''' uploaded-file records, a setup template, XML-serializable contact structures, and handler
''' request and response shapes. Most classes are plain property bags whose constructors, where
''' present, only fill defaults. The handler response Error classes build readable text by replacing
''' the underscores in an enum member's name with spaces. The upload Error classes can instead
''' flatten an exception chain into one HTML string. UploadedFile can read a whole stream into
''' memory and dispose it.
''' </summary>
Public Class Structures
 Public Class Schemes
   Public Class Scheme
    Public Property SchemeGUID() As String
    Public Property Description() As String
   End Class
   ''' <summary>
   ''' Scheme search criteria. The constructor gives every property a neutral value, so an unused
   ''' criterion is an empty string, False, 0, an empty list or NotSet, never Nothing.
   ''' </summary>
   Public Class Filter
    Public Property IsSuperAdmin() As Boolean
    Public Property Deleted() As Boolean
    Public Property OnlyThisAgentGUID() As String
    Public Property AllowedSchemeGUIDs() As ArrayList
    Public Property AlphaIndex() As String
    Public Property IsBrand() As Boolean
    Public Property BrandId As Integer
    Public Property SchemeGUID() As String
    Public Property Description() As String
    ''' <summary>
    ''' Three-state flag: NotSet is -1, which puts [False] at 0 and [True] at 1, so NotSet can mean
    ''' "no preference" apart from an explicit False.
    ''' </summary>
    Enum SkipLicenseDateCheckValues
     NotSet = -1
     [False]
     [True]
    End Enum
    Public Property SkipLicenseDateCheck() As SkipLicenseDateCheckValues
    Sub New()
     Me.Deleted = False
     Me.IsSuperAdmin = False
     Me.OnlyThisAgentGUID = String.Empty
     ' A fresh list, so callers can add allowed GUIDs without a null check.
     Me.AllowedSchemeGUIDs = New ArrayList
     Me.AlphaIndex = String.Empty
     Me.IsBrand = False
     Me.BrandId = 0

     Me.SchemeGUID = String.Empty
     Me.Description = String.Empty
     Me.SkipLicenseDateCheck = SkipLicenseDateCheckValues.NotSet
    End Sub
   End Class
 End Class
 Public Class FileUpload
  Public Class UploadedFile
   Public Property GUID As String
   Public Property FileName As String
   Public Property FileSize As Integer
   Public Property FileDate As Date
   Public Property FileBytes As Byte()
   Sub New(ByVal inGUID As String, ByVal inFileName As String, ByVal inFileSize As Integer)
    Me.GUID = inGUID
    Me.FileName = inFileName
    Me.FileSize = inFileSize
   End Sub
   ''' <summary>
   ''' FileSize is first taken from ContentLength and then replaced by the number of bytes actually
   ''' copied out of InputStream.
   ''' </summary>
   Sub New(ByVal httpFile As Web.HttpPostedFile)
    Me.GUID = HelpersObnorelPublic.Common.NewGUID(32)
    Me.FileName = httpFile.FileName
    Me.FileSize = httpFile.ContentLength
    Me.FileBytes = GetFileBytes(httpFile.InputStream)
    Me.FileSize = Me.FileBytes.Length
   End Sub
   ''' <summary>
   ''' FileSize comes from the array length, so passing Nothing for fBytes throws when the length is
   ''' read.
   ''' </summary>
   Sub New(ByVal fName As String, ByVal fDate As Date, ByVal fBytes As Byte())
    GUID = HelpersObnorelPublic.Common.NewGUID(32)
    FileName = fName
    FileBytes = fBytes
    FileSize = FileBytes.Length
    FileDate = fDate
   End Sub
   ''' <summary>
   ''' Sizes the array from stream.Length and fills it with one Read call. A VB array bound is the
   ''' upper index, so a length of 10 declares data(9), which has ten elements; a length of 0
   ''' declares data(-1), an empty array. The stream is disposed here, so the caller cannot use it
   ''' afterwards.
   ''' </summary>
   Function GetFileBytes(ByVal stream As IO.Stream) As Byte()
    Dim data(CInt(stream.Length - 1)) As Byte
    stream.Read(data, 0, CInt(stream.Length))
    stream.Dispose()
    stream.Close()
    Return data
   End Function
  End Class
 End Class
 Public Class SetupTemplate
  Public Property BrandID() As Integer
  Public Property BrandName() As String
  Public Property Version() As String
  Public Property Build() As String
  Public Property IntSoftwareVersion() As Integer
  Public Property FilePath() As String
  ''' <summary>
  ''' Trims Version and Build, then derives IntSoftwareVersion from the trimmed Version. Call it
  ''' after Version is set and before IntSoftwareVersion is read. Trim turns a Nothing Version into
  ''' an empty string.
  ''' </summary>
  Public Sub SetValues()
   Me.Version = Trim(Me.Version)
   Me.Build = Trim(Me.Build)
   Me.IntSoftwareVersion = HelpersAutoprov.SoftwareNEW.SoftwareVersionToInteger(Me.Version)
  End Sub
 End Class
 Public Class Contacts
  ''' <summary>
  ''' Serializes as a wrapper element named after the property, with one "Group" child per array
  ''' item.
  ''' </summary>
  <Xml.Serialization.XmlArray, Xml.Serialization.XmlArrayItem("Group")>
  Public Property Group As xGroup()
  ''' <summary>
  ''' Every property is written as an XML attribute on its Group element.
  ''' </summary>
  Public Class xGroup
   <Xml.Serialization.XmlAttribute("ID")>
   Public Property ID As String
   <Xml.Serialization.XmlAttribute("Designation")>
   Public Property Designation As String
   <Xml.Serialization.XmlAttribute("Expanded")>
   Public Property Expanded As Boolean
  End Class
  ''' <summary>
  ''' Each scalar is written as an attribute; only BuddyInfo becomes a nested child element.
  ''' </summary>
  Public Class xContactItem
   <Xml.Serialization.XmlAttribute("ID")>
   Public Property ID As String
   <Xml.Serialization.XmlAttribute("FirstName")>
   Public Property FirstName As String
   <Xml.Serialization.XmlAttribute("LastName")>
   Public Property LastName As String
   <Xml.Serialization.XmlAttribute("Company")>
   Public Property Company As String
   <Xml.Serialization.XmlAttribute("Position")>
   Public Property Position As String
   <Xml.Serialization.XmlAttribute("EMail")>
   Public Property EMail As String
   <Xml.Serialization.XmlAttribute("WebSite")>
   Public Property WebSite As String
   <Xml.Serialization.XmlAttribute("Street")>
   Public Property Street As String
   <Xml.Serialization.XmlAttribute("Zip")>
   Public Property Zip As String
   <Xml.Serialization.XmlAttribute("City")>
   Public Property City As String
   <Xml.Serialization.XmlAttribute("Country")>
   Public Property Country As String
   <Xml.Serialization.XmlAttribute("Phone1")>
   Public Property Phone1 As String
   <Xml.Serialization.XmlAttribute("Phone2")>
   Public Property Phone2 As String
   <Xml.Serialization.XmlAttribute("Phone3")>
   Public Property Phone3 As String
   <Xml.Serialization.XmlAttribute("Phone4")>
   Public Property Phone4 As String
   <Xml.Serialization.XmlAttribute("Remark")>
   Public Property Remark As String
   <Xml.Serialization.XmlAttribute("SDI")>
   Public Property SDI As Integer
   ''' <summary>
   ''' When this is Nothing, XmlSerializer leaves the BuddyInfo element out of the output.
   ''' </summary>
   <Xml.Serialization.XmlElement("BuddyInfo")>
   Public Property BuddyInfo As xBuddyInfo
  End Class
  Public Class xBuddyInfo
   <Xml.Serialization.XmlAttribute("Entity")>
   Public Property Entity As String
   <Xml.Serialization.XmlAttribute("EntityAlias")>
   Public Property EntityAlias As String
   <Xml.Serialization.XmlAttribute("AccountSlot")>
   Public Property AccountSlot As Integer
   <Xml.Serialization.XmlAttribute("IsPresenceActive")>
   Public Property IsPresenceActive As Boolean
   <Xml.Serialization.XmlAttribute("IsBLFActive")>
   Public Property IsBLFActive As Boolean
  End Class
 End Class
 Public Class Licensing
  ''' <summary>
  ''' License search and paging criteria. The parameterless constructor leaves the strings as
  ''' Nothing and both enums at 0, which means ShowNotTrials and ShowOnlyNotDeleted.
  ''' </summary>
  Public Class Filter
   ''' <summary>
   ''' All is -1, so ShowNotTrials is 0 and ShowOnlyTrials is 1. A zeroed field therefore filters
   ''' out trials rather than showing all.
   ''' </summary>
   Enum ShowTrials
    All = -1
    ShowNotTrials
    ShowOnlyTrials
   End Enum
   Enum ShowDeleted
    All = -1
    ShowOnlyNotDeleted
    ShowOnlyDeleted
   End Enum
   Public Property SchemeGUID As String
   Public Property CustomerNumber As String
   Public Property InvoiceNumber As String
   Public Property LicenseKey As String
   Public Property PhoneID As String
   Public Property TrialKeys As ShowTrials
   Public Property Deleted As ShowDeleted
   Public Property PageIndex As Integer
   Public Property PageSize As Integer
   Sub New()
   End Sub
   ''' <summary>
   ''' Sets empty-string criteria, hides trials and deleted rows, and starts at page 0 with the
   ''' given page size.
   ''' </summary>
   Sub New(ByVal mPageSize As Integer)
    Me.SchemeGUID = ""
    Me.CustomerNumber = ""
    Me.InvoiceNumber = ""
    Me.LicenseKey = ""
    Me.PhoneID = ""
    Me.TrialKeys = ShowTrials.ShowNotTrials
    Me.Deleted = ShowDeleted.ShowOnlyNotDeleted
    Me.PageIndex = 0
    Me.PageSize = mPageSize
   End Sub
  End Class
 End Class
 Public Class HandlerRequest
  Public Class DbConnection
   Public Property ConnectionType As HelpersObnorelPublic.SQL2.dbTypes
   Public Property FilePath As String
   Public Property Host As String
   Public Property Port As Integer
   Public Property Database As String
   Public Property User As String
   Public Property Password As String
   Public Property Timeout As Integer
  End Class
 End Class
 Public Class HandlerResponse
  Public Class DbConnection
   Enum ErrorType
    Cannot_open_database_connection
   End Enum
   Public Class [Error]
    Public ErrorType As ErrorType
    Public ErrorTypeString As String
    ''' <summary>
    ''' Builds the text from the member name: Cannot_open_database_connection becomes "Cannot open
    ''' database connection". With an extra string "timeout", it becomes "Cannot open database
    ''' connection timeout". An empty or Nothing extra adds nothing, because VB compares Nothing as
    ''' "".
    ''' </summary>
    Sub New(ByVal aErrorType As ErrorType, Optional ByVal additionalErrorString As String = "")
     Me.ErrorType = aErrorType
     Me.ErrorTypeString = Replace(System.Enum.GetName(GetType(ErrorType), Me.ErrorType), "_", " ")
     If additionalErrorString > "" Then Me.ErrorTypeString = String.Format("{0} {1}", Me.ErrorTypeString, additionalErrorString)
    End Sub
   End Class
   ''' <summary>
   ''' Starts as an empty list, so handlers can add errors directly.
   ''' </summary>
   Public Property Errors As New List(Of [Error])
   Public Property CouldOpenConnection As Boolean
  End Class
  Public Class LicenseStats
   Public Property LicenseDay As Date
   Public Property LicenseCounter As Decimal
   Public Property SchemeGUID As String
   Public Property SchemeDescription As String
  End Class
  Public Class PollReload
   Enum ErrorType
    Session_expired
    Not_enough_rights_to_proceed
   End Enum
   Public Class [Error]
    Public ErrorType As ErrorType
    Public ErrorTypeString As String
    ''' <summary>
    ''' Same naming rule as the connection error, for example Session_expired becomes "Session
    ''' expired", with any extra text appended after a space.
    ''' </summary>
    Sub New(ByVal aErrorType As ErrorType, Optional ByVal additionalErrorString As String = "")
     Me.ErrorType = aErrorType
     Me.ErrorTypeString = Replace(System.Enum.GetName(GetType(ErrorType), Me.ErrorType), "_", " ")
     If additionalErrorString > "" Then Me.ErrorTypeString = String.Format("{0} {1}", Me.ErrorTypeString, additionalErrorString)
    End Sub
   End Class
   Public Property Errors As New List(Of [Error])
   Public Property Done As Boolean
  End Class
  Public Class FileUpload
   Public Class UploadFile
    ''' <summary>
    ''' The last two members are aliases that share values with File_already_exists and try_catch.
    ''' GetName may return either name for a shared value, so the text can differ from the member
    ''' the caller used.
    ''' </summary>
    Enum ErrorType
     Upload_exception
     Maximum_upload_files_count_reached
     File_too_big
     File_already_exists
     try_catch
     FileAlreadyOnList = File_already_exists
     Exception = try_catch
    End Enum
    Public Class [Error]
     Public ErrorTypeString As String
     ''' <summary>
     ''' For try_catch, or its alias Exception, ex is ignored in favour of its whole chain: each
     ''' message from ex and its inner exceptions goes on its own line, and newlines become
     ''' "&lt;br&gt;". Outer "A" with inner "B" gives "A&lt;br&gt;B&lt;br&gt;"; a Nothing ex gives
     ''' "". Any other type ignores ex and uses the name rule.
     ''' </summary>
     Sub New(ByVal aErrorType As ErrorType, Optional ByVal ex As Exception = Nothing)
      If aErrorType <> ErrorType.try_catch Then
       Me.ErrorTypeString = Replace(System.Enum.GetName(GetType(ErrorType), aErrorType), "_", " ")
      Else
       Dim builder As New System.Text.StringBuilder
       Do While Not ex Is Nothing
        builder.AppendLine(ex.Message)
        ex = ex.InnerException
       Loop
       Me.ErrorTypeString = Replace(builder.ToString, System.Environment.NewLine, "<br>")
      End If
     End Sub
    End Class
    ''' <summary>
    ''' Holds a single error rather than a list.
    ''' </summary>
    Public Property Errors As [Error]
    Public Property FileAccepted As Boolean
    ''' <summary>
    ''' This is the Structures.FileUpload.UploadedFile record, not the UploadedFile class declared
    ''' just below.
    ''' </summary>
    Public Property UploadedFile As Structures.FileUpload.UploadedFile
   End Class
   Public Class UploadedFile
    Public Property GUID As String
    Public Property FileName As String
    Public Property FileSize As Integer
    Public Property FileBytes As Byte()
    Public Property IsImage As Boolean
   End Class
   Public Class UploadFilesBatch
    Enum ErrorType
     Scheme_GUID_not_decalred
     No_files_to_upload
     Upload_exception
     Maximum_upload_files_count_reached
     File_too_big
     File_already_exists
     try_catch
     SessionNotSpecified = Scheme_GUID_not_decalred
     NoFilesOnList = No_files_to_upload
     UncaughtException = try_catch
    End Enum
    Public Class [Error]
     Public ErrorTypeString As String
     ''' <summary>
     ''' Same two paths as the single-file error: name text for ordinary types, and a flattened
     ''' exception chain joined by "&lt;br&gt;" for try_catch and UncaughtException.
     ''' </summary>
     Sub New(ByVal aErrorType As ErrorType, Optional ByVal ex As Exception = Nothing)
      If aErrorType <> ErrorType.try_catch Then
       Me.ErrorTypeString = Replace(System.Enum.GetName(GetType(ErrorType), aErrorType), "_", " ")
      Else
       Dim builder As New System.Text.StringBuilder
       Do While Not ex Is Nothing
        builder.AppendLine(ex.Message)
        ex = ex.InnerException
       Loop
       Me.ErrorTypeString = Replace(builder.ToString, System.Environment.NewLine, "<br>")
      End If
     End Sub
    End Class
    Public Property Errors As [Error]
    Public Property UploadDone As Boolean
    Public Property FilesToUploadCount As Integer
    ''' <summary>
    ''' Both lists start empty, so the batch can record uploaded and replaced file names as it goes.
    ''' </summary>
    Public Property SuccessfulyUploadedFileGUIDs As New List(Of String)
    Public Property ReplacedFiles As New List(Of String)
   End Class
  End Class
 End Class
End Class
