' Holds console access rights for named entities and answers permission questions about them.
' clsConsoleAccessRights keeps two lists of entries and finds an entry by case-insensitive name,
' optionally also by entity type, returning its index or -1; SortAccessRights orders entries of
' the second list by name. Each clsAccessRight stores raw permission flags and access levels, and
' most of its getters treat FullAccess as an override that reports the most permissive value,
' while every setter stores only the value it is given. Per-group questions look up the group's
' entry by name and grant a right only when that entry has ModifyAccess and the matching extended
' right is Yes. Failures are logged through the debug log of the linked clsApplicationData when
' one is set, or swallowed, and answered with -1, NoAccess, Nothing or False.
Imports ApplicationDataDLL.clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights

Partial Public Class clsApplicationData

#Region "Nested classes"

    Partial Public Class clsTaltetraSettings
        Partial Public Class clsConsoleAccessRights

#Region "Variables"

            ''' <summary>
            ''' Starts as True for every new instance until something assigns it.
            ''' </summary>
            Private mEveryonHasFullAccess As Boolean = True
            ''' <summary>
            ''' Both lists are created along with the instance, so a fresh instance holds empty
            ''' lists rather than Nothing.
            ''' </summary>
            Private m_ConsoleAccessRightsList As New List(Of clsAccessRight)
            ''' <summary>
            ''' This is the list FindAccessRightInList searches, so the index it returns refers to
            ''' this list and not to m_ConsoleAccessRightsList.
            ''' </summary>
            Private m_ConsoleAccessRightsList2 As New List(Of clsAccessRight2)

#End Region

#Region "Routines"

            ''' <summary>
            ''' Returns the index of the first entry in m_ConsoleAccessRightsList2 whose EntityName
            ''' equals pEntityName ignoring case, or -1 when none matches or the search throws.
            ''' pEntityType only takes part when entitycheck is True; its default of Username is
            ''' ignored otherwise.
            ''' </summary>
            Public Function FindAccessRightInList(ByVal pEntityName As String, Optional pEntityType As EntityType = EntityType.Username, Optional entitycheck As Boolean = False) As Integer
                Try
                    Dim A As Integer

                    ' Example: with entries 0 = ("ADMINS", Group) and 1 = ("admins", Username),
                    ' searching "Admins" with pEntityType Username returns 1 when entitycheck is
                    ' True, because entry 0 fails the type test, but returns 0 when it is False.
                    If entitycheck Then
                        For A = 0 To m_ConsoleAccessRightsList2.Count - 1
                            If String.Compare(m_ConsoleAccessRightsList2(A).EntityName, pEntityName, True) = 0 AndAlso pEntityType = m_ConsoleAccessRightsList2(A).EntityType Then Return A
                        Next
                    Else


                        ' Name-only match: the first entry in list order wins even when several
                        ' entries share a name with different entity types.
                        For A = 0 To m_ConsoleAccessRightsList2.Count - 1
                            If String.Compare(m_ConsoleAccessRightsList2(A).EntityName, pEntityName, True) = 0 Then Return A
                        Next
                    End If

                    ' Reached when no entry matches, including when the list is empty.
                    Return -1
                Catch ex As Exception
                    ' The logging call has its own Try so that a failure while logging is
                    ' swallowed and the caller still receives -1 instead of an exception.
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try
                End Try
                ' Only reached after the exception handler, giving the same -1 that a failed
                ' search gives.
                Return -1
            End Function

            ''' <summary>
            ''' Comparison for sorting clsAccessRight2 entries by name; its signature fits the
            ''' Comparison(Of clsAccessRight2) overload of List.Sort.
            ''' </summary>
            Private Function SortAccessRights(ByVal x As clsAccessRight2, ByVal y As clsAccessRight2) As Integer
                ' Nothing entries sort before any real entry and two Nothing entries count as
                ' equal, so a list holding Nothing can be sorted without an exception.
                If x Is Nothing Then : If y Is Nothing Then : Return 0
                    Else : Return -1 : End If
                Else
                    If y Is Nothing Then : Return 1
                    Else
                        ' Case-insensitive, so "alice" sorts before "Bob" and "bob" compares equal
                        ' to "Bob"; equal names keep no guaranteed order.
                        Return String.Compare(x.EntityName, y.EntityName, True)
                    End If
                End If
            End Function

            ''' <summary>
            ''' Does nothing beyond the field initializers, which create the two empty lists and set
            ''' mEveryonHasFullAccess to True.
            ''' </summary>
            Public Sub New()

            End Sub

#End Region

#Region "Nested classes"

            Partial Public Class clsAccessRight

#Region "Variables"

                ''' <summary>
                ''' Used by this class only to reach the debug log when GetGroupAccess or
                ''' GetGroupAccessInstance catches an exception; when Nothing, those errors are not
                ''' logged.
                ''' </summary>
                Private m_ReferenceToApplicationData As clsApplicationData

                Private mCanAccessTaltetraConsole As Boolean
                Private mFullAccess As Boolean
                Private mEntityName As String
                Private mEntityType As EntityType
                Private mAllowedToAddGroups As Boolean
                Private mAllowedToAddPolicies As Boolean
                Private mAllowedToLockScreens As Boolean
                Private mAllowedToRemoteControlWorkstations As Boolean
                Private mAllowedToRemoteControlConsoles As Boolean
                Private mAllowedToBroadcastScreen As Boolean
                Private mAllowedToRecordScreens As Boolean
                Private mAllowedToSendFiles As Boolean
                Private mAllowedToSendMessages As Boolean
                Private mAllowedToRunFilesAndWebsites As Boolean
                Private mAllowedToAskQuestions As Boolean
                Private mAllowedToHostChatForums As Boolean
                Private mAllowedToPowerOnComputers As Boolean
                Private mAllowedToPowerOffComputers As Boolean
                Private mAllowedToLogonComputers As Boolean
                Private mAllowedToLogOffComputers As Boolean
                Private mAllowedToRestartComputers As Boolean
                Private mAllowedToChangeNetworkPasswords As Boolean
                Private mAllowedToDisableNetworkAccounts As Boolean
                Private mAllowedToSendMimicScripts As Boolean
                Private mAllowedToRemoteCommandPrompt As Boolean
                Private mAllowedToRemoteDeployMSi As Boolean
                Private mAllowedToAdminYouID As Boolean
                Private mAllowedToRemoteTaskManager As Boolean
                Private mAllowedToRemoteFileSearch As Boolean
                Private mAllowedToAudioConference As Boolean
                Private mAllowedToExamPeople As Boolean
                Private mAllowedToSoftwareLicence As Boolean
                Private mAllowedToDisableInternet As Boolean
                Private mAllowedToDisablePrinters As Boolean
                Private mAllowedToMuteSound As Boolean
                Private mAllowedToDisableUSBDrives As Boolean
                Private mAllowedToAccessScreenShot As Boolean
                Private mAllowedToSendTasks As Boolean
                Private mAllowedToLockWindows As Boolean
                Private mAllowedToUnlockWindows As Boolean
                ''' <summary>
                ''' Uses PersonalGroupAccessType rather than AccessType; CanAccessTaltetraConsole
                ''' reads this field directly, so the stored value decides console access there.
                ''' </summary>
                Private mAllowedToAccessPersonalGroup As PersonalGroupAccessType
                Private mAllowedToAccessLogViewer As AccessType
                Private mAllowedToAccessInventory As AccessType
                Private mAllowedToAccessPrinterCredits As AccessType
                Private m_ShowGeneralWorkstationAlerts As Boolean
                Private m_ShowRequestAssistanceAlerts As Boolean
                Private m_ShowViolationAlerts As Boolean
                ''' <summary>
                ''' These two lists start as Nothing until assigned through their properties;
                ''' GetGroupAccess checks for that, while the other group lookups rely on their
                ''' exception handlers.
                ''' </summary>
                Private mPoliciesConsoleCanAccess As List(Of clsPolicyAccess)
                Private mGroupsConsoleCanAccess As List(Of clsGroupsAccess)
                ''' <summary>
                ''' Read only by IsSystemPolicy; while it is Nothing the loop there throws and the
                ''' result is False.
                ''' </summary>
                Private mSystemPolices() As String

                Private mPasswordNeeded As Boolean
                ''' <summary>
                ''' Changed only through SetMadeChangesToThisEntity, since the matching property is
                ''' read-only; none of the setters here set it.
                ''' </summary>
                Private m_MadeChangesToThisEntity As Boolean
                Private m_MustEnterTaltetraPasswordToAccessConsole As Boolean
                Private m_BasicConsole As Boolean

                Private m_SpecialPrivilege_BypassRemoteControlSecurity As Boolean
                Private m_SpecialPrivilege_RemoveRemoteControl As Boolean
                Private m_SpecialPrivilege_ConfirmOnRemoteControl As Boolean

#End Region

#Region "Routines"

                ''' <summary>
                ''' MemberwiseClone makes a shallow copy: the clone shares the group and policy
                ''' lists, the system policy array and the application reference with the original,
                ''' so adding to a list through one is seen by both. Assign new lists to keep them
                ''' apart.
                ''' </summary>
                Public Function Clone() As clsAccessRight
                    Return DirectCast(MemberwiseClone(), clsAccessRight)
                End Function

                ''' <summary>
                ''' The parameter is only read, so ByRef leaves the caller's variable unchanged; the
                ''' stored reference is what later error logging uses.
                ''' </summary>
                Public Sub SetReferenceToApplicationData(ByRef pApplicationData As clsApplicationData)
                    Try
                        m_ReferenceToApplicationData = pApplicationData
                    Catch ex As Exception

                    End Try
                End Sub

                Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                    Get
                        Return m_ReferenceToApplicationData
                    End Get
                End Property

                ''' <summary>
                ''' These special-privilege flags, along with
                ''' MustEnterTaltetraPasswordToAccessConsole and BasicConsole below, ignore
                ''' FullAccess and return exactly what was stored.
                ''' </summary>
                Public Property SpecialPrivilege_ConfirmOnRemoteControl() As Boolean
                    Get
                        Return m_SpecialPrivilege_ConfirmOnRemoteControl
                    End Get
                    Set(ByVal value As Boolean)
                        m_SpecialPrivilege_ConfirmOnRemoteControl = value
                    End Set
                End Property

                Public Property SpecialPrivilege_RemoveRemoteControl() As Boolean
                    Get
                        Return m_SpecialPrivilege_RemoveRemoteControl
                    End Get
                    Set(ByVal value As Boolean)
                        m_SpecialPrivilege_RemoveRemoteControl = value
                    End Set
                End Property

                Public Property SpecialPrivilege_BypassRemoteControlSecurity() As Boolean
                    Get
                        Return m_SpecialPrivilege_BypassRemoteControlSecurity
                    End Get
                    Set(ByVal value As Boolean)
                        m_SpecialPrivilege_BypassRemoteControlSecurity = value
                    End Set
                End Property

                Public Property MustEnterTaltetraPasswordToAccessConsole() As Boolean
                    Get
                        Return m_MustEnterTaltetraPasswordToAccessConsole
                    End Get
                    Set(ByVal value As Boolean)
                        m_MustEnterTaltetraPasswordToAccessConsole = value
                    End Set
                End Property

                Public Property BasicConsole() As Boolean
                    Get
                        Return m_BasicConsole
                    End Get
                    Set(ByVal value As Boolean)
                        m_BasicConsole = value
                    End Set
                End Property

                Public ReadOnly Property MadeChangesToThisEntity() As Boolean
                    Get
                        Return m_MadeChangesToThisEntity
                    End Get
                End Property

                ''' <summary>
                ''' The flag stays as set here until the next call; a caller marking an edit must
                ''' call this itself, and clear it again once the edit is saved.
                ''' </summary>
                Public Sub SetMadeChangesToThisEntity(ByVal pMadeChanges As Boolean)
                    m_MadeChangesToThisEntity = pMadeChanges
                End Sub

                ''' <summary>
                ''' Case-insensitive membership test against mSystemPolices; for example, "Default"
                ''' matches a stored "DEFAULT". An empty array gives False, and any exception, such
                ''' as a Nothing array, also gives False instead of being thrown.
                ''' </summary>
                Private Function IsSystemPolicy(ByVal p_PolicyName As String) As Boolean
                    Try
                        Dim A As Integer
                        For A = 0 To mSystemPolices.Length - 1
                            If String.Compare(p_PolicyName, mSystemPolices(A), True) = 0 Then Return True
                        Next
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function

                ''' <summary>
                ''' Unlike most AllowedTo properties, this one and PasswordNeeded below are not
                ''' overridden by FullAccess.
                ''' </summary>
                Public Property AllowedToSoftwareLicence() As Boolean
                    Get
                        Return mAllowedToSoftwareLicence
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToSoftwareLicence = value
                    End Set
                End Property

                Public Property PasswordNeeded() As Boolean
                    Get
                        Return mPasswordNeeded
                    End Get
                    Set(ByVal value As Boolean)
                        mPasswordNeeded = value
                    End Set
                End Property

                Public Property CanAccessTaltetraConsole() As Boolean
                    Get
                        ' Any personal-group access other than NoAccess grants console access by
                        ' itself. Example: stored False with personal group AccessAll reads True;
                        ' stored False with NoAccess reads False; stored True always reads True.
                        If Not mCanAccessTaltetraConsole AndAlso mAllowedToAccessPersonalGroup <> PersonalGroupAccessType.NoAccess Then Return True
                        Return mCanAccessTaltetraConsole
                    End Get
                    Set(ByVal value As Boolean)
                        mCanAccessTaltetraConsole = value
                    End Set
                End Property

                ''' <summary>
                ''' Drives the overrides in the getters below. Because setters never overwrite the
                ''' stored flags, setting this back to False brings the earlier stored values back
                ''' into effect.
                ''' </summary>
                Public Property FullAccess() As Boolean
                    Get
                        Return mFullAccess
                    End Get
                    Set(ByVal value As Boolean)
                        mFullAccess = value
                    End Set
                End Property

                ''' <summary>
                ''' Returns the live list, so a caller that edits it changes this entry's group
                ''' rights directly, and through any clone that shares it.
                ''' </summary>
                Public Property GroupsConsoleCanAccess() As List(Of clsGroupsAccess)
                    Get
                        Return mGroupsConsoleCanAccess
                    End Get
                    Set(ByVal value As List(Of clsGroupsAccess))
                        mGroupsConsoleCanAccess = value
                    End Set
                End Property

                ''' <summary>
                ''' Same as the group list: the live list is returned and replaced by assignment,
                ''' with no copy made.
                ''' </summary>
                Public Property PoliciesConsoleCanAccess() As List(Of clsPolicyAccess)
                    Get
                        Return mPoliciesConsoleCanAccess
                    End Get
                    Set(ByVal value As List(Of clsPolicyAccess))
                        mPoliciesConsoleCanAccess = value
                    End Set
                End Property

                Public Property EntityName() As String
                    Get
                        Return mEntityName
                    End Get
                    Set(ByVal value As String)
                        mEntityName = value
                    End Set
                End Property

                Public Property EntityType() As EntityType
                    Get
                        Return mEntityType
                    End Get
                    Set(ByVal value As EntityType)
                        mEntityType = value
                    End Set
                End Property

                Public Property ShowGeneralWorkstationAlerts() As Boolean
                    Get
                        ' The three alert flags all read True under FullAccess, whatever was last
                        ' stored.
                        If mFullAccess Then Return True
                        Return m_ShowGeneralWorkstationAlerts
                    End Get
                    Set(ByVal value As Boolean)
                        m_ShowGeneralWorkstationAlerts = value
                    End Set
                End Property

                Public Property ShowViolationAlerts() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return m_ShowViolationAlerts
                    End Get
                    Set(ByVal value As Boolean)
                        m_ShowViolationAlerts = value
                    End Set
                End Property

                Public Property ShowRequestAssistanceAlerts() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return m_ShowRequestAssistanceAlerts
                    End Get
                    Set(ByVal value As Boolean)
                        m_ShowRequestAssistanceAlerts = value
                    End Set
                End Property

                ''' <summary>
                ''' Pattern for this and the following AllowedTo flags: under FullAccess the getter
                ''' reports True, and otherwise it reports the stored flag. Example: with FullAccess
                ''' True, setting this to False still reads True; after FullAccess is set False it
                ''' reads False.
                ''' </summary>
                Public Property AllowedToAddGroups() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToAddGroups
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAddGroups = value
                    End Set
                End Property

                Public Property AllowedToAddPolicies() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToAddPolicies
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAddPolicies = value
                    End Set
                End Property

                Public Property AllowedToLockScreens() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToLockScreens
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToLockScreens = value
                    End Set
                End Property

                ''' <summary>
                ''' The remote-control rights for workstations and consoles are stored separately,
                ''' so granting one does not grant the other unless FullAccess is on.
                ''' </summary>
                Public Property AllowedToRemoteControlWorkstations() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRemoteControlWorkstations
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRemoteControlWorkstations = value
                    End Set
                End Property

                Public Property AllowedToRemoteControlConsoles() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRemoteControlConsoles
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRemoteControlConsoles = value
                    End Set
                End Property

                Public Property AllowedToBroadcastScreen() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToBroadcastScreen
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToBroadcastScreen = value
                    End Set
                End Property

                Public Property AllowedToRecordScreens() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRecordScreens
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRecordScreens = value
                    End Set
                End Property

                Public Property AllowedToSendFiles() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToSendFiles
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToSendFiles = value
                    End Set
                End Property

                Public Property AllowedToSendMessages() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToSendMessages
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToSendMessages = value
                    End Set
                End Property

                Public Property AllowedToRunFilesAndWebsites() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRunFilesAndWebsites
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRunFilesAndWebsites = value
                    End Set
                End Property

                Public Property AllowedToAskQuestions() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToAskQuestions
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAskQuestions = value
                    End Set
                End Property

                Public Property AllowedToHostChatForums() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToHostChatForums
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToHostChatForums = value
                    End Set
                End Property

                ''' <summary>
                ''' The power on, power off, logon, logoff and restart rights are stored as separate
                ''' flags; each is granted on its own unless FullAccess overrides them together.
                ''' </summary>
                Public Property AllowedToPowerOnComputers() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToPowerOnComputers
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToPowerOnComputers = value
                    End Set
                End Property

                Public Property AllowedToPowerOffComputers() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToPowerOffComputers
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToPowerOffComputers = value
                    End Set
                End Property

                Public Property AllowedToLogonComputers() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToLogonComputers
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToLogonComputers = value
                    End Set
                End Property

                Public Property AllowedToLogOffComputers() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToLogOffComputers
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToLogOffComputers = value
                    End Set
                End Property

                Public Property AllowedToRestartComputers() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRestartComputers
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRestartComputers = value
                    End Set
                End Property

                ''' <summary>
                ''' Changing network passwords and disabling network accounts are separate flags, so
                ''' a maintainer must set both when both are meant to be granted.
                ''' </summary>
                Public Property AllowedToChangeNetworkPasswords() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToChangeNetworkPasswords
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToChangeNetworkPasswords = value
                    End Set
                End Property

                Public Property AllowedToDisableNetworkAccounts() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToDisableNetworkAccounts
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToDisableNetworkAccounts = value
                    End Set
                End Property

                Public Property AllowedToSendMimicScripts() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToSendMimicScripts
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToSendMimicScripts = value
                    End Set
                End Property

                Public Property AllowedToRemoteCommandPrompt() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRemoteCommandPrompt
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRemoteCommandPrompt = value
                    End Set
                End Property

                Public Property AllowedToRemoteTaskManager() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRemoteTaskManager
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRemoteTaskManager = value
                    End Set
                End Property

                Public Property AllowedToRemoteDeployMSi() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRemoteDeployMSi
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRemoteDeployMSi = value
                    End Set
                End Property

                ''' <summary>
                ''' Follows the same FullAccess override as the other AllowedTo flags.
                ''' </summary>
                Public Property AllowedToAdminYouID() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToAdminYouID
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAdminYouID = value
                    End Set
                End Property

                Public Property AllowedToRemoteFileSearch() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToRemoteFileSearch
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToRemoteFileSearch = value
                    End Set
                End Property

                Public Property AllowedToAudioConference() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToAudioConference
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAudioConference = value
                    End Set
                End Property

                Public Property AllowedToExamPeople() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToExamPeople
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToExamPeople = value
                    End Set
                End Property

                Public Property AllowedToDisableInternet() As Boolean
                    Get
                        If mFullAccess Then Return True
                        Return mAllowedToDisableInternet
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToDisableInternet = value
                    End Set
                End Property

                Public Property AllowedToDisablePrinters() As Boolean
                    Get
                        ' From here down the getters test the FullAccess property rather than the
                        ' field; since that getter only returns mFullAccess, the result is the
                        ' same.
                        If FullAccess Then Return True
                        Return mAllowedToDisablePrinters
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToDisablePrinters = value
                    End Set
                End Property

                Public Property AllowedToMuteSound() As Boolean
                    Get
                        If FullAccess Then Return True
                        Return mAllowedToMuteSound
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToMuteSound = value
                    End Set
                End Property

                Public Property AllowedToDisableUSBDrives() As Boolean
                    Get
                        If FullAccess Then Return True
                        Return mAllowedToDisableUSBDrives
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToDisableUSBDrives = value
                    End Set
                End Property

                ''' <summary>
                ''' The property name is plural while its field, mAllowedToAccessScreenShot, is
                ''' singular; search by the field name when tracing where the value is stored.
                ''' </summary>
                Public Property AllowedToAccessScreenShots() As Boolean
                    Get
                        If FullAccess Then Return True
                        Return mAllowedToAccessScreenShot
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAccessScreenShot = value
                    End Set
                End Property

                Public Property AllowedToSendTasks() As Boolean
                    Get
                        If FullAccess Then Return True
                        Return mAllowedToSendTasks
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToSendTasks = value
                    End Set
                End Property

                Public Property AllowedToLockWindows() As Boolean
                    Get
                        If FullAccess Then Return True
                        Return mAllowedToLockWindows
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToLockWindows = value
                    End Set
                End Property

                Public Property AllowedToUnlockWindows() As Boolean
                    Get
                        If FullAccess Then Return True
                        Return mAllowedToUnlockWindows
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToUnlockWindows = value
                    End Set
                End Property

                Public Property AllowedToAccessInventory() As AccessType
                    Get
                        ' The AccessType properties report ModifyAccess under FullAccess, and
                        ' otherwise whatever level was stored.
                        If mFullAccess Then Return AccessType.ModifyAccess
                        Return mAllowedToAccessInventory
                    End Get
                    Set(ByVal value As AccessType)
                        mAllowedToAccessInventory = value
                    End Set
                End Property

                ''' <summary>
                ''' Under FullAccess this reports AccessAll whatever was stored.
                ''' CanAccessTaltetraConsole reads the stored field instead and does not see this
                ''' override.
                ''' </summary>
                Public Property AllowedToAccessPersonalGroup() As PersonalGroupAccessType
                    Get
                        ' Example: with FullAccess True and NoAccess stored, this reads AccessAll
                        ' while CanAccessTaltetraConsole still applies NoAccess.
                        If mFullAccess Then Return PersonalGroupAccessType.AccessAll
                        Return mAllowedToAccessPersonalGroup
                    End Get
                    Set(ByVal value As PersonalGroupAccessType)
                        mAllowedToAccessPersonalGroup = value
                    End Set
                End Property

                Public Property AllowedToAccessLogViewer() As AccessType
                    Get
                        ' Same override as inventory: ModifyAccess under FullAccess, otherwise the
                        ' stored level.
                        If mFullAccess Then Return AccessType.ModifyAccess
                        Return mAllowedToAccessLogViewer
                    End Get
                    Set(ByVal value As AccessType)
                        mAllowedToAccessLogViewer = value
                    End Set
                End Property

                Public Property AllowedToAccessPrinterCredits() As AccessType
                    Get
                        ' Same override again; a stored NoAccess is hidden while FullAccess is on.
                        If mFullAccess Then Return AccessType.ModifyAccess
                        Return mAllowedToAccessPrinterCredits
                    End Get
                    Set(ByVal value As AccessType)
                        mAllowedToAccessPrinterCredits = value
                    End Set
                End Property

                ''' <summary>
                ''' Resolves this entry's access level for one group. FullAccess wins outright;
                ''' otherwise the group list is scanned for a case-insensitive name match, and a
                ''' missing list, a missing group or a caught exception all give NoAccess.
                ''' </summary>
                Public Function GetGroupAccess(ByVal pGroupName As String) As AccessType
                    Dim A As Integer
                    Try
                        If mFullAccess Then Return AccessType.ModifyAccess
                        If mGroupsConsoleCanAccess Is Nothing Then Return AccessType.NoAccess

                        For A = 0 To mGroupsConsoleCanAccess.Count - 1
                            ' Nothing entries in the list are skipped instead of throwing, and the
                            ' first entry with a matching name decides the result even if a later
                            ' entry repeats the name.
                            If mGroupsConsoleCanAccess(A) IsNot Nothing AndAlso String.Compare(mGroupsConsoleCanAccess(A).GroupName, pGroupName, True) = 0 Then
                                Return mGroupsConsoleCanAccess(A).AccessType
                            End If
                        Next
                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData IsNot Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch ex2 As Exception

                        End Try
                    End Try
                    ' Shared fallback for an unknown group and for the path through the exception
                    ' handler.
                    Return AccessType.NoAccess
                End Function

                ''' <summary>
                ''' Returns the group entry itself rather than just its level, so callers can read
                ''' its extended rights.
                ''' </summary>
                Public Function GetGroupAccessInstance(ByVal pGroupName As String) As clsGroupsAccess
                    Try
                        ' Under FullAccess a new entry with ModifyAccess is built on each call and
                        ' is never added to the list, so changes made to it are not kept.
                        If mFullAccess Then Return New clsGroupsAccess(pGroupName, AccessType.ModifyAccess)

                        ' GetGroupCanAccessID returns an index into mGroupsConsoleCanAccess, with
                        ' -1 or lower meaning no entry; the returned instance is the stored one,
                        ' so edits to it change this entry.
                        Dim ID As Integer = GetGroupCanAccessID(pGroupName)
                        If ID > -1 Then Return mGroupsConsoleCanAccess(ID)

                        ' Callers must check for Nothing, which means no entry exists for that
                        ' group name.
                        Return Nothing
                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData IsNot Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch ex2 As Exception

                        End Try
                    End Try
                    Return Nothing
                End Function

                ''' <summary>
                ''' A per-group right needs two things: the group entry has ModifyAccess and its
                ''' ExtendedAccessRights.ManageGroupMembers is Yes. Example: ModifyAccess with
                ''' ManageGroupMembers Yes gives True; any other access level, or any answer other
                ''' than Yes, gives False.
                ''' </summary>
                Public Function AllowedToManageGroupMembers(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then Return True

                        Dim ID As Integer = GetGroupCanAccessID(pGroupName)
                        If ID > -1 Then
                            If mGroupsConsoleCanAccess(ID).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(ID).ExtendedAccessRights.ManageGroupMembers = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        ' Reached when no entry exists for the group, which denies the right.
                        Return False
                    Catch ex As Exception
                        ' Any exception, for example from a Nothing group list or
                        ' ExtendedAccessRights, denies the right without being logged, unlike
                        ' GetGroupAccess.
                        Return False
                    End Try
                End Function

                ''' <summary>
                ''' Same two-step check as AllowedToManageGroupMembers, using the
                ''' ManageGroupPolicies answer.
                ''' </summary>
                Public Function AllowedToManageGroupPolicies(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then Return True

                        Dim ID As Integer = GetGroupCanAccessID(pGroupName)
                        If ID > -1 Then
                            If mGroupsConsoleCanAccess(ID).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(ID).ExtendedAccessRights.ManageGroupPolicies = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        ' No entry for the group denies the right.
                        Return False
                    Catch ex As Exception
                        ' Exceptions deny the right without being logged.
                        Return False
                    End Try
                End Function

                ''' <summary>
                ''' Same two-step check, using the ManageClassRoomLayout answer; FullAccess bypasses
                ''' it.
                ''' </summary>
                Public Function AllowedToManageClassRoomLayout(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then Return True

                        Dim ID As Integer = GetGroupCanAccessID(pGroupName)
                        If ID > -1 Then
                            If mGroupsConsoleCanAccess(ID).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(ID).ExtendedAccessRights.ManageClassRoomLayout = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        ' No entry for the group denies the right.
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function

                ''' <summary>
                ''' Same two-step check, using the DeleteGroup answer, so deleting a group needs
                ''' ModifyAccess on that group as well as DeleteGroup set to Yes.
                ''' </summary>
                Public Function AllowedToDeleteGroup(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then Return True

                        Dim ID As Integer = GetGroupCanAccessID(pGroupName)
                        If ID > -1 Then
                            If mGroupsConsoleCanAccess(ID).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(ID).ExtendedAccessRights.DeleteGroup = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        ' No entry for the group denies the right.
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function

                ''' <summary>
                ''' Same two-step check, using the ManageGroupName answer.
                ''' </summary>
                Public Function AllowedToManageGroupName(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then Return True

                        Dim ID As Integer = GetGroupCanAccessID(pGroupName)
                        If ID > -1 Then
                            If mGroupsConsoleCanAccess(ID).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(ID).ExtendedAccessRights.ManageGroupName = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        ' No entry for the group denies the right.
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function

                ''' <summary>
                ''' Same two-step check, using the ManageGroupColour answer; each group right is
                ''' decided independently, so granting colour does not grant name or deletion.
                ''' </summary>
                Public Function AllowedToManageGroupColour(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then Return True

                        Dim ID As Integer = GetGroupCanAccessID(pGroupName)
                        If ID > -1 Then
                            If mGroupsConsoleCanAccess(ID).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(ID).ExtendedAccessRights.ManageGroupColour = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        ' No entry for the group denies the right.
                        Return False
                    Catch ex As Exception
                        ' Exceptions deny the right without being logged.
                        Return False
                    End Try
                End Function

#End Region

            End Class

#End Region

        End Class
    End Class

#End Region

End Class
