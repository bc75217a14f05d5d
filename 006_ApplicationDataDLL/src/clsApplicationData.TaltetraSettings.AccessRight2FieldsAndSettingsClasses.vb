' Holds settings objects nested inside the application data: per-entity console access rights,
' client-protection rules, mail and proxy settings, and room-booking defaults. clsAccessRight2
' starts every right at its initializer value, or switches them all off when built with
' pSetupForNoAccessRights, and then runs checkLicence against the licence held by
' clsApplicationData. checkLicence only ever turns Boolean rights off or narrows enum rights, so
' calling it again after a licence change is safe. clsEnhancedSecurity answers yes or no for
' server access, stopping the client service and uninstalling the client, with a case-insensitive
' user exemption list that lets listed users through. The mail, proxy and room-booking classes
' hold values and do not check them.
Option Compare Text

Partial Public Class clsApplicationData

    Partial Public Class clsTaltetraSettings

#Region "Taltetra Console"
        Partial Public Class clsConsoleAccessRights

            Partial Public Class clsAccessRight2

                ''' <summary>
                ''' Starts True, and the no-rights constructor path does not reset it, so it keeps
                ''' this value however the object is built.
                ''' </summary>
                Private mCanAccessTaltetraConsole As Boolean = True 'allways have to leave this here

                ''' <summary>
                ''' Entity fields start as a username-type entity with an empty name and no full
                ''' access, until other code assigns them.
                ''' </summary>
                Private mFullAccess As Boolean = False
                Private mEntityName As String = ""
                Private mEntityType As EntityType = EntityType.Username
                Private mAllowedToAddGroups As Boolean = True
                ''' <summary>
                ''' Both lists are created empty here, so a new instance never holds Nothing for the
                ''' group or policy access lists.
                ''' </summary>
                Private mGroupsConsoleCanAccess As List(Of clsGroupsAccess) = New List(Of clsGroupsAccess)
                Private mAllowedToAddPolicies As Boolean = True
                Private mPoliciesConsoleCanAccess As List(Of clsPolicyAccess) = New List(Of clsPolicyAccess)
                ''' <summary>
                ''' Six fixed upper-case policy names. Option Compare Text makes any = comparison
                ''' written in this file ignore case, but it has no effect on comparisons made in
                ''' other files of the partial class.
                ''' </summary>
                Private mSystemPolices As String() = {"DRUGS", "GAMBLING", "HACKING", "PORN", "RACISM", "VIOLENCE"}

                Private mPasswordNeeded As Boolean = False

                ''' <summary>
                ''' m_BasicConsole is cleared by the no-rights constructor path through the
                ''' BasicConsole property, while checkLicence never touches it.
                ''' </summary>
                Private m_MustEnterTaltetraPasswordToAccessConsole As Boolean = False
                Private m_BasicConsole As Boolean = False

#Region "App settings"

                ''' <summary>
                ''' Every property marked XmlIgnore is skipped by XmlSerializer, so a copy read back
                ''' from XML holds these initializer defaults rather than saved values.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property ViewThumbnails() As Boolean = True 'license
                <System.Xml.Serialization.XmlIgnore()> Public Property ViewRoomLayout() As Boolean = True 'license

                ''' <summary>
                ''' Each Can* right defaults to True, so a new entity starts with every action
                ''' allowed until the constructor or checkLicence switches it off.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property CanLockGroup() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanLockInternet() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanDisablePrinting() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanMuteSound() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanDisableUSB() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanLockUser() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanBroadcast() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanScreenshot() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanRecordScreen() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanSendMessage() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanCreateForum() As Boolean = True
                ''' <summary>
                ''' Exam access uses three values in this file: NewExam, OldExam and NoAccess.
                ''' checkLicence may swap between the first two, or force NoAccess when neither exam
                ''' feature is licensed.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property CanUseExam() As ExamType = ExamType.NewExam

                <System.Xml.Serialization.XmlIgnore()> Public Property CanQuickQuestion() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanSendFiles() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanRunAsOnSendFile() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanCollectFiles() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanRunWebandFile() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanRunAsOnRunWebandFile() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanAssignTask() As Boolean = True

                <System.Xml.Serialization.XmlIgnore()> Public Property CanLogOniOS() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanLogOffiOS() As Boolean = True


                <System.Xml.Serialization.XmlIgnore()> Public Property CanPowerOn() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanPowerOff() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanRestart() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanLogOn() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanLogOff() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanStandby() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanHibernate() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanLockStation() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanUnlockStation() As Boolean = True


                <System.Xml.Serialization.XmlIgnore()> Public Property CanUseBlockList() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanUseAllowList() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanUseKeywordList() As Boolean = True
                ''' <summary>
                ''' Both the policy and log-viewer rights use AdvancedPolicyAccess. checkLicence
                ''' lowers AccessAll to ViolationOnlyAccess when only the violation-level feature is
                ''' licensed, and sets NoAccess when neither feature is licensed.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property CanUseAdvancedPolicies() As AdvancedPolicyAccess = AdvancedPolicyAccess.AccessAll
                <System.Xml.Serialization.XmlIgnore()> Public Property CanUseLogViewer() As AdvancedPolicyAccess = AdvancedPolicyAccess.AccessAll

                <System.Xml.Serialization.XmlIgnore()> Public Property CanDisableADAccounts() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanEnableAdAccounts() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanChangePasswords() As Boolean = True

                <System.Xml.Serialization.XmlIgnore()> Public Property CanAccessRemoteTaskManager() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanUseRemoteCommandPrompt() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanRemoteFileSearch() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanRemoteMimicScript() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanAccessInventoryViewer() As Boolean = True

                <System.Xml.Serialization.XmlIgnore()> Public Property EventViewer() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property EventAllowedToClear() As Boolean = True

                <System.Xml.Serialization.XmlIgnore()> Public Property CanAdminYouID() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanDeployMsi() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanAdminSoftwareLicencing() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanAccessResourceGraphs() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanAdminPowerManagement() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanAdminUsbTracking() As Boolean = True
                ''' <summary>
                ''' The only change checkLicence makes here is to NoAccess, and only when
                ''' PrintCredit is not licensed. Otherwise the chosen level is kept.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property CanAdminPrintManagement() As PrintAccess = PrintAccess.FullAccess

                ''' <summary>
                ''' These six alert and violation flags are cleared together by checkLicence when
                ''' none of the five policy or list features is licensed.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property ShowViolationsInConsole() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property ShowViolationAlerts() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property AdminRequestAssistance() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property ShowRequestAssistanceAlerts() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property ShowAlertsInConsole() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property ShowGeneralWorkstationAlerts() As Boolean = True

                ''' <summary>
                ''' Cleared to NoAccess when PersonnelGroups is unlicensed, otherwise kept as set.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property AllowedToAccessPersonalGroup() As PersonalGroupAccessType = PersonalGroupAccessType.AccessAll
#End Region

#Region "View Workstations"
                ''' <summary>
                ''' The viewing rights decide whether AllowedToControl and CanTalkAndListen can
                ''' survive checkLicence. If neither viewing feature is licensed, all four
                ''' remote-control flags below are cleared.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property CanViewWorkstations() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanViewConsoles() As Boolean = True

                <System.Xml.Serialization.XmlIgnore()> Public Property AllowedToControl() As Boolean = True
                <System.Xml.Serialization.XmlIgnore()> Public Property CanTalkAndListen() As Boolean = True
                ''' <summary>
                ''' Unlike most rights here, these two start False, and checkLicence only ever
                ''' clears them.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property BypassRemoteControlSecurity() As Boolean = False
                <System.Xml.Serialization.XmlIgnore()> Public Property ConfirmOnRemoteView() As Boolean = False


                ''' <summary>
                ''' checkLicence never reads or changes the favourites level. Only the no-rights
                ''' constructor path sets it, to No_Access.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property FavouritesAccessLevel() As FavouritesData.Favourite_Access_Level = FavouritesData.Favourite_Access_Level.Full_Access
#End Region

                ''' <summary>
                ''' Starts False. checkLicence calls SetMadeChangesToThisEntity(True) on every run,
                ''' whether or not any right actually changed.
                ''' </summary>
                Private m_MadeChangesToThisEntity As Boolean = False

                ''' <summary>
                ''' Main class for Taltetra console access rights
                ''' </summary>
                ''' <param name="pReferenceToApplicationData">This needs to be sent on creation BUT after that only use .checkLicence() to ensure access rights are correct</param>
                ''' <param name="pSetupForNoAccessRights">If true, all access rights will be created as NOT ALLOWED</param>
                Sub New(ByRef pReferenceToApplicationData As clsApplicationData, Optional pSetupForNoAccessRights As Boolean = False)
                    'set reference to application data first, all the setter methods require this to see if we have a valid licence
                    m_ReferenceToApplicationData = pReferenceToApplicationData

                    ' Every right set below stays off after the checkLicence call at the end,
                    ' because that method never turns a Boolean on or widens an enum.
                    ' mAllowedToAddPolicies and mCanAccessTaltetraConsole are not touched here and
                    ' keep their True initial values.
                    If pSetupForNoAccessRights Then
                        Me.ViewThumbnails = False
                        Me.ViewRoomLayout = False
                        Me.CanLockGroup = False
                        Me.CanLockInternet = False
                        Me.CanDisablePrinting = False
                        Me.CanMuteSound = False
                        Me.CanDisableUSB = False
                        Me.CanLockUser = False
                        Me.CanBroadcast = False
                        Me.CanScreenshot = False
                        Me.CanRecordScreen = False
                        Me.CanSendMessage = False
                        Me.CanCreateForum = False
                        Me.CanUseExam = ExamType.NoAccess
                        Me.CanQuickQuestion = False
                        Me.CanSendFiles = False
                        Me.CanRunAsOnSendFile = False
                        Me.CanCollectFiles = False
                        Me.CanRunWebandFile = False
                        Me.CanRunAsOnRunWebandFile = False
                        Me.CanAssignTask = False
                        Me.CanLogOniOS = False
                        Me.CanLogOffiOS = False
                        Me.CanPowerOn = False
                        Me.CanPowerOff = False
                        Me.CanRestart = False
                        Me.CanLogOn = False
                        Me.CanLogOff = False
                        Me.CanStandby = False
                        Me.CanHibernate = False
                        Me.CanLockStation = False
                        Me.CanUnlockStation = False

                        Me.CanUseBlockList = False
                        Me.CanUseAllowList = False
                        Me.CanUseKeywordList = False
                        Me.CanUseAdvancedPolicies = AdvancedPolicyAccess.NoAccess
                        Me.CanUseLogViewer = AdvancedPolicyAccess.NoAccess
                        Me.CanDisableADAccounts = False
                        Me.CanEnableAdAccounts = False
                        Me.CanChangePasswords = False

                        Me.CanAccessRemoteTaskManager() = False
                        Me.CanUseRemoteCommandPrompt() = False
                        Me.CanRemoteFileSearch = False
                        Me.CanRemoteMimicScript = False
                        Me.CanAccessInventoryViewer = False
                        Me.EventViewer = False
                        Me.EventAllowedToClear = False


                        Me.CanAdminYouID = False
                        Me.CanDeployMsi = False
                        Me.CanAdminSoftwareLicencing = False
                        Me.CanAccessResourceGraphs = False
                        Me.CanAdminPowerManagement = False
                        Me.CanAdminUsbTracking = False
                        Me.CanAdminPrintManagement = PrintAccess.NoAccess

                        Me.AllowedToAddGroups = False

                        Me.ShowGeneralWorkstationAlerts = False
                        Me.ShowRequestAssistanceAlerts = False
                        Me.AdminRequestAssistance = False
                        Me.ShowViolationAlerts = False
                        Me.ShowViolationsInConsole = False
                        Me.ShowAlertsInConsole = False

                        Me.AllowedToAccessPersonalGroup = PersonalGroupAccessType.NoAccess

                        Me.CanViewWorkstations = False
                        Me.CanViewConsoles = False
                        Me.AllowedToControl = False
                        Me.CanTalkAndListen = False
                        Me.BypassRemoteControlSecurity = False
                        Me.ConfirmOnRemoteView = False
                        Me.FavouritesAccessLevel = FavouritesData.Favourite_Access_Level.No_Access
                        Me.BasicConsole = False
                    End If

                    'sort out rights based on licence
                    checkLicence()

                End Sub

                ''' <summary>
                ''' The parameter is stored only when no reference is held yet, so a reference set
                ''' by the constructor is never replaced. If neither is present, reading .Licence
                ''' throws a NullReferenceException.
                ''' </summary>
                Public Sub checkLicence(Optional ByRef pReferenceToApplicationData As clsApplicationData = Nothing)
                    If m_ReferenceToApplicationData Is Nothing Then
                        'they only need to write no reference scenario once
                        m_ReferenceToApplicationData = pReferenceToApplicationData
                    End If

                    ' Flagged before any check runs, so the entity counts as changed even when the
                    ' licence removes nothing.
                    SetMadeChangesToThisEntity(True)

                    Dim e_Advanced As Boolean
                    Dim e_AdvancedViolation As Boolean
                    Dim e_Report As Boolean
                    Dim e_blockListAllowed As Boolean
                    Dim e_allowListAllowed As Boolean
                    Dim e_keywordAllowed As Boolean
                    Dim e_ViewConsoles As Boolean
                    Dim e_ViewWorkstations As Boolean
                    ' Each check follows one rule: when the feature is unlicensed the right is set
                    ' False, and when it is licensed the current value is left alone. A right an
                    ' administrator switched off therefore stays off, and running the method twice
                    ' gives the same result as running it once.
                    With m_ReferenceToApplicationData.Licence


                        'thumbnails
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.Thumbnails) Then Me.ViewThumbnails = False

                        'room view
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.RoomLayout) Then Me.ViewRoomLayout = False

                        'group loock
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LockGroup) Then Me.CanLockGroup = False

                        'inet coantrol
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LockInternet) Then Me.CanLockInternet = False
                        'printing
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.DisablePrinting) Then Me.CanDisablePrinting = False
                        'usb
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.MuteSound) Then Me.CanMuteSound = False
                        ' Sound muting and USB disabling are gated by separate features, so one
                        ' can survive while the other is cleared.
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.DisableUSB) Then Me.CanDisableUSB = False

                        'station lock
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LockUser) Then Me.CanLockUser = False
                        'Broad caste
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.Broadcast) Then Me.CanBroadcast = False

                        'screen shot
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.ScreenShot) Then Me.CanScreenshot = False
                        'screen recorder
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.RecordScreen) Then Me.CanRecordScreen = False

                        'mesage
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.SendMessage) Then Me.CanSendMessage = False
                        ' Forum creation has its own feature and does not depend on the
                        ' SendMessage check above it.
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.Forum) Then Me.CanCreateForum = False
                        'exam
                        Dim hasNewExam As Boolean = .hasLicenceToUse(clsLicenceGen.featureType.NewExam)
                        Dim hasOldExam As Boolean = .hasLicenceToUse(clsLicenceGen.featureType.OldExam)
                        ' With both exam features licensed, the value is kept. With NewExam only,
                        ' OldExam becomes NewExam. With OldExam only, NewExam becomes OldExam.
                        ' With neither, the value becomes NoAccess. For example, CanUseExam =
                        ' OldExam with only NewExam licensed ends as NewExam. A value of NoAccess
                        ' is never raised by any branch.
                        If hasNewExam AndAlso hasOldExam Then
                            'yes we have them both

                        ElseIf hasNewExam Then
                            'New exam is a hasLicenceToUse so make sure we are not using old exam
                            If Me.CanUseExam = ExamType.OldExam Then
                                Me.CanUseExam = ExamType.NewExam

                            End If
                        ElseIf hasOldExam Then
                            'New exam is no longer allowed but we do makes sure we have old exams
                            If Me.CanUseExam = ExamType.NewExam Then
                                Me.CanUseExam = ExamType.OldExam

                            End If
                        Else
                            'we do not have licene to use exams at all
                            Me.CanUseExam = ExamType.NoAccess

                        End If


                        'quck questions
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.QuickQuestion) Then Me.CanQuickQuestion = False

                        'send files
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.SendFile) Then Me.CanSendFiles = False
                        ' The RunAs variants have their own features, so CanRunAsOnSendFile can
                        ' remain True while CanSendFiles is cleared, and the same holds for the
                        ' web and file pair below.
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.SendFileRunAs) Then Me.CanRunAsOnSendFile = False

                        'collect files
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.CollectFiles) Then Me.CanCollectFiles = False
                        'Run web and file
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.WebsiteFile) Then Me.CanRunWebandFile = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.WebsiteFileRunAs) Then Me.CanRunAsOnRunWebandFile = False
                        'Schedules
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.AssignTask) Then Me.CanAssignTask = False
                        'power Management
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LogOn) Then Me.CanLogOniOS = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LogOff) Then Me.CanLogOffiOS = False
                        'power control
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.PowerOn) Then Me.CanPowerOn = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.PowerOff) Then Me.CanPowerOff = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LogOn) Then Me.CanLogOn = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LogOff) Then Me.CanLogOff = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.Restart) Then Me.CanRestart = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.Standby) Then Me.CanStandby = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.Hibernate) Then Me.CanHibernate = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.LockWorkStation) Then Me.CanLockStation = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.UnlockWorkStation) Then Me.CanUnlockStation = False

                        'Active directory
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.DisableAccounts) Then Me.CanDisableADAccounts = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.EnableAccounts) Then Me.CanEnableAdAccounts = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.ChangePasswords) Then Me.CanChangePasswords = False

                        'remote tools
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.TaskManager) Then Me.CanAccessRemoteTaskManager = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.CommandPrompt) Then Me.CanUseRemoteCommandPrompt = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.FileSearch) Then Me.CanRemoteFileSearch = False
                        'mimc
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.Mimic) Then Me.CanRemoteMimicScript = False

                        'msi
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.YouID) Then Me.CanAdminYouID = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.DeploySoftware) Then Me.CanDeployMsi = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.SoftwareLicencing) Then Me.CanAdminSoftwareLicencing = False
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.TaskManager) Then Me.CanAccessResourceGraphs = False

                        'power management
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.PowerManagementAdmin) Then Me.CanAdminPowerManagement = False

                        'usb tracking
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.USBTracking) Then Me.CanAdminUsbTracking = False

                        'invnetory
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.InventoryViewer) Then Me.CanAccessInventoryViewer = False
                        'event viewer system
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.EventViewer) Then Me.EventViewer = False
                        ' Clearing events has no feature of its own. It rides on EventViewer, so
                        ' an unlicensed event viewer clears both event rights.
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.EventViewer) Then Me.EventAllowedToClear = False

                        'print credit
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.PrintCredit) Then Me.CanAdminPrintManagement = PrintAccess.NoAccess

                        'advanced control
                        e_blockListAllowed = .hasLicenceToUse(clsLicenceGen.featureType.BlockList)
                        e_allowListAllowed = .hasLicenceToUse(clsLicenceGen.featureType.AllowList)
                        e_keywordAllowed = .hasLicenceToUse(clsLicenceGen.featureType.KeywordList)
                        If Not e_blockListAllowed Then Me.CanUseBlockList = False
                        If Not e_allowListAllowed Then Me.CanUseAllowList = False
                        If Not e_keywordAllowed Then Me.CanUseKeywordList = False

                        'Adances logs
                        e_Advanced = .hasLicenceToUse(clsLicenceGen.featureType.LogViewerFull)
                        e_AdvancedViolation = .hasLicenceToUse(clsLicenceGen.featureType.LogViewerViolation)
                        If Not e_Advanced AndAlso Not e_AdvancedViolation Then
                            'no licence=no access rights either then
                            Me.CanUseLogViewer = AdvancedPolicyAccess.NoAccess
                        Else
                            If e_Advanced Then 'they could have ment access all to this, its the top setting so assume they know what they are doing and leave it as it is
                            ElseIf e_AdvancedViolation Then
                                'then we can not be using access all
                                If Me.CanUseLogViewer = AdvancedPolicyAccess.AccessAll Then Me.CanUseLogViewer = AdvancedPolicyAccess.ViolationOnlyAccess
                            End If
                        End If
                        'advanced policiys FULL violaton and Mine
                        e_Advanced = .hasLicenceToUse(clsLicenceGen.featureType.AdvancedPolicyFull)
                        e_AdvancedViolation = .hasLicenceToUse(clsLicenceGen.featureType.AdvancedPolicyESafety)
                        If Not e_Advanced AndAlso Not e_AdvancedViolation Then
                            'no licence=no access rights either then
                            Me.CanUseAdvancedPolicies = AdvancedPolicyAccess.NoAccess
                        Else
                            ' Same three-way rule as the log viewer, applied to AdvancedPolicyFull
                            ' and AdvancedPolicyESafety.
                            If e_Advanced Then 'they could have ment access all to this, its the top setting so assume they know what they are doing and leave it as it is
                            ElseIf e_AdvancedViolation Then
                                'then we can not be using access all
                                If Me.CanUseAdvancedPolicies = AdvancedPolicyAccess.AccessAll Then Me.CanUseAdvancedPolicies = AdvancedPolicyAccess.ViolationOnlyAccess
                            End If
                        End If

                        'Violations settings, basically if AA or VOL is not allowed then they can not have access to the tabs or alerts
                        e_Report = (e_Advanced OrElse e_AdvancedViolation OrElse e_blockListAllowed OrElse e_allowListAllowed OrElse e_keywordAllowed)

                        ' The request-assistance and general workstation alerts are cleared on
                        ' this path too, not only the violation flags.
                        If Not e_Report Then
                            Me.ShowViolationsInConsole = False
                            Me.ShowViolationAlerts = False
                            Me.AdminRequestAssistance = False
                            Me.ShowRequestAssistanceAlerts = False
                            Me.ShowAlertsInConsole = False
                            Me.ShowGeneralWorkstationAlerts = False
                        End If

                        'adding personell groups 
                        If Not .hasLicenceToUse(clsLicenceGen.featureType.PersonnelGroups) Then Me.AllowedToAccessPersonalGroup = PersonalGroupAccessType.NoAccess

                        'Remote control
                        e_ViewConsoles = .hasLicenceToUse(clsLicenceGen.featureType.ViewConsoles)
                        e_ViewWorkstations = .hasLicenceToUse(clsLicenceGen.featureType.ViewWorkstations)

                        If Not e_ViewWorkstations Then Me.CanViewWorkstations = False
                        If Not e_ViewConsoles Then Me.CanViewConsoles = False

                        ' If either view is licensed, control and talk each depend only on their
                        ' own feature, and Bypass and Confirm are left as they are. For example, a
                        ' licence with ViewConsoles and RCTalk but not ViewWorkstations clears
                        ' CanViewWorkstations but can keep CanTalkAndListen True.
                        If e_ViewWorkstations OrElse e_ViewConsoles Then

                            'Remote awareness, can allways do 1-1 for those we can see? Basically if you can see you can write to progress render windows
                            If Not .hasLicenceToUse(clsLicenceGen.featureType.RCAllowedToControl) Then Me.AllowedToControl = False
                            If Not .hasLicenceToUse(clsLicenceGen.featureType.RCTalk) Then Me.CanTalkAndListen = False
                        Else
                            'we can not do anything here 
                            Me.AllowedToControl = False
                            Me.CanTalkAndListen = False
                            Me.BypassRemoteControlSecurity = False
                            Me.ConfirmOnRemoteView = False

                        End If

                    End With
                End Sub
            End Class

        End Class
#End Region

#Region "Enhancded security"

        ''' <summary>
        ''' Settings that decide whether server access needs a password and whether the client
        ''' service may be stopped or uninstalled. Each decision method first checks m_Enabled, then
        ''' the exemption list, then the individual AnswerType switches.
        ''' </summary>
        Public Class clsEnhancedSecurity
            Private m_Enabled As AnswerType 'default
            Private m_RequireServerPassword As AnswerType
            Private m_AllowClientServiceStop As AnswerType
            Private m_AllowClientServiceStopWithPassword As AnswerType
            Private m_AllowClientUninstall As AnswerType
            Private m_AllowClientUninstallWithPassword As AnswerType
            Private m_AllowClientUninstallFromServer As AnswerType

            ''' <summary>
            ''' The UserExemptions setter replaces this list object itself, so a later
            ''' SetUserExemptions clears and refills whichever list was last assigned.
            ''' </summary>
            Private m_UserExemptions As List(Of String)

            ''' <summary>
            ''' Set to an empty string by the constructor. None of the decision methods in this
            ''' class read it.
            ''' </summary>
            Private m_Password As String 'not done on the client as won't be used?


            Public Property Password() As String
                Get
                    Return m_Password
                End Get
                Set(ByVal value As String)
                    m_Password = value
                End Set
            End Property

            ''' <summary>
            ''' Splits on the Chr(2) control character and skips empty pieces, because a non-zero
            ''' Length converts to True. For example, "a" &amp; Chr(2) &amp; Chr(2) &amp; "b" yields
            ''' the list a, b. The list is cleared first, so the call replaces the entries rather
            ''' than adding to them, and duplicates are kept.
            ''' </summary>
            Public Sub SetUserExemptions(ByVal p_Exceptions As String)
                Dim saParts() As String = p_Exceptions.Split(Chr(2))
                Dim s As String
                m_UserExemptions.Clear()
                For Each s In saParts
                    If s.Length Then
                        m_UserExemptions.Add(s)
                    End If
                Next

            End Sub


            ''' <summary>
            ''' Disabled returns No with both outputs False. When enabled, outLogAction is True: an
            ''' exempt user gets No with outUserIsExempt True, and anyone else gets
            ''' m_RequireServerPassword. On that last path outUserIsExempt is left as the caller
            ''' passed it in.
            ''' </summary>
            Public Function ServerAccessRequiresPassword(ByVal p_UserName As String, ByRef outLogAction As Boolean, ByRef outUserIsExempt As Boolean) As AnswerType
                If m_Enabled = AnswerType.No Then
                    'we do not want to stop anyaction here
                    outLogAction = False
                    outUserIsExempt = False
                    Return AnswerType.No
                Else
                    'we will be actaully doing something here?
                    outLogAction = True
                    If UserOnExemptionList(p_UserName) Then
                        'They are exempt
                        outUserIsExempt = True
                        Return AnswerType.No
                    Else
                        'they are not exempt so just return the security
                        Return m_RequireServerPassword
                    End If
                End If
            End Function

            ''' <summary>
            ''' Order matters. Disabled or exempt users may stop the client with no password.
            ''' Otherwise the with-password switch is checked before the plain one, so when both are
            ''' Yes the answer is Yes with outPasswordRequired True. When both are No the answer is
            ''' No and outPasswordRequired is not assigned.
            ''' </summary>
            Public Function CanClientBeStopped(ByVal p_Username As String, ByRef outLogAction As Boolean, ByRef outUserIsExempt As Boolean, ByRef outPasswordRequired As Boolean) As AnswerType
                outLogAction = True
                outUserIsExempt = False
                If m_Enabled = AnswerType.No Then
                    outLogAction = False
                    outPasswordRequired = False
                    Return AnswerType.Yes '"Yes"  They can close the client
                ElseIf UserOnExemptionList(p_Username) Then
                    outUserIsExempt = True
                    'yes they can close it - E = N
                    outPasswordRequired = False
                    Return AnswerType.Yes
                Else
                    'between delgtes
                    If m_AllowClientServiceStopWithPassword = AnswerType.Yes Then
                        outPasswordRequired = True
                        Return AnswerType.Yes 'e = y p t y
                    ElseIf m_AllowClientServiceStop = AnswerType.Yes Then
                        'then we can password is not required, but yes we can close it  e = y p f y
                        outPasswordRequired = False
                        Return AnswerType.Yes
                    Else

                        Return AnswerType.No 'e = y p f n
                    End If


                End If
            End Function

            ''' <summary>
            ''' All three outputs are set up front so every path leaves them defined. Disabled or
            ''' exempt users get Yes with no password.
            ''' </summary>
            Public Function CanClientBeUninstalled(ByVal p_Username As String, ByVal p_RequestByServer As Boolean, ByRef outLogAction As Boolean, ByRef outUserIsExempt As Boolean, ByRef outPasswordRequired As Boolean) As AnswerType
                outLogAction = True
                outUserIsExempt = False
                outPasswordRequired = False
                If m_Enabled = AnswerType.No Then
                    outLogAction = False
                    outPasswordRequired = False
                    Return AnswerType.Yes '"Yes"  They can close the client
                ElseIf UserOnExemptionList(p_Username) Then
                    outUserIsExempt = True
                    'yes they can close it - E = N
                    outPasswordRequired = False
                    Return AnswerType.Yes
                Else
                    'between delgtes
                    If p_RequestByServer Then
                        If m_AllowClientUninstallFromServer = AnswerType.Yes Then
                            Return AnswerType.Yes 'e = y p t y
                        End If
                    ElseIf m_AllowClientUninstallWithPassword = AnswerType.Yes Then
                        outPasswordRequired = True

                        Return AnswerType.Yes 'e = y p t y
                    End If
                    ' Reached by a server request refused above, or by a local request without the
                    ' password option. The plain uninstall switch is the last word.
                    If m_AllowClientUninstall = AnswerType.Yes Then
                        outPasswordRequired = False
                        Return AnswerType.Yes
                    Else
                        Return AnswerType.No 'e = y p f n
                    End If


                End If
            End Function

            Public Property Enabled() As AnswerType
                Get
                    Return m_Enabled
                End Get
                Set(ByVal value As AnswerType)
                    m_Enabled = value
                End Set
            End Property



            ''' <summary>
            ''' An empty name never matches. Otherwise the list is scanned in order with a
            ''' case-insensitive String.Compare, so "Admin" matches an entry "admin". A Nothing name
            ''' throws on the Length check.
            ''' </summary>
            Private Function UserOnExemptionList(ByVal p_UserName As String) As Boolean
                Dim i As Integer

                If p_UserName.Length = 0 Then Return False
                For i = 0 To m_UserExemptions.Count - 1
                    If String.Compare(p_UserName, m_UserExemptions(i), True) = 0 Then
                        'match found
                        Return True

                    End If
                Next
                Return False
            End Function

            Public Property RequireServerPassword() As AnswerType
                Get
                    Return m_RequireServerPassword
                End Get
                Set(ByVal value As AnswerType)
                    m_RequireServerPassword = value
                End Set
            End Property

            Public Property AllowClientServiceStop() As AnswerType
                Get
                    Return m_AllowClientServiceStop
                End Get
                Set(ByVal value As AnswerType)
                    m_AllowClientServiceStop = value
                End Set
            End Property

            Public Property AllowClientServiceStopWithPassword() As AnswerType
                Get
                    Return m_AllowClientServiceStopWithPassword
                End Get
                Set(ByVal value As AnswerType)
                    m_AllowClientServiceStopWithPassword = value
                End Set
            End Property

            Public Property AllowClientUninstall() As AnswerType
                Get
                    Return m_AllowClientUninstall
                End Get
                Set(ByVal value As AnswerType)
                    m_AllowClientUninstall = value
                End Set
            End Property

            Public Property AllowClientUninstallWithPassword() As AnswerType
                Get
                    Return m_AllowClientUninstallWithPassword
                End Get
                Set(ByVal value As AnswerType)
                    m_AllowClientUninstallWithPassword = value
                End Set
            End Property

            Public Property AllowClientUninstallFromServer() As AnswerType
                Get
                    Return m_AllowClientUninstallFromServer
                End Get
                Set(ByVal value As AnswerType)
                    m_AllowClientUninstallFromServer = value
                End Set
            End Property

            Public Property UserExemptions() As List(Of String)
                Get
                    Return Me.m_UserExemptions
                End Get
                Set(ByVal value As List(Of String))
                    Me.m_UserExemptions = value
                End Set
            End Property

            ''' <summary>
            ''' Defaults leave protection off, allow stopping and uninstalling without a password,
            ''' and refuse uninstall requested from the server. The exemption list starts empty.
            ''' </summary>
            Public Sub New()
                m_Enabled = AnswerType.No
                m_RequireServerPassword = AnswerType.No
                m_AllowClientServiceStop = AnswerType.Yes
                m_AllowClientServiceStopWithPassword = AnswerType.No


                m_AllowClientUninstall = AnswerType.Yes
                m_AllowClientUninstallWithPassword = AnswerType.No
                m_AllowClientUninstallFromServer = AnswerType.No

                m_UserExemptions = New List(Of String)

                m_Password = ""
            End Sub
        End Class
#End Region

#Region "Settings Other"

        ''' <summary>
        ''' Holds outgoing mail server settings. Each property reads and writes its backing field
        ''' with no validation, so empty strings, port 0 and SSL off are the starting values.
        ''' </summary>
        Public Class clsEmailSettings
            Private m_ReferenceToApplicationData As clsApplicationData = Nothing

            Private m_ServerAddress As String = ""
            Private m_Port As Integer = 0
            Private m_Username As String = ""
            Private m_Password As String = ""
            Private m_MailFrom As String = "" 'Used if username and address different
            Private m_UseSSLEncryption As Boolean = False

            ''' <summary>
            ''' Stores the reference. The properties of this class do not read it.
            ''' </summary>
            Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
                m_ReferenceToApplicationData = p_Ref
            End Sub

            Public Property MailFrom() As String
                Get
                    Return m_MailFrom
                End Get
                Set(ByVal value As String)
                    m_MailFrom = value
                End Set
            End Property

            Public Property ServerAddress() As String
                Get
                    Return m_ServerAddress
                End Get
                Set(ByVal value As String)
                    m_ServerAddress = value
                End Set
            End Property

            Public Property Port() As Integer
                Get
                    Return m_Port
                End Get
                Set(ByVal value As Integer)
                    m_Port = value
                End Set
            End Property

            Public Property Username() As String
                Get
                    Return m_Username
                End Get
                Set(ByVal value As String)
                    m_Username = value
                End Set
            End Property

            Public Property Password() As String
                Get
                    Return m_Password
                End Get
                Set(ByVal value As String)
                    m_Password = value
                End Set
            End Property

            Public Property UseSSLEncryption() As Boolean
                Get
                    Return Me.m_UseSSLEncryption
                End Get
                Set(ByVal value As Boolean)
                    Me.m_UseSSLEncryption = value
                End Set
            End Property


        End Class

        ''' <summary>
        ''' Holds proxy settings as plain values. The exception, application-exception,
        ''' additional-port and white-list values are each kept as a single string that this class
        ''' never parses or checks.
        ''' </summary>
        Public Class clsProxySettings
            Private m_ReferenceToApplicationData As clsApplicationData = Nothing

            'Proxy
            Private m_ProxyEnabled As AnswerType = AnswerType.No
            Private m_ProxyAddress As String = ""
            Private m_ProxyPort As Integer = 0
            Private m_ProxyUsername As String = ""
            Private m_ProxyPassword As String = ""
            Private m_ProxyDomain As String = ""
            Private m_ProxyExceptions As String = ""
            Private m_ProxyApplicationExceptions As String = ""
            Private m_ProxyAdditionalPortsToMonitor As String = ""
            Private m_ProxyWhiteList As String = ""
            Private m_UseProxyWithPatch As Boolean = False

            Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
                m_ReferenceToApplicationData = p_Ref
            End Sub

            Public Property ProxyApplicationExceptions() As String
                Get
                    Return m_ProxyApplicationExceptions
                End Get
                Set(ByVal value As String)
                    m_ProxyApplicationExceptions = value
                End Set
            End Property

            Public Property ProxyExceptions() As String
                Get
                    Return m_ProxyExceptions
                End Get
                Set(ByVal value As String)
                    m_ProxyExceptions = value
                End Set
            End Property

            Public Property ProxyEnabled() As AnswerType
                Get
                    Return m_ProxyEnabled
                End Get
                Set(ByVal value As AnswerType)
                    m_ProxyEnabled = value
                End Set
            End Property

            Public Property ProxyAddress() As String
                Get
                    Return m_ProxyAddress
                End Get
                Set(ByVal value As String)
                    m_ProxyAddress = value
                End Set
            End Property

            Public Property ProxyPort() As Integer
                Get
                    Return m_ProxyPort
                End Get
                Set(ByVal value As Integer)
                    m_ProxyPort = value
                End Set
            End Property

            Public Property ProxyUsername() As String
                Get
                    Return m_ProxyUsername
                End Get
                Set(ByVal value As String)
                    m_ProxyUsername = value
                End Set
            End Property

            Public Property ProxyPassword() As String
                Get
                    Return m_ProxyPassword
                End Get
                Set(ByVal value As String)
                    m_ProxyPassword = value
                End Set
            End Property

            Public Property ProxyDomain() As String
                Get
                    Return m_ProxyDomain
                End Get
                Set(ByVal value As String)
                    m_ProxyDomain = value
                End Set
            End Property

            ''' <summary>
            ''' The public name ProxyAdditionalPorts maps to the field
            ''' m_ProxyAdditionalPortsToMonitor, so search by either name when tracing its use.
            ''' </summary>
            Public Property ProxyAdditionalPorts() As String
                Get
                    Return Me.m_ProxyAdditionalPortsToMonitor
                End Get
                Set(ByVal value As String)
                    Me.m_ProxyAdditionalPortsToMonitor = value
                End Set
            End Property

            Public Property ProxyWhiteList() As String
                Get
                    Return Me.m_ProxyWhiteList
                End Get
                Set(ByVal value As String)
                    Me.m_ProxyWhiteList = value
                End Set
            End Property

            ''' <summary>
            ''' A plain Boolean flag starting False; this class attaches no other behaviour to it.
            ''' </summary>
            Public Property UseProxyWithPatch() As Boolean
                Get
                    Return Me.m_UseProxyWithPatch
                End Get
                Set(ByVal value As Boolean)
                    Me.m_UseProxyWithPatch = value
                End Set
            End Property
        End Class

#End Region

#Region "Room Booking"
        Partial Public Class clsRoomBookingSettings

            'Retrieve and save as instance of class 

            Private m_UserSettings As UserSettings = DefaultUserSettings()
            ''' <summary>
            ''' Each default-settings function is called once per instance while the field
            ''' initializers run, so every instance starts from its result for users, tutors, admins
            ''' and banned users.
            ''' </summary>
            Private m_TutorSettings As UserSettings = DefaultTutorSettings()
            Private m_AdminSettings As UserSettings = DefaultAdminSettings()
            Private m_BannedSettings As UserSettings = DefaultBannedSettings()

            ''' <summary>
            ''' Custom settings start as an empty list, never Nothing, so callers can add entries
            ''' straight away.
            ''' </summary>
            Private m_CustomSettings As List(Of UserSettings) = New List(Of UserSettings)

            Private m_roomBookingEnabled As Boolean = False

            Private m_websiteRefreshTime As Integer = 5
            Private m_warnUserOfLogoffTime As Integer = 4
            Private m_intervalWarning As Integer = 2
            Private m_overridePassword As String = "StaffOnly"

            ''' <summary>
            ''' Evaluated when the instance is created, so the limit is two years after the local
            ''' time of construction and does not move forward as the object ages.
            ''' </summary>
            Private m_maxBookingDate As Date = Now.AddYears(2)

            Private m_bookingFileLocation As String = "C:\RoomBookings.csv"

            ''' <summary>
            ''' The drop-in session length starts at 30 and the gap between drop-ins at 0. Both are
            ''' plain integers that this class does not check.
            ''' </summary>
            Private m_dropInSessionLength As Integer = 30
            Private m_timeBetweenDropIn As Integer = 0


            Private m_emailEnabled As Boolean = False

            Private m_shortDateFormat As String = "dd/mm/yy"


        End Class
#End Region

    End Class

End Class
