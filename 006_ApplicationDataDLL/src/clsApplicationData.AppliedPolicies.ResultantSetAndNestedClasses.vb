' Works out which groups and policies apply to one machine and user.
' CalculateResultantSetOfPolicies stores the identity values and empties the seven per-type
' applied lists and the group-name list. It then walks every group, keeps those whose membership
' test matches, and for each policy that group has active now resolves its ID and hands it to
' AddPolicyToAppliedPolicies, which files it by policy type and drops repeats. After all groups
' are processed it runs the action calculation and then the group-settings calculation. The nested
' classes are plain data holders for these results, alongside Win32 file-mapping flags and a
' security-attributes structure.
Partial Public Class clsApplicationData

    Partial Public Class clsAppliedPolicies

        ''' <summary>
        ''' One list per policy type. AddPolicyToAppliedPolicies chooses the list from the
        ''' PolicyType and keeps each PolicyID at most once within a list. The lists are created
        ''' here, only cleared afterwards, and never replaced.
        ''' </summary>
        Private m_AppliedAllowListPolicies As New List(Of clsAppliedPolicy)
        Private m_AppliedBlockListPolicies As New List(Of clsAppliedPolicy)
        Private m_AppliedWhiteListPolicies As New List(Of clsAppliedPolicy)
        Private m_AppliedActionListPolicies As New List(Of clsAppliedPolicy)
        Private m_AppliedSettingsListPolicies As New List(Of clsAppliedPolicy)
        Private m_AppliedFirewallListPolicies As New List(Of clsAppliedPolicy)
        Private m_AppliedMimeListPolicies As New List(Of clsAppliedPolicy)


        ''' <summary>
        ''' Names of the groups the identity matched, in GroupsList order, rebuilt on every
        ''' calculation.
        ''' </summary>
        Private m_AppliedGroups As New List(Of String)
        ''' <summary>
        ''' Identity inputs from the last CalculateResultantSetOfPolicies call. Every group
        ''' membership test in that call is made against these values.
        ''' </summary>
        Private m_ComputerName As String = ""
        Private m_Username As String = ""
        Private m_ADGroups As New List(Of String)
        Private m_IPAddress As New List(Of String)
        Private m_MACAddress As New List(Of String)

        Private m_OperatingSystem As String = ""
        Private m_TaltetraVersion As String = ""
        Private m_FullName As String = ""
        Private m_WindowsSessionID As String = ""
        Private m_HostName As String = ""

        Private m_TypeOfClient As String = ""
        Private m_DomainName As String = ""

        ''' <summary>
        ''' Action outcomes and their parameters. Their initial values leave every action off and
        ''' every parameter zero or empty.
        ''' </summary>
        Private m_MuteSound As Boolean = False
        Private m_DisablePrinting As Boolean = False
        Private m_LockScreen As Boolean = False
        Private m_DisableInternet As Boolean = False
        Private m_ForceGoogleSafeSearch As Boolean = False
        ''' <summary>
        ''' Messages are held as DisplayMsg structures, which are value types. Reading an element
        ''' from this list gives a copy, so changing that copy does not change the stored message.
        ''' </summary>
        Private m_DisplayMsg As New List(Of Global.ApplicationDataDLL.clsApplicationData.DisplayMsg)
        Private m_ForceYoutubeEduRedirect As Boolean = False
        Private m_YoutubeEduID As String = ""

        ''' <summary>
        ''' Run-file or website actions. Each entry carries its own PolicyFor text, kept apart from
        ''' the location and credentials.
        ''' </summary>
        Private m_RunFileOrWebsite As New List(Of clsAppliedPolicies.clsActionRunFile)
        Private m_WakeUpComputers As Boolean = False
        Private m_WakeOnLanPort As Integer = 7

        Private m_ShutdownComputer As Boolean = False
        Private m_ShutdownComputer_Immediately As Boolean = False
        Private m_ShutdownComputer_IfIdleForXMins As Integer = 0
        Private m_ShutdownComputer_Force As Boolean = False
        Private m_ShutdownComputer_AbortIfNamedAppsAreRunning As String = ""
        Private m_ShutdownComputer_DoNotAllowUserToCancel As Boolean = False
        Private m_ShutdownComputer_OnlyShutdownNonLoggedInMachines As Boolean = False
        Private m_LogOffUser As Boolean = False

        ''' <summary>
        ''' Script actions, one clsMimicScript each, with the text it applies to in PolicyFor.
        ''' </summary>
        Private m_MimicScript As New List(Of clsMimicScript)
        Private m_DisableRemovableMedia As Boolean = False
        ''' <summary>
        ''' Starts as a parameterless clsPerformInventory, so GenerateInventory is False and
        ''' PolicyFor is empty until replaced.
        ''' </summary>
        Private m_PerformInventory As New clsPerformInventory
        ''' <summary>
        ''' A single settings instance, created once here and returned as-is by the GroupSettings
        ''' property.
        ''' </summary>
        Private m_GroupSettings As New clsGroupSettings
        Private m_LogOnUsername As String = ""
        Private m_LogOnUsernamePassword As String = ""
        Private m_HibernateComputer As Boolean = False
        Private m_HibernateComputer_IfIdleForXMins As Integer = 0
        Private m_StandbyComputer As Boolean = False
        Private m_StandbyComputer_IfIdleForXMins As Integer = 0
        Private m_TurnOffMonitor As Boolean = False
        Private m_TurnOffMonitor_IfIdleForXMins As Integer = 0
        Private m_isUsbManaged As Boolean = False
        Private m_isEncryptedUSBOnly As Boolean = False

        ''' <summary>
        ''' Completion markers for the one-shot actions; all are False when the object is built.
        ''' </summary>
        Private m_RunFileOrWebsiteComplete As Boolean = False
        Private m_MimicScriptComplete As Boolean = False
        Private m_LogonUserComplete As Boolean = False
        Private m_PerformInventoryComplete As Boolean = False
        Private m_DisplayMessageComplete As Boolean = False

        Private m_IamConsoleAndCanBypassLowAndMediumGroupPolicies As Boolean = False


        ''' <summary>
        ''' Files one policy under its type. It returns False for ID -1, for an ID already in that
        ''' type's list, or when an exception is caught, because the function ends without a Return
        ''' and a Boolean defaults to False. It returns True after adding, and also when pPolicyType
        ''' matches no Case, in which case nothing is added. Only the first entry for an ID is kept.
        ''' Example: groups A (Low) and B (High) both hold policy 5 and A comes first in GroupsList,
        ''' so the stored entry keeps Low and A's activation time.
        ''' </summary>
        Private Function AddPolicyToAppliedPolicies(ByVal pPolicyID As Integer, ByVal pPolicyPriority As GroupPriorityType, ByVal pPolicyType As PolicyType, ByVal pTaltetraTimePolicyBecameActive As Integer) As Boolean
            Try
                ' Only -1 is rejected here. The caller in this file already skips every negative
                ' ID before calling.
                If pPolicyID = -1 Then Return False
                Select Case pPolicyType

                    Case Global.ApplicationDataDLL.PolicyType.Action
                        ' A linear scan of the list for a matching PolicyID. Each Case repeats the
                        ' same pattern for its own list, so a new policy type needs its own list,
                        ' its own Case and a place in the clearing loop.
                        For i As Integer = 0 To m_AppliedActionListPolicies.Count - 1
                            If m_AppliedActionListPolicies(i).PolicyID = pPolicyID Then
                                Return False
                            End If
                        Next
                        ' The priority and activation time stored here are those of the first
                        ' group that supplied this policy.
                        m_AppliedActionListPolicies.Add(New clsAppliedPolicy(pPolicyID, pPolicyPriority, pTaltetraTimePolicyBecameActive))

                    Case Global.ApplicationDataDLL.PolicyType.Allow
                        For i As Integer = 0 To m_AppliedAllowListPolicies.Count - 1
                            If m_AppliedAllowListPolicies(i).PolicyID = pPolicyID Then
                                Return False
                            End If
                        Next
                        m_AppliedAllowListPolicies.Add(New clsAppliedPolicy(pPolicyID, pPolicyPriority, pTaltetraTimePolicyBecameActive))


                    Case Global.ApplicationDataDLL.PolicyType.Block
                        For i As Integer = 0 To m_AppliedBlockListPolicies.Count - 1
                            If m_AppliedBlockListPolicies(i).PolicyID = pPolicyID Then
                                Return False
                            End If
                        Next
                        m_AppliedBlockListPolicies.Add(New clsAppliedPolicy(pPolicyID, pPolicyPriority, pTaltetraTimePolicyBecameActive))

                    Case Global.ApplicationDataDLL.PolicyType.Whitelist
                        For i As Integer = 0 To m_AppliedWhiteListPolicies.Count - 1
                            If m_AppliedWhiteListPolicies(i).PolicyID = pPolicyID Then
                                Return False
                            End If
                        Next
                        m_AppliedWhiteListPolicies.Add(New clsAppliedPolicy(pPolicyID, pPolicyPriority, pTaltetraTimePolicyBecameActive))

                    Case Global.ApplicationDataDLL.PolicyType.Setting
                        For i As Integer = 0 To m_AppliedSettingsListPolicies.Count - 1
                            If m_AppliedSettingsListPolicies(i).PolicyID = pPolicyID Then
                                Return False
                            End If
                        Next
                        m_AppliedSettingsListPolicies.Add(New clsAppliedPolicy(pPolicyID, pPolicyPriority, pTaltetraTimePolicyBecameActive))

                    Case Global.ApplicationDataDLL.PolicyType.Firewall
                        For i As Integer = 0 To m_AppliedFirewallListPolicies.Count - 1
                            If m_AppliedFirewallListPolicies(i).PolicyID = pPolicyID Then
                                Return False
                            End If
                        Next
                        m_AppliedFirewallListPolicies.Add(New clsAppliedPolicy(pPolicyID, pPolicyPriority, pTaltetraTimePolicyBecameActive))

                    Case Global.ApplicationDataDLL.PolicyType.Mime
                        For i As Integer = 0 To m_AppliedMimeListPolicies.Count - 1
                            If m_AppliedMimeListPolicies(i).PolicyID = pPolicyID Then
                                Return False
                            End If
                        Next
                        m_AppliedMimeListPolicies.Add(New clsAppliedPolicy(pPolicyID, pPolicyPriority, pTaltetraTimePolicyBecameActive))


                End Select
                ' Reached after an add, or when the type matched none of the Cases.
                Return True
            Catch ex As Exception
                ' The logging is wrapped in its own Try blocks so a failure while reporting can
                ' never escape. The message names the policy, its type and each list that is
                ' Nothing, which shows whether the scan hit a missing list.
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        Dim msg As String = "PolicyID: " & pPolicyID & ", Policy Type: " & pPolicyType.ToString
                        If m_AppliedFirewallListPolicies Is Nothing Then msg &= ", FirewallPolicies is NOTHING"
                        If m_AppliedActionListPolicies Is Nothing Then msg &= ", ActionListPolicies is NOTHING"
                        If m_AppliedSettingsListPolicies Is Nothing Then msg &= ", SettingsListPolicies is NOTHING"
                        If m_AppliedAllowListPolicies Is Nothing Then msg &= ", AllowListPolicies is NOTHING"
                        If m_AppliedMimeListPolicies Is Nothing Then msg &= ", MimeListPolicies is NOTHING"
                        If m_AppliedBlockListPolicies Is Nothing Then msg &= ", BlockListPolicies is NOTHING"

                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, msg)
                    End If
                Catch ex2 As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            ' Reached when building or writing the first message failed. It logs
                            ' the original exception ex, not ex2, with a fixed note, and a third
                            ' failure is swallowed.
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "hmm errored on the error handler")
                        End If
                    Catch ex3 As Exception
                    End Try
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Only the parent link is set here. All lists and settings come from the field
        ''' initialisers, so a new instance has empty results until CalculateResultantSetOfPolicies
        ''' runs.
        ''' </summary>
        Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
            m_ReferenceToApplicationData = pReferenceToApplicationData
        End Sub

        ''' <summary>
        ''' The resultant set of policies for a machine and user: the groups they are in, the
        ''' policies of those groups active now (an enabled one from the week's start, a scheduled
        ''' one from its schedule's start), then the applied actions and group settings.
        ''' </summary>
        Public Sub CalculateResultantSetOfPolicies(ByVal pComputerName As String, ByVal pUserName As String, ByVal pADGroups As List(Of String), ByVal pIPAddress As List(Of String), ByVal pMACAddress As List(Of String), ByVal pOperatingSystem As String, ByVal pTaltetraVersion As String, ByVal pFullName As String, ByVal p_HostName As String, ByVal p_WindowsSessionID As String, ByVal p_TypeOfClient As String, ByVal p_DomainName As String)
            ' The list arguments are stored by reference, not copied, so later changes the caller
            ' makes to those lists are seen by this object.
            m_ComputerName = pComputerName : m_Username = pUserName : m_ADGroups = pADGroups : m_IPAddress = pIPAddress : m_MACAddress = pMACAddress
            m_OperatingSystem = pOperatingSystem : m_TaltetraVersion = pTaltetraVersion : m_FullName = pFullName : m_HostName = p_HostName
            m_WindowsSessionID = p_WindowsSessionID : m_TypeOfClient = p_TypeOfClient : m_DomainName = p_DomainName
            ' Clear keeps the same List instances rather than creating new ones. The array literal
            ' holds references to the field lists, so clearing each element empties the field
            ' itself.
            For Each l_List In {m_AppliedAllowListPolicies, m_AppliedBlockListPolicies, m_AppliedWhiteListPolicies, m_AppliedActionListPolicies, m_AppliedSettingsListPolicies, m_AppliedFirewallListPolicies, m_AppliedMimeListPolicies}
                l_List.Clear()
            Next
            ' AppliedGroups hands out this same list, so callers holding it see it emptied and
            ' then refilled.
            m_AppliedGroups.Clear()
            ' The time is read once, so every group and schedule in this pass is judged against
            ' the same instant.
            Dim l_TimeNow As Integer = m_ReferenceToApplicationData.WakeOnLanTimes.TaltetraTimeNow
            For Each l_Group In m_ReferenceToApplicationData.Groups.GroupsList
                ' Groups are visited in GroupsList order. That order decides the order of
                ' AppliedGroups and, through the duplicate rule, which group's priority a shared
                ' policy keeps.
                If Not l_Group.isUserInGroup(m_ComputerName, m_Username, m_ADGroups, m_IPAddress, m_MACAddress, m_OperatingSystem, m_TaltetraVersion, m_FullName, m_HostName, m_WindowsSessionID, m_TypeOfClient, m_DomainName) Then Continue For
                m_AppliedGroups.Add(l_Group.GroupNameAndType.GroupName)
                For Each l_GroupPolicy In l_Group.GroupPolicies
                    ' Only policies the group reports as active at l_TimeNow are considered; the
                    ' rest add nothing.
                    If Not l_Group.isGroupPolicyActiveNow(l_GroupPolicy.PolicyName, l_TimeNow) Then Continue For
                    ' Stays 0 for any policy whose status is not Scheduled.
                    Dim l_BecameActive As Integer = 0
                    ' Windows include the start and exclude the end. There is no early exit, so
                    ' when windows overlap the last match in list order wins. Example: windows
                    ' 100–200 and 150–300 with now = 160 both match, giving 150. With now = 200
                    ' only the second matches, which also gives 150.
                    For Each l_Schedule In l_GroupPolicy.PolicySchedules
                        If l_GroupPolicy.PolicyStatus = PolicyState.Scheduled AndAlso l_Schedule.StartTime <= l_TimeNow AndAlso l_Schedule.EndTime > l_TimeNow Then l_BecameActive = l_Schedule.StartTime
                    Next
                    ' A name that is not found yields -1 and is skipped. A valid ID is then used
                    ' directly as an index into PolicyList, so it must be that policy's position
                    ' in the list.
                    Dim l_PolicyID As Integer = m_ReferenceToApplicationData.Policies.GetPolicyIDFromName(l_GroupPolicy.PolicyName)
                    ' The Boolean result is ignored, so a repeat of the same policy from a later
                    ' group is dropped without notice.
                    If l_PolicyID > -1 Then AddPolicyToAppliedPolicies(l_PolicyID, l_Group.GroupPriority, m_ReferenceToApplicationData.Policies.PolicyList(l_PolicyID).PolicyType, l_BecameActive)
                Next
            Next
            ' Both follow-up calculations run only after every applied list is complete. Actions
            ' are calculated before group settings.
            CalculateAppliedActionsForResultantSetOfPolicies(True)
            CalculateAppliedGroupSettingsForResultantSetOfPolicies()
        End Sub

        ''' <summary>
        ''' Returns the live list, not a copy; the next calculation clears and refills it.
        ''' </summary>
        Public ReadOnly Property AppliedGroups() As List(Of String)
            Get
                Return m_AppliedGroups
            End Get
        End Property

        ''' <summary>
        ''' Read-only here, with no setter in this class.
        ''' </summary>
        Public ReadOnly Property DisableInternet() As Boolean
            Get
                Return m_DisableInternet
            End Get
        End Property

        ''' <summary>
        ''' Always the same instance, so callers see values changed later without fetching the
        ''' property again.
        ''' </summary>
        Public ReadOnly Property GroupSettings() As clsGroupSettings
            Get
                Return m_GroupSettings
            End Get
        End Property

        ''' <summary>
        ''' Pairs one group setting with the priority of the group that set it, plus an enabled flag
        ''' and a parameter string. The parameterless constructor leaves GroupSetting and
        ''' PriorityOfPolicySettingThis at their enums' zero values.
        ''' </summary>
        Private Class clsSettingAndPriority

            Public GroupSettingEnabled As Boolean = False
            Public GroupSetting As GroupSettingType
            Public GroupSettingParameters As String = ""
            Public PriorityOfPolicySettingThis As GroupPriorityType

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Sets only the setting and its priority. GroupSettingEnabled stays False and
            ''' GroupSettingParameters stays empty until assigned.
            ''' </summary>
            Public Sub New(pSetting As GroupSettingType, pPriority As GroupPriorityType)
                GroupSetting = pSetting
                PriorityOfPolicySettingThis = pPriority
            End Sub

        End Class

        ''' <summary>
        ''' One applied-policy entry: the policy's ID, the priority of the group it came from, and
        ''' when it became active. The -1 and Low initial values are always overwritten, because the
        ''' only constructor sets all three fields.
        ''' </summary>
        Public Class clsAppliedPolicy

            Private m_PolicyID As Integer = -1
            Private m_PolicyPriority As GroupPriorityType = GroupPriorityType.Low

            Private m_PolicyBecameActiveAt As Integer = 0
            ''' <summary>
            ''' 0 for a policy that is not Scheduled. Otherwise it is the start of the matching
            ''' schedule window chosen in CalculateResultantSetOfPolicies.
            ''' </summary>
            Public Property PolicyBecameActiveAt As Integer
                Get
                    Return m_PolicyBecameActiveAt
                End Get
                Set(value As Integer)
                    m_PolicyBecameActiveAt = value
                End Set
            End Property

            Public Property PolicyID() As Integer
                Get
                    Return m_PolicyID
                End Get
                Set(ByVal value As Integer)
                    m_PolicyID = value
                End Set
            End Property

            Public Property PolicyPriority() As GroupPriorityType
                Get
                    Return m_PolicyPriority
                End Get
                Set(ByVal value As GroupPriorityType)
                    m_PolicyPriority = value
                End Set
            End Property

            Public Sub New(pPolicyID As Integer, pPolicyPriority As GroupPriorityType, pPolicyBecameActiveAt As Integer)
                m_PolicyID = pPolicyID
                m_PolicyPriority = pPolicyPriority
                m_PolicyBecameActiveAt = pPolicyBecameActiveAt
            End Sub

        End Class


        ''' <summary>
        ''' An inventory request flag together with the PolicyFor text it belongs to.
        ''' </summary>
        Public Class clsPerformInventory
            Private m_PolicyFor As String = ""
            Private m_GenerateInventory As Boolean = False

            Public Property GenerateInventory() As Boolean
                Get
                    Return m_GenerateInventory
                End Get
                Set(ByVal value As Boolean)
                    m_GenerateInventory = value
                End Set
            End Property

            Public Property PolicyFor() As String
                Get
                    Return m_PolicyFor
                End Get
                Set(ByVal value As String)
                    m_PolicyFor = value
                End Set
            End Property

            Public Sub New(ByVal p_GenerateInventory As Boolean, ByVal p_PolicyFor As String)
                m_GenerateInventory = p_GenerateInventory
                m_PolicyFor = p_PolicyFor
            End Sub
            ''' <summary>
            ''' Leaves GenerateInventory False and PolicyFor empty.
            ''' </summary>
            Public Sub New()
            End Sub

        End Class

        ''' <summary>
        ''' Script text together with the PolicyFor text it belongs to. The parameterless
        ''' constructor leaves both empty.
        ''' </summary>
        Public Class clsMimicScript
            Private m_MimicScript As String = ""
            Private m_PolicyFor As String = ""

            Public Property MimicScript() As String
                Get
                    Return m_MimicScript
                End Get
                Set(ByVal value As String)
                    m_MimicScript = value
                End Set
            End Property

            Public Property PolicyFor() As String
                Get
                    Return m_PolicyFor
                End Get
                Set(ByVal value As String)
                    m_PolicyFor = value
                End Set
            End Property

            Public Sub New(ByVal p_MimicScript As String, ByVal p_PolicyFor As String)
                m_MimicScript = p_MimicScript
                m_PolicyFor = p_PolicyFor
            End Sub

            Public Sub New()
            End Sub


        End Class

        ''' <summary>
        ''' A run-file or website action: location, credentials, parameters and PolicyFor, all empty
        ''' strings by default.
        ''' </summary>
        Public Class clsActionRunFile

            Private m_Username As String = ""
            Private m_Password As String = ""
            Private m_Location As String = ""
            Private m_Params As String = ""
            Private m_PolicyFor As String = ""

            Public Property Params() As String
                Get
                    Return m_Params
                End Get
                Set(ByVal value As String)
                    m_Params = value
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

            Public Property PolicyFor() As String
                Get
                    Return m_PolicyFor
                End Get
                Set(ByVal value As String)
                    m_PolicyFor = value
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

            Public Property Location() As String
                Get
                    Return m_Location
                End Get
                Set(ByVal value As String)
                    m_Location = value
                End Set
            End Property

            ''' <summary>
            ''' The argument order is Location, Username, Password, Params, PolicyFor, which differs
            ''' from the order the fields are declared in. Callers must match this order by
            ''' position.
            ''' </summary>
            Public Sub New(ByVal pLocation As String, ByVal pUsername As String, ByVal pPassword As String, ByVal pParams As String, ByVal pPolicyFor As String)
                m_Location = pLocation
                m_Username = pUsername
                m_Password = pPassword
                m_Params = pParams
                m_PolicyFor = pPolicyFor
            End Sub

            Public Sub New()
            End Sub

        End Class

        ''' <summary>
        ''' A flat bag of per-group settings. A new instance has every flag False, every number 0,
        ''' every string empty, every violation action Do_Nothing, and remote viewing and control
        ''' set to Allow.
        ''' </summary>
        Public Class clsGroupSettings

            Private m_HideRunConsoleIcon As Boolean = False
            Private m_HideWorkstationIcon As Boolean = False
            Private m_HideWinlogonApp As Boolean = False
            Private m_LowHDWarning As Boolean = False
            Private m_AlertConsolesWhenUserLogsOn As Boolean = False
            Private m_LockScreenWhenCableOut As Boolean = False
            Private m_ShutdownPCIfIdleFor As Integer = 0 'minutes
            Private m_LogOffPCIfIdleFor As Integer = 0 '0 = disabled, otherwise minutes
            Private m_DenyMultipleUserLogons As Boolean = False
            Private m_NumOfAllowedLogons As Integer = 0
            ''' <summary>
            ''' Three parallel sets of fields, one for each violation severity. Each severity has an
            ''' action, a count, a time and a group ID, so a new severity needs all four fields and
            ''' their properties.
            ''' </summary>
            Private m_PerformActionOnMinorViolation As PerformActionOnViolationType = PerformActionOnViolationType.Do_Nothing
            Private m_PerformActionOnModerateViolation As PerformActionOnViolationType = PerformActionOnViolationType.Do_Nothing
            Private m_PerformActionOnSevereViolation As PerformActionOnViolationType = PerformActionOnViolationType.Do_Nothing

            Private m_PerformActionOnMinorViolationCount As Integer = 0
            Private m_PerformActionOnModerateViolationCount As Integer = 0
            Private m_PerformActionOnSevereViolationCount As Integer = 0

            Private m_PerformActionOnMinorViolationTime As Integer = 0       'in minutes
            Private m_PerformActionOnModerateViolationTime As Integer = 0    'in minutes
            Private m_PerformActionOnSevereViolationTime As Integer = 0      'in minutes

            ''' <summary>
            ''' Group IDs are kept as strings, not numbers.
            ''' </summary>
            Private m_PerformActionOnMinorViolationGroupID As String = ""
            Private m_PerformActionOnModerateViolationGroupID As String = ""
            Private m_PerformActionOnSevereViolationGroupID As String = ""
            Private m_DisableWorkstation As Boolean = False
            Private m_HideDesktopShortcut As Boolean = False
            Private m_NewProxySettings As String = ""
            Private m_AllowConsoleToBypassLowAndMediumGroupBlockingPolicies As Boolean = False
            Private m_OnlyFilterIEWebTraffic As Boolean = False
            Private m_DoNotShowBatteryLevelWarning As Boolean = False
            Private m_HideLayeredWindowsWhenRemoteControlling As Boolean = False
            Private m_DisablePCredit As Boolean = False
            Private m_DenyRemoteViewingAndControl As DenyRemoteControlViewingAndControlType = DenyRemoteControlViewingAndControlType.Allow
            Private m_ShowFloatForm As Boolean = False
            Private m_UseV2Proxy As Boolean = False
            Private m_AlertRouting As String = ""
            Private m_AlertTargetGroup As String = ""
            Private m_ShowAUP As String = ""
            Private m_WatermarkPrintedPages As Boolean = False
            Private m_UseYouIDSSI As Boolean = False

            Public Sub New()

            End Sub

            Public Property UseYouIDSSI() As Boolean
                Get
                    Return m_UseYouIDSSI
                End Get
                Set(ByVal value As Boolean)
                    m_UseYouIDSSI = value
                End Set
            End Property

            Public Property ShowAUP() As String
                Get
                    Return m_ShowAUP
                End Get
                Set(ByVal value As String)
                    m_ShowAUP = value
                End Set
            End Property

            'apply new .pac proxy. old one will be deprecated
            Public Property UseV2Proxy() As Boolean
                Get
                    Return m_UseV2Proxy
                End Get
                Set(ByVal value As Boolean)
                    m_UseV2Proxy = value
                End Set
            End Property

            Public Property ShowFloatForm() As Boolean
                Get
                    Return m_ShowFloatForm
                End Get
                Set(ByVal value As Boolean)
                    m_ShowFloatForm = value
                End Set
            End Property

            Public Property DenyRemoteViewingAndControl As DenyRemoteControlViewingAndControlType
                Get
                    Return m_DenyRemoteViewingAndControl
                End Get
                Set(ByVal value As DenyRemoteControlViewingAndControlType)
                    m_DenyRemoteViewingAndControl = value
                End Set
            End Property

            Public Property DisablePCredit() As Boolean
                Get
                    Return m_DisablePCredit
                End Get
                Set(ByVal value As Boolean)
                    m_DisablePCredit = value
                End Set
            End Property

            Public Property WatermarkPrintedPages() As Boolean
                Get
                    Return m_WatermarkPrintedPages
                End Get
                Set(ByVal value As Boolean)
                    m_WatermarkPrintedPages = value
                End Set
            End Property

            Public Property DoNotShowBatteryLevelWarning() As Boolean
                Get
                    Return m_DoNotShowBatteryLevelWarning
                End Get
                Set(ByVal value As Boolean)
                    m_DoNotShowBatteryLevelWarning = value
                End Set
            End Property

            Public Property HideLayeredWindowsWhenRemoteControlling() As Boolean
                Get
                    Return m_HideLayeredWindowsWhenRemoteControlling
                End Get
                Set(ByVal value As Boolean)
                    m_HideLayeredWindowsWhenRemoteControlling = value
                End Set
            End Property

            Public Property OnlyFilterIEWebTraffic() As Boolean
                Get
                    Return m_OnlyFilterIEWebTraffic
                End Get
                Set(ByVal value As Boolean)
                    m_OnlyFilterIEWebTraffic = value
                End Set
            End Property

            Public Property AllowConsoleToBypassLowAndMediumGroupBlockingPolicies() As Boolean
                Get
                    Return m_AllowConsoleToBypassLowAndMediumGroupBlockingPolicies
                End Get
                Set(ByVal value As Boolean)
                    m_AllowConsoleToBypassLowAndMediumGroupBlockingPolicies = value
                End Set
            End Property
            Public Property NewProxySettings() As String
                Get
                    Return m_NewProxySettings
                End Get
                Set(ByVal value As String)
                    m_NewProxySettings = value
                End Set
            End Property

            Public Property PerformActionOnSevereViolation() As PerformActionOnViolationType
                Get
                    Return m_PerformActionOnSevereViolation
                End Get
                Set(ByVal value As PerformActionOnViolationType)
                    m_PerformActionOnSevereViolation = value
                End Set
            End Property

            Public Property PerformActionOnModerateViolation() As PerformActionOnViolationType
                Get
                    Return m_PerformActionOnModerateViolation
                End Get
                Set(ByVal value As PerformActionOnViolationType)
                    m_PerformActionOnModerateViolation = value
                End Set
            End Property

            Public Property PerformActionOnMinorViolation() As PerformActionOnViolationType
                Get
                    Return m_PerformActionOnMinorViolation
                End Get
                Set(ByVal value As PerformActionOnViolationType)
                    m_PerformActionOnMinorViolation = value
                End Set
            End Property

            Public Property PerformActionOnSevereViolationCount() As Integer
                Get
                    Return m_PerformActionOnSevereViolationCount
                End Get
                Set(ByVal value As Integer)
                    m_PerformActionOnSevereViolationCount = value
                End Set
            End Property

            Public Property PerformActionOnModerateViolationCount() As Integer
                Get
                    Return m_PerformActionOnModerateViolationCount
                End Get
                Set(ByVal value As Integer)
                    m_PerformActionOnModerateViolationCount = value
                End Set
            End Property

            Public Property PerformActionOnMinorViolationCount() As Integer
                Get
                    Return m_PerformActionOnMinorViolationCount
                End Get
                Set(ByVal value As Integer)
                    m_PerformActionOnMinorViolationCount = value
                End Set
            End Property

            Public Property PerformActionOnSevereViolationTime() As Integer
                Get
                    Return m_PerformActionOnSevereViolationTime
                End Get
                Set(ByVal value As Integer)
                    m_PerformActionOnSevereViolationTime = value
                End Set
            End Property

            Public Property PerformActionOnModerateViolationTime() As Integer
                Get
                    Return m_PerformActionOnModerateViolationTime
                End Get
                Set(ByVal value As Integer)
                    m_PerformActionOnModerateViolationTime = value
                End Set
            End Property

            Public Property PerformActionOnMinorViolationTime() As Integer
                Get
                    Return m_PerformActionOnMinorViolationTime
                End Get
                Set(ByVal value As Integer)
                    m_PerformActionOnMinorViolationTime = value
                End Set
            End Property

            Public Property PerformActionOnSevereViolationGroupID() As String
                Get
                    Return m_PerformActionOnSevereViolationGroupID
                End Get
                Set(ByVal value As String)
                    m_PerformActionOnSevereViolationGroupID = value
                End Set
            End Property

            Public Property PerformActionOnModerateViolationGroupID() As String
                Get
                    Return m_PerformActionOnModerateViolationGroupID
                End Get
                Set(ByVal value As String)
                    m_PerformActionOnModerateViolationGroupID = value
                End Set
            End Property

            Public Property PerformActionOnMinorViolationGroupID() As String
                Get
                    Return m_PerformActionOnMinorViolationGroupID
                End Get
                Set(ByVal value As String)
                    m_PerformActionOnMinorViolationGroupID = value
                End Set
            End Property


            Public Property HideRunConsoleIcon() As Boolean
                Get
                    Return m_HideRunConsoleIcon
                End Get
                Set(ByVal value As Boolean)
                    m_HideRunConsoleIcon = value
                End Set
            End Property

            ''' <summary>
            ''' The property name differs from its field, m_DenyMultipleUserLogons; searches by one
            ''' name will not find the other.
            ''' </summary>
            Public Property DenyMultipleLogons() As Boolean
                Get
                    Return m_DenyMultipleUserLogons
                End Get
                Set(ByVal value As Boolean)
                    m_DenyMultipleUserLogons = value
                End Set
            End Property

            ''' <summary>
            ''' Exposes m_NumOfAllowedLogons under a different name.
            ''' </summary>
            Public Property NumberOfConcurrentLoginsAllowed() As Integer
                Get
                    Return m_NumOfAllowedLogons
                End Get
                Set(ByVal value As Integer)
                    m_NumOfAllowedLogons = value
                End Set
            End Property

            Public Property DisableWorkstation() As Boolean
                Get
                    Return m_DisableWorkstation
                End Get
                Set(ByVal value As Boolean)
                    m_DisableWorkstation = value
                End Set
            End Property

            Public Property HideDesktopShortCut() As Boolean
                Get
                    Return m_HideDesktopShortcut
                End Get
                Set(ByVal value As Boolean)
                    m_HideDesktopShortcut = value
                End Set
            End Property


            Public Property HideWorkstationIcon() As Boolean
                Get
                    Return m_HideWorkstationIcon
                End Get
                Set(ByVal value As Boolean)
                    m_HideWorkstationIcon = value
                End Set
            End Property

            Public Property HideWinlogonApp() As Boolean
                Get
                    Return m_HideWinlogonApp
                End Get
                Set(ByVal value As Boolean)
                    m_HideWinlogonApp = value
                End Set
            End Property

            Public Property LowHDWarning() As Boolean
                Get
                    Return m_LowHDWarning
                End Get
                Set(ByVal value As Boolean)
                    m_LowHDWarning = value
                End Set
            End Property

            Public Property AlertConsolesWhenUserLogsOn() As Boolean
                Get
                    Return m_AlertConsolesWhenUserLogsOn
                End Get
                Set(ByVal value As Boolean)
                    m_AlertConsolesWhenUserLogsOn = value
                End Set
            End Property

            Public Property LockScreenWhenCableOut() As Boolean
                Get
                    Return m_LockScreenWhenCableOut
                End Get
                Set(ByVal value As Boolean)
                    m_LockScreenWhenCableOut = value
                End Set
            End Property

            Public Property ShutdownPCIfIdleFor() As Integer
                Get
                    Return m_ShutdownPCIfIdleFor
                End Get
                Set(ByVal value As Integer)
                    m_ShutdownPCIfIdleFor = value
                End Set
            End Property

            Public Property LogOffPCIfIdleFor() As Integer
                Get
                    Return m_LogOffPCIfIdleFor
                End Get
                Set(ByVal value As Integer)
                    m_LogOffPCIfIdleFor = value
                End Set
            End Property
            Public Property AlertRouting() As String
                Get
                    Return m_AlertRouting
                End Get
                Set(ByVal value As String)
                    m_AlertRouting = value
                End Set
            End Property
            Public Property AlertTargetGroup() As String
                Get
                    Return m_AlertTargetGroup
                End Get
                Set(ByVal value As String)
                    m_AlertTargetGroup = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Access flags for a mapped view, declared as UInt32 to match the Win32 constants. They
        ''' combine with Or; for example FileMapRead Or FileMapWrite = &amp;H6.
        ''' </summary>
        Public Enum FileMapAccess As UInt32
            FileMapCopy = &H1
            FileMapWrite = &H2
            FileMapRead = &H4
            FileMapAllAccess = &H1F
            FileMapExecute = &H20
        End Enum

        ''' <summary>
        ''' Page protection values sit in the low bits and section attributes in the high bits, so
        ''' one of each can be combined with Or. For example, PageReadWrite Or SectionCommit =
        ''' &amp;H8000004.
        ''' </summary>
        Enum FileMapProtection As UInt32
            PageReadonly = &H2
            PageReadWrite = &H4
            PageWriteCopy = &H8
            PageExecuteRead = &H20
            PageExecuteReadWrite = &H40
            SectionCommit = &H8000000
            SectionImage = &H1000000
            SectionNoCache = &H10000000
            SectionReserve = &H4000000
        End Enum

        ''' <summary>
        ''' Mirrors the Win32 SECURITY_ATTRIBUTES layout, so the field order must not change.
        ''' nLength must hold the structure's size in bytes, and bInheritHandle is a 32-bit BOOL,
        ''' not a .NET Boolean.
        ''' </summary>
        Structure SECURITY_ATTRIBUTES
            Public nLength As UInteger
            Public lpSecurityDescriptor As IntPtr
            Public bInheritHandle As Integer
        End Structure

        ''' <summary>
        ''' Dim in a class makes these fields Private. Both handles start at IntPtr.Zero, meaning no
        ''' mapping is held. The "Local\" prefix puts a named kernel object in the current session's
        ''' namespace.
        ''' </summary>
        Dim hMMF As IntPtr = IntPtr.Zero
        Dim SharedFile As IntPtr = IntPtr.Zero
        Dim mappedfilename As String = "Local\imperommf"

    End Class

    ''' <summary>
    ''' A value type: copies are made on assignment and when read from a list. Dim members of a
    ''' Structure are Public.
    ''' </summary>
    Structure DisplayMsg
        Dim Msg As String
        Dim PolicyFor As String
    End Structure

End Class
