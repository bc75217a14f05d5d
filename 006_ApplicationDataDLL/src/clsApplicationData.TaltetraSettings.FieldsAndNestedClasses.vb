' Holds the application-wide settings object as private fields with defaults, plus the nested data
' classes that travel with it. Those classes cover categories, contacts and issues, acceptable-use
' texts, console access rights and a login configuration. clsConsoleAccessRights keeps two lists:
' legacy clsAccessRight entries and current clsAccessRight2 entries. ConvertOldCARtoNewCAR moves
' entries from the first list to the second, and the other methods add, remove, look up and prune
' entries in the second. Its conversion, validation and name-based add all depend on the
' clsApplicationData reference set by SetReferenceToApplicationData, so that call has to come
' first. Option Compare Text makes string comparisons with = and Like case-insensitive throughout
' this file.
Option Compare Text
Imports System.IO
Imports System.Timers
Imports System.Net.Mail
Imports ApplicationDataDLL.clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsAccessRight
Partial Public Class clsApplicationData

#Region "Classes"

#Region "Taltetra Settings"

    Partial Public Class clsTaltetraSettings
        ''' <summary>
        ''' The two cache strings and the hash start empty and the language starts as
        ''' Language.NotSet, so these are the values seen before anything assigns them.
        ''' </summary>
        Private m_SettingsCacheAsString As String = ""
        Private m_SettingsCacheCompressedAsString As String = ""
        Private m_LanguageToUse As Language = Language.NotSet
        Private m_SettingsMD5Hash As String = ""

        'Active directory settings
        Private m_ActiveDirectoryDomain As String = ""
        ''' <summary>
        ''' Directory connection details all default to empty strings.
        ''' </summary>
        Private m_ActiveDirectoryComputer As String = ""
        Private m_ActiveDirectoryUsername As String = ""
        Private m_ActiveDirectoryPassword As String = ""

        Private m_MobileDevicesSyncWithActiveDirectory As Boolean = False

        'look and feel
        Private m_TaltetraWorkstationLockedImageLocation As String = ""

        Private m_ExamStoreLocation As String = ""

        ''' <summary>
        ''' Unlike its neighbours this field has no initializer, so it starts as Nothing rather than
        ''' an empty string; a check against "" alone will not match the unset state.
        ''' </summary>
        Private m_SerialNumber As String

        Private m_UseCustomLockImage As Boolean = False
        Private m_CustomBackImage As String = ""
        ''' <summary>
        ''' DateTime.MinValue is the default, so a real change time can always be told apart from
        ''' "never set".
        ''' </summary>
        Private m_CustomBackImageTimeChanged As DateTime = DateTime.MinValue

        ''' <summary>
        ''' The colour is kept as text: four comma-separated numbers.
        ''' </summary>
        Private m_CustomLockScreenTxtColor As String = "255,255,0,0"

        ''' <summary>
        ''' Three comma-separated numbers kept as one string.
        ''' </summary>
        Private m_DefaultTimeToAddToGroup As String = "0,1,0"

        'logging settings
        Private m_LogAllWindowCaptions As Boolean = True
        Private m_LogAllApplications As Boolean = True
        Private m_LogAllWebsites As Boolean = True
        Private m_LogAllPrintedDocuments As Boolean = True
        Private m_LogAllDeletedFiles As Boolean = True
        Private m_LogImagesOfViolations As Boolean = True
        ''' <summary>
        ''' No initializer, so this flag starts False, while the other log flags above start True.
        ''' </summary>
        Private m_LogExamHistory As Boolean

        ''' <summary>
        ''' AppDomain.BaseDirectory normally ends with a path separator, which is why "Data\Logs" is
        ''' appended without one; the default log folder sits under the application directory.
        ''' </summary>
        Private m_LogFileLocation As String = System.AppDomain.CurrentDomain.BaseDirectory() & "Data\Logs"
        Private m_PersonalGroupsLocation As String = System.AppDomain.CurrentDomain.BaseDirectory()    'DEFAULT - same as the console to load groups from

        ''' <summary>
        ''' Both exclusion lists are semicolon-separated wildcard patterns. The Mandatory list
        ''' widens one vendor-folder pattern and adds a *.ldb entry compared with the editable
        ''' default.
        ''' </summary>
        Private m_LogDeletedFileExclusions As String = "*\temp*;*.tmp;*\appdata*;*\GFI\LanGuard 10\*;*\Sophos\*;*\logs\*;*\windows\*"
        Private m_LogDeletedFileExclusionsMandatory As String = "*\temp*;*.tmp;*\appdata*;*\GFI\LanGuard*;*\Sophos\*;*\logs\*;*\windows\*;*.ldb"

        Private m_LogRemovalAfterXDays As Integer = 0 '0 = disabled

        'Taltetra Update settings
        Private m_UpdateTaltetraAutomatically As Boolean = True
        ''' <summary>
        ''' Start and end are "HH:mm" text and both default to midnight, giving an empty window
        ''' until one of them is changed.
        ''' </summary>
        Private m_UpdateTaltetraStartTime As String = "00:00"
        Private m_UpdateTaltetraEndTime As String = "00:00"

        'Console Settings
        Private m_ConsolePassword As String = "StaffOnly"

        'PCredit Settings
        Private m_PCreditDefaultColourCost As Double = 0.0
        Private m_PCreditDefaultMonoCost As Double = 0.0
        Private m_PCreditDefaultFloodProtectTime As Integer = 20
        Private m_AUPState As AUPStateType = AUPStateType.Disabled 'disabled as default
        Private m_AUPText As String = ""

        ''' <summary>
        ''' Entries are separated by "|" and each entry is "executable name,description", so
        ''' splitting on "|" and then on the first comma yields the pairs.
        ''' </summary>
        Private m_ExcludeFromInjection As String = "cupc.exe,Cisco Unified Personal Communicator|cucsf.exe,Cisco Unfied Communicator Service Framework|finance.exe,SIMS Finance Module|TaltetraClientSvc4.exe,Taltetra Remote Manager Client Service|TaltetraSessionApp4.exe,Taltetra Remote Manager Session Application|TaltetraServerSvc4.exe,Taltetra Remote Manager Server Service"

        Private m_ApplicationIsTaltetraClientApplication As Boolean = False

        Private m_lockMessagePolicy As String = "This computer has been locked by an Taltetra Policy"
        Private m_lockMessageNetwork As String = "Screen will unlock when a network connection is available."
        ''' <summary>
        ''' The custom lock messages default to Nothing, not empty strings, so an unset custom
        ''' message can be told apart from a blank one.
        ''' </summary>
        Public Property lockMessageCustomPolicy As String = Nothing
        Public Property lockMessageCustomNetwork As String = Nothing

        Private m_scheduledReportsExportLocation As String = ""

        Private m_sendPowerLogsToTaltetra As Boolean = False
        ''' <summary>
        ''' Declared without an As clause, so the field's type is Object, holding an empty string at
        ''' first.
        ''' </summary>
        Private m_PatchIdent = ""

        ''' <summary>
        ''' The TT fields all start disabled or empty; m_TTFirstLineHeaders defaults to False.
        ''' </summary>
        Private m_TTEnabled As Boolean = False
        Private m_TTUsernameSeparator As String = ""
        Private m_TTFileLocation As String = ""
        Private m_TTFileMD5 As String = ""
        Private m_TTFirstLineHeaders As Boolean = False

        Private m_TTConsoleUsername As String = ""
        Private m_TTStartTime As String = ""
        Private m_TTEndTime As String = ""
        Private m_TTGroupMembers As String = ""

        '-----------------------------------------------
        'Sharp
        Public Property Sharpcatagories As New List(Of clsSharpCategory)
        ''' <summary>
        ''' XmlIgnore keeps the contact list out of XmlSerializer output, while the category, status
        ''' and severity lists, being public properties, are serialized. This member is a public
        ''' field rather than a property.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> Public Sharpcons As New List(Of clsSharpContact)

        Public Property Sharpstatus As New List(Of String)
        Public Property Sharpseverity As New List(Of String)

        Public Property SharpOn As Boolean = False

        Public Property SharpOnLogonScreen As Boolean = True
        Public Property SharpOnDesktop As Boolean = True
        Public Property SharpDefWelText As Boolean = True
        ''' <summary>
        ''' sharpSchoolLogo defaults to Nothing, while the boolean display flags above default to
        ''' True except SharpOn and SharpDisableAnonymous.
        ''' </summary>
        Public Property sharpSchoolLogo As String = Nothing
        Public Property SharpDisableAnonymous As Boolean = False

        ''' <summary>
        ''' Name plus a list of subcategory names; the list is created with each instance, so it is
        ''' never Nothing on a new object.
        ''' </summary>
        Public Class clsSharpCategory
            Public Property name As String
            Public Property subcatagories As New List(Of String)
        End Class

        ''' <summary>
        ''' Plain data holder with no behaviour; every member starts as Nothing or False.
        ''' </summary>
        Public Class clsSharpContact
            Public Property name As String
            Public Property username As String
            Public Property email As String
            Public Property adminReports As Boolean
            Public Property imgLocation As String
            Public Property desc As String
        End Class

        ''' <summary>
        ''' Plain data holder. Only Read has an explicit start value (False); the numeric members
        ''' start at 0 and the strings at Nothing.
        ''' </summary>
        Public Class clsSharpIssue
            Public Property id As Integer
            Public Property issue As String
            Public Property assignto As String
            Public Property contact As String
            Public Property catagory As Integer
            Public Property subCatagory As Integer
            Public Property UTCDateReported As DateTime
            Public Property severity As Integer
            Public Property status As Integer
            Public Property Read As Boolean = False
            Public Property notes As String
        End Class

        ''' <summary>
        ''' Pairs a display name with the text of an acceptable-use policy; both fields start as
        ''' empty strings rather than Nothing.
        ''' </summary>
        Public Class clsAUP
            Private m_FriendlyName As String = ""
            Private m_AUPText As String = ""

            Public Property FriendlyName() As String
                Get
                    Return m_FriendlyName
                End Get
                Set(ByVal value As String)
                    m_FriendlyName = value
                End Set
            End Property

            Public Property AUPText() As String
                Get
                    Return m_AUPText
                End Get
                Set(ByVal value As String)
                    m_AUPText = value
                End Set
            End Property

            ''' <summary>
            ''' The public parameterless constructor is what XmlSerializer needs to rebuild
            ''' instances; it leaves both fields empty.
            ''' </summary>
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Convenience constructor that sets both values at once, bypassing the property
            ''' setters.
            ''' </summary>
            Public Sub New(ByVal p_FriendlyName As String, ByVal p_AUPText As String)
                m_FriendlyName = p_FriendlyName
                m_AUPText = p_AUPText
            End Sub
        End Class

        Partial Public Class clsConsoleAccessRights

#Region "Declare Variables"

            Private m_myAppliedConsoleAccessRights As clsAccessRight2

#End Region

            ''' <summary>
            ''' Migrates every legacy right into the new list, then empties the legacy list. For
            ''' each old entry it looks for a new entry with the same EntityName. Only if none
            ''' exists does it build a clsAccessRight2, copying matching flags, mapping enums and
            ''' granting features the old model lacked. An existing new entry is kept as it is and
            ''' is not merged with the old one. Calling it twice does nothing the second time
            ''' because the legacy list is then empty.
            ''' </summary>
            Public Sub ConvertOldCARtoNewCAR()

                ' Nothing to migrate, so nothing is touched and no lookups are made.
                If m_ConsoleAccessRightsList.Count = 0 Then Exit Sub

                ' Removals are collected here and done after the loop, because removing from a
                ' List during For Each over it throws InvalidOperationException.
                Dim tempList As New List(Of clsAccessRight)

                For Each oldcar In Me.m_ConsoleAccessRightsList

                    Dim newCar = GetAccessRightForEntity(oldcar.EntityName)

                    If newCar Is Nothing Then

                        ' The new entry is built with the stored application-data reference, so
                        ' that reference must already be set.
                        newCar = New clsAccessRight2(m_ReferenceToApplicationData, False)
                        newCar.EntityName = oldcar.EntityName
                        newCar.EntityType = oldcar.EntityType

                        newCar.CanAccessTaltetraConsole = oldcar.CanAccessTaltetraConsole
                        newCar.FullAccess = oldcar.FullAccess
                        newCar.MustEnterTaltetraPasswordToAccessConsole = oldcar.MustEnterTaltetraPasswordToAccessConsole
                        newCar.PasswordNeeded = oldcar.PasswordNeeded
                        newCar.PoliciesConsoleCanAccess = oldcar.PoliciesConsoleCanAccess
                        newCar.AllowedToAddGroups = oldcar.AllowedToAddGroups
                        newCar.GroupsConsoleCanAccess = oldcar.GroupsConsoleCanAccess
                        'group buttons

                        newCar.ViewThumbnails = True
                        newCar.ViewRoomLayout = True

                        ' One old flag, AllowedToLockScreens, drives both CanLockGroup and
                        ' CanLockUser below.
                        newCar.CanLockGroup = oldcar.AllowedToLockScreens

                        newCar.CanLockInternet = oldcar.AllowedToDisableInternet
                        newCar.CanDisablePrinting = oldcar.AllowedToDisablePrinters
                        newCar.CanMuteSound = oldcar.AllowedToMuteSound
                        newCar.CanDisableUSB = oldcar.AllowedToDisableUSBDrives

                        newCar.CanLockUser = oldcar.AllowedToLockScreens
                        newCar.CanBroadcast = oldcar.AllowedToBroadcastScreen
                        newCar.CanScreenshot = oldcar.AllowedToAccessScreenShots
                        newCar.CanRecordScreen = oldcar.AllowedToRecordScreens
                        newCar.CanSendMessage = oldcar.AllowedToSendMessages
                        newCar.CanCreateForum = oldcar.AllowedToHostChatForums

                        ' The boolean exam right becomes an ExamType: True maps to NewExam and
                        ' False to NoAccess.
                        If oldcar.AllowedToExamPeople Then
                            newCar.CanUseExam = ExamType.NewExam
                        Else
                            newCar.CanUseExam = ExamType.NoAccess
                        End If

                        newCar.CanQuickQuestion = oldcar.AllowedToAskQuestions
                        newCar.CanSendFiles = oldcar.AllowedToSendFiles
                        ' Each run-as right follows its parent right, so anyone who could send
                        ' files or run files and websites also gets run-as on that action.
                        newCar.CanRunAsOnSendFile = oldcar.AllowedToSendFiles
                        newCar.CanCollectFiles = True
                        newCar.CanRunWebandFile = oldcar.AllowedToRunFilesAndWebsites
                        newCar.CanRunAsOnRunWebandFile = oldcar.AllowedToRunFilesAndWebsites
                        newCar.CanAssignTask = oldcar.AllowedToSendTasks

                        'taskFeatures
                        newCar.CanLogOniOS = oldcar.AllowedToLogonComputers
                        newCar.CanLogOffiOS = oldcar.AllowedToLogOffComputers
                        newCar.CanPowerOff = oldcar.AllowedToPowerOffComputers
                        newCar.CanPowerOn = oldcar.AllowedToPowerOnComputers
                        newCar.CanLogOff = oldcar.AllowedToLogOffComputers
                        newCar.CanLogOn = oldcar.AllowedToLogonComputers
                        newCar.CanRestart = oldcar.AllowedToRestartComputers
                        newCar.CanStandby = oldcar.AllowedToPowerOffComputers
                        newCar.CanHibernate = oldcar.AllowedToPowerOffComputers
                        newCar.CanLockStation = oldcar.AllowedToLockWindows
                        newCar.CanUnlockStation = oldcar.AllowedToUnlockWindows

                        ' Block, allow and keyword lists, and all advanced policies, are granted
                        ' to every converted entry whatever the old rights were.
                        newCar.CanUseBlockList = True
                        newCar.CanUseAllowList = True
                        newCar.CanUseKeywordList = True
                        newCar.CanUseAdvancedPolicies = AdvancedPolicyAccess.AccessAll
                        'logViewer
                        Select Case oldcar.AllowedToAccessLogViewer
                            Case AccessType.ModifyAccess
                                newCar.CanUseLogViewer = AdvancedPolicyAccess.AccessAll
                            Case AccessType.ReadOnlyAccess
                                newCar.CanUseLogViewer = AdvancedPolicyAccess.ReadOnlyAccess
                            Case Else
                                newCar.CanUseLogViewer = AdvancedPolicyAccess.NoAccess
                        End Select

                        newCar.CanChangePasswords = oldcar.AllowedToChangeNetworkPasswords
                        newCar.CanDisableADAccounts = oldcar.AllowedToDisableNetworkAccounts
                        ' Enabling directory accounts is granted from the old disable right, so
                        ' the two rights stay paired.
                        newCar.CanEnableAdAccounts = oldcar.AllowedToDisableNetworkAccounts
                        newCar.CanAccessRemoteTaskManager = oldcar.AllowedToRemoteTaskManager
                        newCar.CanUseRemoteCommandPrompt = oldcar.AllowedToRemoteCommandPrompt
                        newCar.CanRemoteFileSearch = oldcar.AllowedToRemoteFileSearch
                        newCar.CanRemoteMimicScript = oldcar.AllowedToSendMimicScripts
                        ' The > test is True only for AccessType values numerically above
                        ' NoAccess. Any log-viewer level other than NoAccess turns on the event
                        ' viewer and the right to clear it; a ReadOnlyAccess user, for example,
                        ' ends up allowed to clear events.
                        newCar.CanAccessInventoryViewer = oldcar.AllowedToAccessInventory > AccessType.NoAccess
                        newCar.EventViewer = oldcar.AllowedToAccessLogViewer <> AccessType.NoAccess
                        newCar.EventAllowedToClear = newCar.EventViewer

                        'Software licencing.
                        newCar.CanAdminYouID = oldcar.AllowedToAdminYouID   'YouID tab
                        newCar.CanDeployMsi = oldcar.AllowedToRemoteDeployMSi
                        newCar.CanAdminSoftwareLicencing = oldcar.AllowedToSoftwareLicence


                        ' Resource graphs are tied to the remote task manager right.
                        newCar.CanAccessResourceGraphs = oldcar.AllowedToRemoteTaskManager

                        'powerManagement
                        newCar.canAdminPowerManagement = oldcar.AllowedToPowerOffComputers = True AndAlso oldcar.AllowedToPowerOnComputers = True AndAlso
                            oldcar.AllowedToRestartComputers = True AndAlso
                            oldcar.AllowedToLogOffComputers = True AndAlso oldcar.AllowedToLogonComputers = True
                        'usbTracking
                        newCar.CanAdminUsbTracking = oldcar.AllowedToDisableUSBDrives
                        'PrintMan
                        Select Case oldcar.AllowedToAccessPrinterCredits
                            Case AccessType.ModifyAccess
                                newCar.CanAdminPrintManagement = PrintAccess.FullAccess

                            Case AccessType.ReadOnlyAccess
                                newCar.CanAdminPrintManagement = PrintAccess.ReadOnlyAccess
                            Case Else
                                newCar.CanAdminPrintManagement = PrintAccess.NoAccess
                        End Select
                        newCar.AllowedToAccessPersonalGroup = oldcar.AllowedToAccessPersonalGroup
                        ' Alert and violation display in the console is switched on for everyone;
                        ' only the specific alert kinds copy their old flags.
                        newCar.ShowAlertsInConsole = True

                        newCar.ShowGeneralWorkstationAlerts = oldcar.ShowGeneralWorkstationAlerts
                        newCar.AdminRequestAssistance = True
                        newCar.ShowRequestAssistanceAlerts = oldcar.ShowRequestAssistanceAlerts
                        newCar.ShowViolationsInConsole = True

                        newCar.ShowViolationAlerts = oldcar.ShowViolationAlerts

                        newCar.CanViewConsoles = oldcar.AllowedToRemoteControlConsoles
                        newCar.CanViewWorkstations = oldcar.AllowedToRemoteControlWorkstations
                        ' Inverted mapping: an old entry with SpecialPrivilege_RemoveRemoteControl
                        ' set becomes AllowedToControl = False.
                        newCar.AllowedToControl = Not oldcar.SpecialPrivilege_RemoveRemoteControl
                        newCar.CanTalkAndListen = oldcar.AllowedToAudioConference

                        newCar.BypassRemoteControlSecurity = oldcar.SpecialPrivilege_BypassRemoteControlSecurity
                        newCar.ConfirmOnRemoteView = oldcar.SpecialPrivilege_ConfirmOnRemoteControl

                        newCar.BasicConsole = oldcar.BasicConsole

                        ' Appended without sorting, unlike AddAccessRight, so after a conversion
                        ' the new list keeps insertion order until something sorts it.
                        Me.m_ConsoleAccessRightsList2.Add(newCar)

                    End If

                    ' Every old entry is queued for removal, whether or not a new entry was
                    ' created for it.
                    tempList.Add(oldcar)
                Next

                For Each old In tempList
                    Me.m_ConsoleAccessRightsList.Remove(old)
                Next
            End Sub

            ''' <summary>
            ''' Get one of the access right objects made by this Console to see what it can access
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property MyAppliedConsoleAccessRights() As clsAccessRight2
                Get
                    Return m_myAppliedConsoleAccessRights
                End Get
            End Property

            ''' <summary>
            ''' Get or Set the list containing the Rights for the Console
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property ConsoleAccessRightsList() As List(Of clsAccessRight)
                Get
                    Return m_ConsoleAccessRightsList
                End Get
                Set(ByVal value As List(Of clsAccessRight))
                    ' Assigns the caller's list object itself, so later changes the caller makes
                    ' to that list show up here too.
                    m_ConsoleAccessRightsList = value
                End Set
            End Property

            ''' <summary>
            ''' Get or Set the list containing the Rights for the Console
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property ConsoleAccessRightsList2() As List(Of clsAccessRight2)
                Get
                    Return m_ConsoleAccessRightsList2
                End Get
                Set(ByVal value As List(Of clsAccessRight2))
                    m_ConsoleAccessRightsList2 = value
                End Set
            End Property

            ''' <summary>
            ''' Nothing until SetReferenceToApplicationData is called. If it is Nothing,
            ''' CheckAndValidateAccessRights fails on its first lookup, skips logging and returns
            ''' whatever it had found so far.
            ''' </summary>
            Private m_ReferenceToApplicationData As clsApplicationData
            Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                Get
                    Return m_ReferenceToApplicationData
                End Get
            End Property

            ''' <summary>
            ''' This method is used to let this class know of which class it is inside
            ''' </summary>
            ''' <param name="p_Ref"></param>
            ''' <remarks></remarks>
            Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
                ' ByRef is not needed here: only the reference is stored and p_Ref is never
                ' reassigned. This must run before conversion, validation or the name-based
                ' AddAccessRight.
                m_ReferenceToApplicationData = p_Ref
            End Sub

            Property EveryonHasFullAccess() As Boolean
                Get
                    Return mEveryonHasFullAccess
                End Get
                Set(ByVal Value As Boolean)
                    mEveryonHasFullAccess = Value
                End Set
            End Property

            ''' <summary>
            ''' Make sure that the groups and policies in the access rights list still exists.
            ''' </summary>
            ''' <remarks></remarks>
            Function CheckAndValidateAccessRights() As Boolean
                Dim mGroup As Integer = -1
                Dim mPolicy As Integer = -1

                Dim mResult As Boolean = False

                Try
                    For mRights = 0 To Me.m_ConsoleAccessRightsList2.Count - 1
                        mGroup = -1
                        ' Walking backwards keeps RemoveAt from shifting items that are not yet
                        ' visited. For groups [A,B,C] with B unknown, index 2 (C) is kept, index 1
                        ' (B) is removed and index 0 (A) is kept.
                        For mGr = Me.m_ConsoleAccessRightsList2(mRights).GroupsConsoleCanAccess.Count - 1 To 0 Step -1

                            mGroup = m_ReferenceToApplicationData.Groups.GetGroupIDFromName(Me.m_ConsoleAccessRightsList2(mRights).GroupsConsoleCanAccess(mGr).GroupName)

                            If mGroup = -1 Then
                                Me.m_ConsoleAccessRightsList2(mRights).GroupsConsoleCanAccess.RemoveAt(mGr)
                                mResult = True
                            End If
                        Next

                        ' Policies are pruned the same way, by name, with the same backward walk.
                        For mPol = Me.m_ConsoleAccessRightsList2(mRights).PoliciesConsoleCanAccess.Count - 1 To 0 Step -1
                            mPolicy = m_ReferenceToApplicationData.Policies.GetPolicyIDFromName(Me.m_ConsoleAccessRightsList2(mRights).PoliciesConsoleCanAccess(mPol).PolicyName)
                            If mPolicy = -1 Then
                                Me.m_ConsoleAccessRightsList2(mRights).PoliciesConsoleCanAccess.RemoveAt(mPol)
                                mResult = True
                            End If
                        Next
                    Next
                Catch ex As Exception
                    ' The inner Try keeps a failure while logging from escaping, so the function
                    ' always reaches its Return.
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception
                    End Try
                End Try
                Return mResult
            End Function

            ''' <summary>
            ''' Adds a prepared entry unless FindAccessRightInList already finds its name with
            ''' EntityType.Username, whatever the entry's own EntityType. It returns True when
            ''' added, and False for a duplicate or any exception. The entry is wired to this
            ''' object's application data and marked as unchanged before it joins the list.
            ''' </summary>
            Function AddAccessRight(ByVal pEntity As clsAccessRight2) As Boolean
                Try
                    Dim iResult As Integer = FindAccessRightInList(pEntity.EntityName, EntityType.Username, False)
                    If iResult = -1 Then
                        With pEntity
                            .SetReferenceToApplicationData(m_ReferenceToApplicationData)
                            .SetMadeChangesToThisEntity(False)
                            m_ConsoleAccessRightsList2.Add(pEntity)
                        End With
                        'The list can and should be sorted here
                        Dim comp As Comparison(Of clsAccessRight2) = AddressOf Me.SortAccessRights
                        ' Sorting after each insert keeps the list in SortAccessRights order. Any
                        ' index from FindAccessRightInList or GetAccessRightIDForEntity taken
                        ' before an add may point to a different entry afterwards.
                        m_ConsoleAccessRightsList2.Sort(comp)
                        comp = Nothing

                        Return True
                    Else
                        'rule already added, can not add rule twice
                        Return False
                    End If
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try
                End Try
                Return False
            End Function

            ''' <summary>
            ''' Creates a new entry from a name and type. Unlike the other overload, the duplicate
            ''' check uses the given entity type and True as the third argument, and the
            ''' made-changes flag is taken from the caller.
            ''' </summary>
            Function AddAccessRight(ByVal pEntityName As String,
                                    ByVal pEntityType As EntityType,
                                    ByVal pSetAsMadeChanges As Boolean) As Boolean

                Try
                    Dim iResult As Integer = FindAccessRightInList(pEntityName, pEntityType, True)
                    If iResult = -1 Then
                        Dim mAR As New clsAccessRight2(m_ReferenceToApplicationData, False)
                        mAR.SetMadeChangesToThisEntity(pSetAsMadeChanges)

                        mAR.EntityName = pEntityName
                        mAR.EntityType = pEntityType

                        m_ConsoleAccessRightsList2.Add(mAR)

                        'The list can and should be sorted here

                        Dim comp As Comparison(Of clsAccessRight2) = AddressOf Me.SortAccessRights
                        m_ConsoleAccessRightsList2.Sort(comp)
                        comp = Nothing

                        Return True
                    Else
                        'rule already added, can not add rule twice
                        Return False
                    End If
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try
                End Try
                Return False

            End Function

            ''' <summary>
            ''' The lookup result is used directly as a position in m_ConsoleAccessRightsList2. It
            ''' returns False both when the name is not found and when an exception was logged.
            ''' </summary>
            Function RemoveAccessRight(ByVal pEntityName As String) As Boolean
                Try
                    Dim iResult As Integer = FindAccessRightInList(pEntityName, EntityType.Username, False)
                    If iResult > -1 Then
                        m_ConsoleAccessRightsList2.RemoveAt(iResult)
                        Return True
                    Else
                        'Could not be removed, not in list
                        Return False
                    End If
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try
                End Try
                Return False
            End Function

            ''' <summary>
            ''' Return the access Right User ID for object name given.
            ''' </summary>
            ''' <param name="pEntityName"></param>
            ''' <returns>-1 = not found inside the list</returns>
            ''' <remarks></remarks>
            Function GetAccessRightIDForEntity(ByVal pEntityName As String) As Integer
                Try
                    ' The value returned is a position in m_ConsoleAccessRightsList2, or -1 if not
                    ' found. It is only valid until the next add (which sorts) or removal.
                    Return FindAccessRightInList(pEntityName, EntityType.Username, False)
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception
                    End Try
                End Try
                Return -1
            End Function

        End Class

        Public Class clsYouIDConfig
            Private m_NetworkFolder As String = ""

            ''' <summary>
            ''' The default layout is a path ending in a file-name prefix rather than a folder, so
            ''' callers add the rest of the name.
            ''' </summary>
            Private m_DefaultLayout As String = System.AppDomain.CurrentDomain.BaseDirectory() & "Data\YouID\YouID_"
            Private m_isActive As Boolean = False


            Private m_UseAutoLogin As Boolean = False
            Private m_UsePasswordReset As Boolean = False
            Private m_youIDURL As String = "https://*.youid.*"                                            'Used for the auto Login functionality
            ''' <summary>
            ''' The reset base URL ends with a query parameter and "=", so FullPassResetURL can
            ''' append m_DFE directly.
            ''' </summary>
            Private m_PassResetUrl As String = "https://youidresources.youid.net/localpw/youidpr.php?dfe="  'Used for the password Reset Funtionality
            Private m_AutoLoginUrlExtension As String = "/idp/Authn/UserPassword"                           'Extension on the url to get to the screen that allows autoLogin.

            Public Property NetworkFolder() As String
                Get
                    Return m_NetworkFolder

                End Get
                Set(ByVal value As String)
                    m_NetworkFolder = value
                End Set
            End Property

            Public Property UseAutoLogin() As Boolean
                Get
                    Return m_UseAutoLogin
                End Get
                Set(ByVal value As Boolean)
                    m_UseAutoLogin = value
                End Set
            End Property

            Public Property YouIDURL() As String
                Get
                    Return m_youIDURL
                End Get
                Set(ByVal value As String)
                    m_youIDURL = value
                End Set
            End Property

            Public Property isActive() As Boolean
                Get
                    Return m_isActive
                End Get
                Set(ByVal value As Boolean)
                    m_isActive = value
                End Set
            End Property

            ''' <summary>
            ''' Despite its name this is a read-write property over m_DefaultLayout.
            ''' </summary>
            Public Property GetDefaultLayout() As String
                Get
                    Return m_DefaultLayout
                End Get
                Set(ByVal value As String)
                    m_DefaultLayout = value
                End Set
            End Property

            Public Property PasswordResetURL() As String
                Get
                    Return m_PassResetUrl
                End Get
                Set(ByVal value As String)
                    m_PassResetUrl = value
                End Set
            End Property

            Public Property DFE() As String
                Get
                    Return m_DFE
                End Get
                Set(ByVal value As String)
                    m_DFE = value
                End Set
            End Property
            ''' <summary>
            ''' Placed after its property; member order does not matter in VB.
            ''' </summary>
            Private m_DFE As String = ""

            Public Property AutoLoginURLExtension() As String
                Get
                    Return m_AutoLoginUrlExtension
                End Get
                Set(ByVal value As String)
                    m_AutoLoginUrlExtension = value
                End Set
            End Property

            Public Property UsePasswordReset() As Boolean
                Get
                    Return m_UsePasswordReset
                End Get
                Set(ByVal value As Boolean)
                    m_UsePasswordReset = value
                End Set
            End Property

            Public ReadOnly Property FullPassResetURL() As String
                Get
                    ' Plain concatenation with no separator or encoding: with DFE set to "abc",
                    ' the result is the reset URL with "abc" appended.
                    Return m_PassResetUrl & m_DFE
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Created with the settings object but without an application-data reference;
        ''' SetReferenceToApplicationData must still be called on it.
        ''' </summary>
        Public m_ConsoleAccessRights As New clsConsoleAccessRights

        Public m_ProxySettings As New clsProxySettings
        Public m_EmailSettings As New clsEmailSettings

        Public m_EnhancedSecurity As New clsEnhancedSecurity

        ''' <summary>
        ''' Starts as an empty list of acceptable-use texts.
        ''' </summary>
        Public m_AUPs As New List(Of clsAUP)

        Public m_RoomBookingSettings As New clsRoomBookingSettings

        Public m_knownMetroApps As New clsKnownMetroApps

        Public m_YouidConfig As New clsYouIDConfig

    End Class

#End Region

#End Region

End Class
