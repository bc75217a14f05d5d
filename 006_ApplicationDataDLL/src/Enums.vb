Imports System.Windows.Forms
Imports System.Xml.Serialization

#Region "Licence Data"
''' <summary>
''' Product licence type
''' </summary>
''' <remarks></remarks>
Public Enum LicenceType
    ''' <summary>
    ''' The licence is a trial one
    ''' </summary>
    ''' <remarks></remarks>
    Trial
    ''' <summary>
    ''' The licence is live
    ''' </summary>
    ''' <remarks></remarks>
    Full
    ''' <summary>
    ''' not used on yourSYTELIO 
    ''' </summary>
    ''' <remarks></remarks>
    Lease
End Enum
''' <summary>
''' Reasons why communication with the HQ Server was/is paused
''' </summary>
''' <remarks></remarks>
Public Enum LicencePauseType
    ''' <summary>
    ''' Client was/is communicating with the HQ Server wihout any problems
    ''' </summary>
    ''' <remarks></remarks>
    NoProblem
    ''' <summary>
    ''' The current client date and time was not is synch with the last day and time the client communicated with the HQ Server
    ''' </summary>
    ''' <remarks></remarks>
    WrongDateTime
    ''' <summary>
    ''' The client has not been issued with a licence to communicate with a HQ Server
    ''' </summary>
    ''' <remarks></remarks>
    NoLicence
    ''' <summary>
    ''' The client licence details are invalied
    ''' </summary>
    ''' <remarks></remarks>
    InvaliedLicenceData
    ''' <summary>
    ''' The client licence details were updated sucessfully on the client.
    ''' </summary>
    ''' <remarks>This only happens if an administrator has changed a clients licence from evaluation to live on the HQ Server</remarks>
    LicenceSavedByClient
    ''' <summary>
    ''' Client is not allowed to run a version newer than the one specified in the licence.
    ''' </summary>
    ''' <remarks></remarks>
    NotAllowedToRunNewerVersion
End Enum
''' <summary>
''' Used when updating the client licence data
''' </summary>
''' <remarks></remarks>
Public Enum UpdateLicenceType
    ''' <summary>
    ''' Licence was up to date already
    ''' </summary>
    ''' <remarks></remarks>
    OKNotChanged
    ''' <summary>
    ''' New licence data saved sucessfully
    ''' </summary>
    ''' <remarks></remarks>
    OKChanged
    ''' <summary>
    ''' All other errors
    ''' </summary>
    ''' <remarks></remarks>
    FailedError
    ''' <summary>
    ''' The computer time is not set to the same date and time as on the HQ Server
    ''' </summary>
    ''' <remarks></remarks>
    FailedWrongComputerTime
    ''' <summary>
    ''' The client has been set to only run TALTETRA version older than the one they are currently using. 
    ''' </summary>
    ''' <remarks></remarks>
    FailedNewClientVersionNotAllowed
End Enum
''' <summary>
''' Used by the clients to communicate with the HQ Server
''' </summary>
''' <remarks></remarks>
Public Enum ConnectionRejectionType
    ''' <summary>
    ''' Client is unable to communicate with HQ Server
    ''' </summary>
    ''' <remarks></remarks>
    NoResponse = -1
    ''' <summary>
    ''' The client communicates fine, but the HQ Server has detected that the client is not licenced
    ''' </summary>
    ''' <remarks></remarks>
    NotEnoughLicences = -2
    ''' <summary>
    ''' The clients device trial period has run out
    ''' </summary>
    ''' <remarks></remarks>
    OutOfTrial = -3
    ''' <summary>
    ''' Client is not allowed to upgrade to a newer version of TALTETRA
    ''' </summary>
    ''' <remarks></remarks>
    NewerClientVersionNotAllowed = -4
    ''' <summary>
    ''' A Device is not licenced to run the TALTETRA clients
    ''' </summary>
    WorkstationDisabled = -5
End Enum
#End Region

#Region "Language"
''' <summary>
''' The version of taltetra that is being used
''' </summary>
''' <remarks></remarks>
Public Enum Language
    ''' <summary>
    ''' NotSet is -1, so English is 0 and Arabic is 9. A zero-initialised Language means English,
    ''' not NotSet.
    ''' </summary>
    NotSet = -1
    English
    French
    Spanish
    German
    Portuguese
    Chinese
    Dutch
    Japanese
    Norwegian
    Arabic
End Enum
#End Region


#Region "Searching for Clients and Servers"
''' <summary>
''' Used when filtering the list of devices
''' </summary>
''' <remarks></remarks>
Public Enum FilterType
    ''' <summary>
    ''' Values are implicit, from Computer_Name 0 to Domain_Name 11. Inserting a member renumbers
    ''' every member after it.
    ''' </summary>
    Computer_Name
    Username
    Full_Name
    AD_Group
    IP_Address
    MAC_Address
    Operating_System
    Taltetra_Version
    Host_Name
    Windows_Session_ID
    Type_Of_Client
    Domain_Name
End Enum
#End Region

Namespace FavouritesData
''' <summary>
''' The type of controls that the favourites app or url are assigned to
''' </summary>
''' <remarks></remarks>
Public Enum Favourite_Type
    ''' <summary>
    ''' These enums sit in the FavouritesData sub-namespace, so callers need that namespace
    ''' imported. Values run from Global_App 0 to User_URL 3.
    ''' </summary>
    Global_App
    Global_URL
    User_App
    User_URL
End Enum

''' <summary>
''' The type of browsers
''' </summary>
''' <remarks></remarks>
Public Enum Browser_Type
    ''' <summary>
    ''' None is 5, not 0, so an unset Browser_Type holds Default_Browser.
    ''' </summary>
    Default_Browser
    Chrome
    Firefox
    Internet_Explorer
    Safari
    None
End Enum

''' <summary>
''' The types of requests 
''' </summary>
''' <remarks></remarks>
Public Enum Favourite_Request
    ''' <summary>
    ''' The values are 0, 1 and 2, not bit flags, so All_Request is its own member and not a
    ''' combination of the other two.
    ''' </summary>
    User_Request
    Global_Request
    All_Request
End Enum

''' <summary>
''' The access level
''' </summary>
''' <remarks></remarks>
Public Enum Favourite_Access_Level
    ''' <summary>
    ''' No_Access is 0, so an unset access level means no access.
    ''' </summary>
    No_Access
    Full_Access
    Global_Access
End Enum

End Namespace

#Region "Groups"
''' <summary>
''' The type of client OS
''' </summary>
''' <remarks></remarks>
Public Enum OperatingSystemType
    ''' <summary>
    ''' Members are not in release order. Later Windows versions follow Apple_MAC, so Windows_10 is
    ''' 14 and Windows_Server is 15. Inserting a member changes the numbers of every member after
    ''' it.
    ''' </summary>
    Windows_2000
    Windows_Server_2000
    Windows_XP
    Windows_Server_2003
    Windows_Vista
    Windows_Server_2008
    Windows_7
    Apple_MAC
    IOSX
    Windows_8
    Windows_Server_2012
    ChromeOS
    Windows_Server_2008_R2
    Windows_Server_2012_R2
    Windows_10
    Windows_Server
End Enum
''' <summary>
''' Used by the clients to register themself with the HQ Server
''' </summary>
''' <remarks></remarks>
Public Enum ClientType
    ''' <summary>
    ''' NotSet is -1, so Console is 0 and Workstation is 1. A zero-initialised value means Console,
    ''' not NotSet.
    ''' </summary>
    NotSet = -1
    ''' <summary>
    ''' Administrative console
    ''' </summary>
    ''' <remarks></remarks>
    Console
    ''' <summary>
    ''' Client workstations
    ''' </summary>
    ''' <remarks></remarks>
    Workstation
End Enum
''' <summary>
''' Specifies a groups priority
''' </summary>
''' <remarks></remarks>
Public Enum GroupPriorityType
    ''' <summary>
    ''' The group policies are the most granular. 
    ''' </summary>
    ''' <remarks></remarks>
    Low
    ''' <summary>
    ''' Implicit values give Low 0, Medium 1 and High 2.
    ''' </summary>
    Medium
    ''' <summary>
    ''' The group policies are the least granular.
    ''' </summary>
    ''' <remarks></remarks>
    High
End Enum
''' <summary>
''' The type of groups used on the HQ Server. During upgrades to pre TALTETRA V5 the groups were classed as GroupGroup_Old, personal groups were classed as GroupGroup_PersonalStaff
''' </summary>
''' <remarks></remarks>
Public Enum GroupType
    ''' <summary>
    ''' Standard built-in group at the root level of the group tree
    ''' </summary>
    ''' <remarks></remarks>
    EntireNetwork
    ''' <summary>
    ''' Standard built-in group at the root level of the user tree
    ''' </summary>
    ''' <remarks></remarks>
    BuiltinUserGroup
    ''' <summary>
    ''' Standard built-in group at the root level of the computer tree
    ''' </summary>
    ''' <remarks></remarks>
    BuiltinComputerGroup
    ''' <summary>
    ''' Groups created by an administrator that are located under the root of the user tree
    ''' </summary>
    ''' <remarks></remarks>
    UserGroup
    ''' <summary>
    ''' Groups created by an administrator that are located under the root of the User tree
    ''' </summary>
    ''' <remarks></remarks>
    ComputerGroup
    ''' <summary>
    ''' Reserved for future use
    ''' </summary>
    ''' <remarks></remarks>
    GroupUnknown
End Enum
''' <summary>
''' Specifies groups status
''' </summary>
''' <remarks></remarks>
Public Enum GroupStatus
    ''' <summary>
    ''' Groups Open Tier is user by administrators prior to the change to the User Group
    ''' </summary>
    ''' <remarks></remarks>
    Locked
    ''' <summary>
    ''' Locked is 0 and Open is 1, so an unset status reads as Locked.
    ''' </summary>
    Open
End Enum
''' <summary>
''' Draft mode means it is being worked on by the console/taltetra policy modellers. Active means that it has been deployed to the HQ server and is running.
''' </summary>
''' <remarks></remarks>
Public Enum GroupState
    ''' <summary>
    ''' Group Modeller has been Disabled by User. A disabled group is the same as being in 'Draft' mode
    ''' </summary>
    ''' <remarks></remarks>
    Disabled
    ''' <summary>
    ''' Group policies are active
    ''' </summary>
    ''' <remarks></remarks>
    Enabled
    ''' <summary>
    ''' Group has been enabled with a valid schedule
    ''' </summary>
    ''' <remarks></remarks>
    Scheduled
End Enum
''' <summary>
''' Describes the last reason why the client has detected a violation or a contraversial word, or a stolen device or CCTV field of view has been broken
''' </summary>
''' <remarks></remarks>
Public Enum SeverityLevel
    ''' <summary>
    ''' Minor 0, Moderate 1 and Severe 2 follow the same order as the three PerformActionOn members
    ''' of GroupSettingType.
    ''' </summary>
    Minor
    Moderate
    Severe
End Enum
''' <summary>
''' This is sent to clients to let them know what do do in the event of one of the violation type happenning
''' </summary>
''' <remarks></remarks>
Public Enum PerformActionOnViolationType
    ''' <summary>
    ''' Just log the event
    ''' </summary>
    ''' <remarks></remarks>
    Do_Nothing
    ''' <summary>
    ''' Display the contents of the LockScreen.html file
    ''' </summary>
    ''' <remarks></remarks>
    Lock_Screen
    ''' <summary>
    ''' The user will be presented with the LockScreen.html file, and have an internet ban added to the device
    ''' </summary>
    ''' <remarks></remarks>
    Disable_Internet
    ''' <summary>
    ''' The user will be logged off from the device 
    ''' </summary>
    ''' <remarks></remarks>
    Logoff_User
    ''' <summary>
    ''' The device will be moved to the enforced group, that is based on the settings for the moderate severiy level
    ''' </summary>
    ''' <remarks></remarks>
    Move_To_Group
End Enum
''' <summary>
''' The connection status of a client device
''' </summary>
''' <remarks></remarks>
Public Enum StatusType
    ''' <summary>
    ''' Active is 0, so an unset status reads as Active.
    ''' </summary>
    Active
    Disconnected
    Stale
    TurnedOff
End Enum
#End Region

#Region "Policy Types"

''' <summary>
''' Used when the server sends the list of policies to the client
''' </summary>
''' <remarks></remarks>
Public Enum PolicyType
    ''' <summary>
    ''' NotSet is 0 here, unlike the -1 used by Language, ClientType and LogType.
    ''' </summary>
    NotSet
    Block
    Allow
    Whitelist
    Action
    Setting
    Firewall
    Mime
End Enum
#End Region

#Region "Policy Setting"
''' <summary>
''' List of actions that can be performed in the event of a violation or non-reputable word was detected
''' </summary>
''' <remarks></remarks>
Public Enum PolicyActionType
    ''' <summary>
    ''' Values run from Nothing_Set 0 to Encrypted_USB_Drives_Only 20. Inserting a member shifts
    ''' every later number.
    ''' </summary>
    Nothing_Set
    Mute_Sound
    Disable_Printing
    Run_File
    Lock_Screen
    Disable_Internet
    Shutdown_Computer
    Logoff_User
    Disable_Removable_Media
    Wake_On_Lan
    Mimic_Script
    Force_Google_Safe_Search
    Perform_Inventory
    Logon_User
    Hibernate
    Standby
    Turn_Off_Monitor
    Youtube_Edu_Redirect
    Send_Msg
    Enable_USB_Management
    Encrypted_USB_Drives_Only
End Enum
''' <summary>
''' List of shutdown options for client devices.
''' </summary>
''' <remarks></remarks>
Public Enum ExitWindowsType
    ''' <summary>
    ''' Explicit values keep these numbers fixed if the members are reordered.
    ''' </summary>
    LogOff = 0
    Restart = 1
    Shutdown = 2
End Enum

''' <summary>
''' Not_Set is 0. Lock_Screen is 2 here but 4 in PolicyActionType, so the two enums match by name,
''' not by number.
''' </summary>
Public Enum BlockedItemActionType
    Not_Set
    Ban_Internet
    Lock_Screen
    Log_Off
    Record_Screen
    Take_Screen_Shot
    Email_Alert
    Send_Msg
End Enum

''' <summary>
''' Allowed is 0, so a zero-initialised result reads as Allowed. Every other member names the reason
''' a resource was refused.
''' </summary>
Public Enum ResourceQueryResult
    Allowed
    BlockedCaption
    BlockedContent
    BlockedURL
    BlockedFile
    BlockedWord
    BlockedWindowClass
    NotOnAllowList
    BlockedPort
    BlockedMimeType
End Enum
#End Region

#Region "Groups/Policies Common"
''' <summary>
''' The type of policies that are included on groups
''' </summary>
''' <remarks></remarks>
Public Enum EntityType
    ''' <summary>
    ''' Should have the username policy settings
    ''' </summary>
    ''' <remarks></remarks>
    Username
    ''' <summary>
    ''' Should have computer name policy settings
    ''' </summary>
    ''' <remarks></remarks>
    ComputerName
    ''' <summary>
    ''' Should have  AD policy settings
    ''' </summary>
    ''' <remarks></remarks>
    ActiveDirectoryGroup
End Enum
#End Region

#Region "Group Settings"

''' <summary>
''' List of group setting that can be defined
''' </summary>
''' <remarks></remarks>
Public Enum GroupSettingType
    ''' <summary>
    ''' Values are implicit. DenyMultipleLogons is 7, the three PerformActionOn members are 8, 9 and
    ''' 10, and the last member is 25. Inserting a member shifts every later number.
    ''' </summary>
    HideWorkstationIcon
    HideWinlogonApp
    LowHDWarning
    AlertConsolesWhenUserLogsOn
    LockScreenWhenCableOut
    ShutdownPCIfIdleFor
    LogOffPCIfIdleFor
    DenyMultipleLogons
    ''' <summary>
    ''' Specifies what action should be taken in the event of minor violation
    ''' </summary>
    ''' <remarks></remarks>
    PerformActionOnMinorViolation
    ''' <summary>
    ''' Specifies what should happen in the event of a moderate violation
    ''' </summary>
    ''' <remarks></remarks>
    PerformActionOnModerateViolation
    ''' <summary>
    ''' Specifies what should happen in the event of a sever violation
    ''' </summary>
    ''' <remarks></remarks>
    PerformActionOnSevereViolation
    HideRunConsoleMenuItem
    DisableWorkstation
    NewProxySettings
    AllowConsoleToBypassLowAndMediumGroupBlockingPolicies
    OnlyFilterIEWebTraffic
    DoNotShowBatteryLevelWarning
    HideLayeredWindowsWhenRemoteControlling
    DisablePCredit
    DenyRemoteViewingAndControl
    ShowFloatForm
    UseV2Proxy
    HideDesktopShortcut
    ShowAUP
    WatermarkEachPrintedPage
    UseYouSYTELIO
End Enum
''' <summary>
''' Used when setting whether a client device may be remote viewed and controlled
''' </summary>
''' <remarks></remarks>
Public Enum DenyRemoteControlViewingAndControlType
    ''' <summary>
    ''' Should be allowed instantly every time no matter which console is remote viewing and controlling the client
    ''' </summary>
    ''' <remarks></remarks>
    Allow
    ''' <summary>
    ''' Should always be denied every time
    ''' </summary>
    ''' <remarks></remarks>
    Deny
    ''' <summary>
    ''' Should prompt the user everytime to allow the admin to remote view and control them, auto allow after 60 seconds
    ''' </summary>
    ''' <remarks></remarks>
    AskIfAllowedAndAutoAllow
    ''' <summary>
    ''' Should prompt the user everytime to allow the admin to remote view and control them, auto deny after 60 seconds
    ''' </summary>
    ''' <remarks></remarks>
    AskIfAllowedAndAutoDeny
End Enum
''' <summary>
''' How the acceptable use policy is shown to the user
''' </summary>
''' <remarks></remarks>
Public Enum AUPStateType
    ''' <summary>
    ''' Explicit values; Disabled is 0, so an unset state shows no acceptable use policy.
    ''' </summary>
    Disabled = 0
    AlwaysAsk = 1
    AskOnce = 2
End Enum
#End Region

#Region "Log Viewer"
''' <summary>
''' List of log types
''' </summary>
''' <remarks></remarks>
Public Enum LogType
    ''' <summary>
    ''' NoSet is -1, so WindowCaption is 0, Application 1, Website 2 and WhiteList 6.
    ''' </summary>
    NoSet = -1
    WindowCaption
    Application
    Website
    PrintedDocument
    DeletedFile
    Violation
    WhiteList
End Enum
''' <summary>
''' Search options
''' </summary>
''' <remarks></remarks>
Public Enum LogViewerSearchType
    ''' <summary>
    ''' These numbers do not match LogType. Website is 1 here but 2 in LogType, and Application is 2
    ''' here but 1 there.
    ''' </summary>
    WindowCaption = 0
    Website = 1
    Application = 2
    DeletedFiles = 3
    PrintedDocuments = 4
    Violations = 5
End Enum
''' <summary>
''' The type of information that is to be displayed in the Log Viewer Report
''' </summary>
''' <remarks></remarks>
Public Enum LogViewerReportType
    ''' <summary>
    ''' Implicit values from TopWebsites 0 to CustomReport 12.
    ''' </summary>
    TopWebsites
    TopApplications
    TopWindowCaptions
    TopLoggedOnComputers
    TopViolatingUsers
    TopViolatingComputers
    TopViolatingPhrases
    ViolationCountByViolationType
    ViolationCountByUser
    ViolationCountByComputer
    ViolationCountByStatus
    ViolationCountBySeverity
    CustomReport
End Enum
''' <summary>
''' The progress of the task
''' </summary>
''' <remarks></remarks>
Public Enum EnumLogViewerOperation
    ''' <summary>
    ''' Implicit values from GetLogDates 0 to ShowAllUserDataForDate 26. Inserting a member shifts
    ''' every later number.
    ''' </summary>
    GetLogDates
    ShowViolationSummary
    ShowAllUsersForDate
    ShowAllComputersForUserAndDate
    ShowAllLogonTimesForComputerUserAndDate
    ShowUserSummaryAndLogs
    DoSearch
    DoReport
    ExecuteSQL
    ShowPrintSummary
    GetWindowCaptionLogs
    ShowUserWindowLogs
    ShowUserViolationLogs
    ShowUserDeletedLogs
    ShowUserApplicationLogs
    ShowUserPrintLogs
    ShowUserWebsiteLogs
    ShowAllUsersLogs
    ShowAllComputersForDate
    GetUsernamesForAllDates
    GetComputersForAllDates
    ShowAllDatesForUser
    ShowAllDatesForComputer
    ShowAllUsersForComputerAndDate
    ShowAllDatesForUsers
    ShowAllDatesForComputers
    ShowAllUserDataForDate
End Enum
''' <summary>
''' The status of a logged violation
''' </summary>
''' <remarks></remarks>
Public Enum LogViewerViolationStatus
    ''' <summary>
    ''' Unclassified is 0, so a violation with no status set reads as Unclassified.
    ''' </summary>
    Unclassified
    Requires_Attention
    Under_Investigation
    Escalated
    Resolved_as_false_positive
    Resolved
End Enum
''' <summary>
''' The type of violation that was logged
''' </summary>
''' <remarks></remarks>
Public Enum ViolationType
    ''' <summary>
    ''' Website is 0 here but 2 in LogType, so the two enums match by name, not by number.
    ''' </summary>
    Website
    WrittenWord
    Application
    WindowCaption
    WebsiteContent
    WhiteList
    EmailContent
End Enum

#End Region

#Region "Scheduled Reports"

''' <summary>
''' This is the parameter used in the expanded report button, which is in the DynamicSQLQuery.frm
''' </summary>
''' <remarks></remarks>
Public Enum ScheduledReportParams
   ''' <summary>
   ''' Implicit values from Archive 0 to Custom_SQL 7.
   ''' </summary>
   Archive
   Username
   Pc_Name
   Start_Date
   End_Date
   Start_Time
   End_Time
   Custom_SQL
End Enum

#End Region

#Region "Events"

''' <summary>
''' The type of events that are logged in the securitylog table.
''' </summary>
''' <remarks></remarks>
Public Enum SecurityLogType
    ''' <summary>
    ''' TaltetraClientService Stop Started When Service Is Running -> 0
    ''' </summary>
    ''' <remarks></remarks>
    ClientServiceStopped
    ''' <summary>
    ''' Following ClientServiceStopped at 0, the values are ClientUninstalled 1, ServerAccessed 2
    ''' and ServerStopped 3.
    ''' </summary>
    ClientUninstalled
    ServerAccessed
    ServerStopped
End Enum


#End Region

#Region "Access Rights"
''' <summary>
''' General access level
''' </summary>
''' <remarks></remarks>
Public Enum AccessType
    ''' <summary>
    ''' XmlEnum makes XmlSerializer write and read each member as its digit string. Each string
    ''' equals the member's number, for example ModifyAccess is "2".
    ''' </summary>
    <XmlEnum("0")> NoAccess = 0
    <XmlEnum("1")> ReadOnlyAccess = 1
    <XmlEnum("2")> ModifyAccess = 2
End Enum
''' <summary>
''' Access level to the advanced policies
''' </summary>
''' <remarks></remarks>
Public Enum AdvancedPolicyAccess
    ''' <summary>
    ''' Serialised as the digits "0" to "3", matching the numeric values.
    ''' </summary>
    <XmlEnum("0")> NoAccess = 0
    <XmlEnum("1")> ReadOnlyAccess = 1
    <XmlEnum("2")> ViolationOnlyAccess = 2
    <XmlEnum("3")> AccessAll = 3
End Enum
''' <summary>
''' Access level to the exam features
''' </summary>
''' <remarks></remarks>
Public Enum ExamType
    ''' <summary>
    ''' Serialised as the digits "0" to "2", matching the numeric values.
    ''' </summary>
    <XmlEnum("0")> NoAccess = 0
    <XmlEnum("1")> OldExam = 1
    <XmlEnum("2")> NewExam = 2
End Enum
''' <summary>
''' Access level to personal groups
''' </summary>
''' <remarks></remarks>
Public Enum PersonalGroupAccessType
    ''' <summary>
    ''' Serialised as the digits "0" to "2", matching the numeric values.
    ''' </summary>
    <XmlEnum("0")> NoAccess = 0
    <XmlEnum("1")> AccessOwnOnly = 1
    <XmlEnum("2")> AccessAll = 2
End Enum
''' <summary>
''' Access level to the print features
''' </summary>
''' <remarks></remarks>
Public Enum PrintAccess
    ''' <summary>
    ''' Serialised as the digits "0" to "2", matching the numeric values.
    ''' </summary>
    <XmlEnum("0")> NoAccess = 0
    <XmlEnum("1")> ReadOnlyAccess = 1
    <XmlEnum("2")> FullAccess = 2
End Enum
#End Region

#Region "General"
''' <summary>
''' Yes is 1, whereas CInt(True) gives -1 in Visual Basic, so a Boolean does not convert directly to
''' this enum.
''' </summary>
Public Enum AnswerType
    No = 0
    Yes = 1
End Enum
''' <summary>
''' The way two values are compared
''' </summary>
''' <remarks></remarks>
Public Enum CompareType
    ''' <summary>
    ''' CompareNone is 0, so an unset comparison means none.
    ''' </summary>
    CompareNone
    CompareEquals
    CompareIndexOf
    CompareLike
    CompareIndexOfZero
End Enum
''' <summary>
''' The colour of the user interface
''' </summary>
''' <remarks></remarks>
Public Enum ThemeColour
    Silver
    Blue
    Black
End Enum
''' <summary>
''' The operation performed on a text file
''' </summary>
''' <remarks></remarks>
Friend Enum ReadOrWrite
    ''' <summary>
    ''' Friend, so only code in this assembly can name these operations.
    ''' </summary>
    Read = 0
    WriteNew = 1
    WriteAppend = 2
End Enum
#End Region

#Region "Inventory Search"
''' <summary>
''' A structure holding a list reference. Copies share the same list, and filters is Nothing until a
''' list is assigned.
''' </summary>
Public Structure InvSearchContainer
    Public containerName As String
    Public filters As List(Of InvSearchFilter)
End Structure

''' <summary>
''' searchType is a plain Integer, so no enum range applies to it.
''' </summary>
Public Structure InvSearchFilter
    Public filterTitle As String
    Public criteria As String
    Public category As String
    Public categoryAsEnum As String
    Public subCategory As String
    Public searchType As Integer
End Structure
#End Region
