' Works out which actions and which group settings apply to this machine right now, from the
' policies in the applied lists. CalculateAppliedActionsForResultantSetOfPolicies clears every
' action field and then merges the action items of each listed Action policy. Most on/off actions
' stay on once any active item sets them, while message, script and run-file items are collected
' into lists. CalculateAppliedGroupSettingsForResultantSetOfPolicies keeps one working entry per
' GroupSettingType, lets higher or equal priority policies overwrite it, and lets higher priority
' policies switch off settings they leave out. It then copies the enabled entries into a fresh
' m_GroupSettings. Both methods catch any exception and log it, so a malformed parameter ends the
' run with whatever had been built by then.
Option Compare Text
Option Explicit On
Imports Newtonsoft.Json
Imports System.Management
Imports Microsoft.Win32

Partial Public Class clsApplicationData

    Partial Public Class clsAppliedPolicies

        ''' <summary>
        ''' Rebuilds the action state from m_AppliedActionListPolicies on each call. Every action
        ''' field goes back to its default first, so an action that no longer comes from any active
        ''' item drops out. When p_ResetCompleteVaraibles is True, the five "Complete" flags are
        ''' also cleared. Items are handled in list order, policy by policy and item by item, and
        ''' that order matters for the actions that have no guard. IsSettingEnabledNow decides for
        ''' each item, given the seconds elapsed since its policy became active and the item's
        ''' PerformActionAt and PerformActionUntil values.
        ''' </summary>
        Public Sub CalculateAppliedActionsForResultantSetOfPolicies(p_ResetCompleteVaraibles As Boolean)

            Try

                'NOTE: THE CODE IN THIS ROUTINE MUST MATCH THE CODE IN ANDROIDS ApplyAppliedActions
                '------------------------
                Dim FoundAPolicyWithThisAction_ThatHasNotBeenOverriddenByAnotherPolicy As Boolean = False
                ' The current time is read once, so every policy in this pass is measured against
                ' the same moment.
                Dim CurrentTime As Integer = m_ReferenceToApplicationData.WakeOnLanTimes.TaltetraTimeNow

                Dim l_SecondsTilEnd As Integer = 0
                Dim i As Integer
                ' Chr(255) separates the fields packed into an action's ActionParameters string.
                ' Mimic_Script uses the same character as its line break.
                Dim l_SplitChar As Char = Chr(255)
                Dim x As clsPolicies.clsPolicy
                Dim y As clsPolicies.clsPolicy.clsActionListItem
                Dim tempDisplayMsg As DisplayMsg

                Dim l_IfIdleForXMins() As String
                Dim l_ShutdownComputer_ShutdownImmediately As Boolean
                Dim k As Integer
                Dim l_RunFileType() As String
                Dim pLogonUsernameAnd_pPassword() As String

                Dim l_HibernateComputer_ShutdownImmediately As Boolean
                Dim l As Integer
                Dim l_StandbyComputer_ShutdownImmediately As Boolean
                Dim m As Integer
                Dim l_TurnOffMonitor_ShutdownImmediately As Boolean
                Dim n As Integer

                ' These defaults are the result when no active item asks for anything. The lists
                ' and the inventory object are replaced rather than cleared, so any holder of the
                ' old objects keeps the previous result.
                m_MuteSound = False
                m_DisablePrinting = False
                m_LockScreen = False
                m_DisableInternet = False
                m_ForceGoogleSafeSearch = False
                m_RunFileOrWebsite = New List(Of clsActionRunFile)
                m_ForceYoutubeEduRedirect = False
                m_YoutubeEduID = ""
                m_DisplayMsg = New List(Of DisplayMsg)
                m_ShutdownComputer = False
                m_ShutdownComputer_Immediately = False
                m_ShutdownComputer_IfIdleForXMins = 0
                m_ShutdownComputer_Force = False
                m_ShutdownComputer_AbortIfNamedAppsAreRunning = ""
                m_ShutdownComputer_DoNotAllowUserToCancel = False
                m_ShutdownComputer_OnlyShutdownNonLoggedInMachines = False
                m_TurnOffMonitor = False
                m_TurnOffMonitor_IfIdleForXMins = 0
                m_LogOffUser = False
                m_MimicScript = New List(Of clsMimicScript)
                m_DisableRemovableMedia = False
                m_PerformInventory = New clsPerformInventory
                m_WakeUpComputers = False
                m_WakeOnLanPort = 7
                m_LogOnUsername = ""
                m_LogOnUsernamePassword = ""
                m_HibernateComputer = False
                m_StandbyComputer = False
                m_StandbyComputer_IfIdleForXMins = 0
                m_HibernateComputer_IfIdleForXMins = 0
                m_isUsbManaged = False
                m_isEncryptedUSBOnly = False

                ' The "Complete" flags are kept between calls unless the caller asks for a reset.
                ' A plain recalculation therefore does not make finished work run again.
                If p_ResetCompleteVaraibles Then
                    m_RunFileOrWebsiteComplete = False
                    m_MimicScriptComplete = False
                    m_LogonUserComplete = False
                    m_PerformInventoryComplete = False
                    m_DisplayMessageComplete = False
                End If

                ' Each entry in the applied list pairs a policy ID with the time that policy
                ' became active. The same policy can appear more than once, and each entry is
                ' evaluated on its own.
                For i = 0 To m_AppliedActionListPolicies.Count - 1

                    ' Despite its name, this is the number of seconds since the policy became
                    ' active. For example, a time of 5000 with an activation at 4400 gives 600.
                    l_SecondsTilEnd = CurrentTime - m_AppliedActionListPolicies(i).PolicyBecameActiveAt

                    ' The policy is looked up by its ID. An ID with no matching policy returns
                    ' Nothing and is skipped without error.
                    x = m_ReferenceToApplicationData.m_Policies.GetPolicyDetails("", m_AppliedActionListPolicies(i).PolicyID)

                    If x Is Nothing Then
                        Continue For
                    Else
                        ' Only Action policies are merged here. Setting policies are handled by
                        ' CalculateAppliedGroupSettingsForResultantSetOfPolicies.
                        Select Case x.PolicyType
                            Case PolicyType.Action

                                For Each y In x.ActionsList

                                    Select Case y.ActionType

                                        Case PolicyActionType.Disable_Internet
                                            ' Once an active item sets a flag to True, later items
                                            ' of the same type are not evaluated. The result is
                                            ' therefore an OR across all policies, and no later
                                            ' policy can switch it back off.
                                            If m_DisableInternet = False Then
                                                m_DisableInternet = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Disable_Printing
                                            If m_DisablePrinting = False Then
                                                m_DisablePrinting = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Disable_Removable_Media
                                            If m_DisableRemovableMedia = False Then
                                                m_DisableRemovableMedia = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Force_Google_Safe_Search
                                            If m_ForceGoogleSafeSearch = False Then
                                                m_ForceGoogleSafeSearch = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Youtube_Edu_Redirect
                                            ' The ID is read from any item reached while the flag
                                            ' is still False, whether that item is active or not.
                                            ' The first active item with parameters stops further
                                            ' reads, so its ID is the one kept.
                                            If m_ForceYoutubeEduRedirect = False Then
                                                m_ForceYoutubeEduRedirect = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                                If Not y.ActionParameters Is Nothing Then
                                                    m_YoutubeEduID = y.ActionParameters
                                                End If
                                            End If

                                        Case PolicyActionType.Send_Msg
                                            ' Each active Send_Msg item adds one entry tagged with
                                            ' its policy's name. Two policies sending messages
                                            ' give two entries, and none is dropped as a
                                            ' duplicate.
                                            If IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil) = True Then
                                                tempDisplayMsg.Msg = y.ActionParameters
                                                tempDisplayMsg.PolicyFor = x.PolicyName
                                                m_DisplayMsg.Add(tempDisplayMsg)
                                            End If

                                        Case PolicyActionType.Lock_Screen
                                            If m_LockScreen = False Then
                                                m_LockScreen = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Logoff_User
                                            If m_LogOffUser = False Then
                                                m_LogOffUser = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Mute_Sound
                                            If m_MuteSound = False Then
                                                m_MuteSound = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Perform_Inventory
                                            ' The inventory is credited to the first policy whose
                                            ' item turned it on. Later Perform_Inventory items are
                                            ' not looked at after that.
                                            If m_PerformInventory.GenerateInventory = False Then
                                                m_PerformInventory.GenerateInventory = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                                If m_PerformInventory.GenerateInventory = True Then
                                                    m_PerformInventory.PolicyFor = x.PolicyName
                                                End If
                                            End If

                                        Case PolicyActionType.Enable_USB_Management
                                            If m_isUsbManaged = False Then
                                                m_isUsbManaged = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Encrypted_USB_Drives_Only
                                            If m_isEncryptedUSBOnly = False Then
                                                m_isEncryptedUSBOnly = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            End If

                                        Case PolicyActionType.Shutdown_Computer

                                            ' The parameters are parsed for every
                                            ' Shutdown_Computer item reached while the flag is
                                            ' still False, including items that turn out inactive.
                                            ' The sub-settings therefore come from the first
                                            ' active item. If no item is active, they come from
                                            ' the last item that had parameters.
                                            If m_ShutdownComputer = False Then
                                                m_ShutdownComputer = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)

                                                ' This Continue For moves on to the next action
                                                ' item, because the field loop below has not started
                                                ' yet.
                                                If y.ActionParameters Is Nothing Then
                                                    Continue For
                                                Else
                                                    ' Up to seven fields are read by position:
                                                    ' immediate, idle minutes, force, abort-list switch,
                                                    ' abort-list names, no-cancel and
                                                    ' only-non-logged-in. Missing trailing fields leave
                                                    ' their defaults, and extra fields are ignored. For
                                                    ' example, the fields 0, 15, 1, 0, app.exe, 1, 0
                                                    ' give idle 15, force on, no abort list and cancel
                                                    ' not allowed.
                                                    l_RunFileType = y.ActionParameters.Split(l_SplitChar)

                                                    l_ShutdownComputer_ShutdownImmediately = False

                                                    For k = 0 To l_RunFileType.Length - 1
                                                        Select Case k
                                                            Case 0
                                                                If l_RunFileType(k) = "1" Then
                                                                    m_ShutdownComputer_Immediately = True
                                                                Else
                                                                    m_ShutdownComputer_Immediately = False
                                                                End If
                                                                Continue For
                                                            Case 1
                                                                ' A non-numeric idle value makes CInt throw. Control
                                                                ' then goes to the outer Catch, and the remaining
                                                                ' policies are not processed.
                                                                m_ShutdownComputer_IfIdleForXMins = CInt(l_RunFileType(k))
                                                                Continue For
                                                            Case 2
                                                                If l_RunFileType(k) = "1" Then
                                                                    m_ShutdownComputer_Force = True
                                                                Else
                                                                    m_ShutdownComputer_Force = False
                                                                End If
                                                                Continue For
                                                            Case 3
                                                                If l_RunFileType(k) = "1" Then
                                                                    l_ShutdownComputer_ShutdownImmediately = True
                                                                Else
                                                                    l_ShutdownComputer_ShutdownImmediately = False
                                                                End If
                                                                Continue For
                                                            ' The names in field 4 are kept only when field 3
                                                            ' was "1". With field 3 set to "0", the abort list
                                                            ' stays empty whatever field 4 holds.
                                                            Case 4
                                                                If l_ShutdownComputer_ShutdownImmediately = True Then
                                                                    m_ShutdownComputer_AbortIfNamedAppsAreRunning = l_RunFileType(k)
                                                                End If
                                                                Continue For
                                                            Case 5
                                                                If l_RunFileType(k) = "1" Then
                                                                    m_ShutdownComputer_DoNotAllowUserToCancel = True
                                                                Else
                                                                    m_ShutdownComputer_DoNotAllowUserToCancel = False
                                                                End If
                                                                Continue For
                                                            Case 6
                                                                If l_RunFileType(k) = "1" Then
                                                                    m_ShutdownComputer_OnlyShutdownNonLoggedInMachines = True
                                                                Else
                                                                    m_ShutdownComputer_OnlyShutdownNonLoggedInMachines = False
                                                                End If

                                                        End Select
                                                    Next
                                                End If
                                            End If

                                        Case PolicyActionType.Mimic_Script
                                            ' Each active item adds one script for its policy. The
                                            ' Chr(255) separators are turned into line breaks
                                            ' here. A Nothing parameter string throws here and
                                            ' ends the run in the outer Catch.
                                            If IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil) = True Then
                                                m_MimicScript.Add(New clsMimicScript(y.ActionParameters.Replace(Chr(255), vbCrLf), x.PolicyName))
                                            End If

                                        Case PolicyActionType.Run_File
                                            If IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil) = True Then
                                                ' The first four fields are passed to
                                                ' clsActionRunFile, together with the policy name. A
                                                ' string with fewer than four fields, or a Nothing
                                                ' string, throws and ends the whole calculation.
                                                l_RunFileType = y.ActionParameters.Split(l_SplitChar)
                                                m_RunFileOrWebsite.Add(New clsActionRunFile(l_RunFileType(0), l_RunFileType(1), l_RunFileType(2), l_RunFileType(3), x.PolicyName))
                                            End If

                                        Case PolicyActionType.Wake_On_Lan
                                            ' There is no guard on the earlier value, so the last
                                            ' Wake_On_Lan item decides and a later inactive one
                                            ' turns wake-up off. The port changes only on an
                                            ' active item with a numeric parameter, so it stays at
                                            ' 7 or at an earlier such item's port.
                                            m_WakeUpComputers = IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil)
                                            If m_WakeUpComputers = True AndAlso IsNumeric(y.ActionParameters) Then
                                                m_WakeOnLanPort = CInt(y.ActionParameters)
                                            End If

                                        Case PolicyActionType.Logon_User
                                            ' No guard is used here, so the last Logon_User item
                                            ' in list order decides. A later inactive item clears
                                            ' the username and password that an earlier active
                                            ' item set. The parameters must hold at least a
                                            ' username field and a password field.
                                            If IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil) = True Then
                                                pLogonUsernameAnd_pPassword = y.ActionParameters.Split(l_SplitChar)
                                                m_LogOnUsername = pLogonUsernameAnd_pPassword(0)
                                                m_LogOnUsernamePassword = pLogonUsernameAnd_pPassword(1)
                                            Else
                                                m_LogOnUsername = ""
                                                m_LogOnUsernamePassword = ""
                                            End If

                                        Case PolicyActionType.Hibernate
                                            ' Every active Hibernate item re-parses its
                                            ' parameters, so the idle minutes come from the last
                                            ' active item that has parameters. If field 0 is not
                                            ' "1" and field 1 is missing, an earlier item's idle
                                            ' value is kept.
                                            If IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil) = True Then
                                                m_HibernateComputer = True

                                                If y.ActionParameters Is Nothing Then
                                                    Continue For
                                                Else
                                                    l_IfIdleForXMins = y.ActionParameters.Split(l_SplitChar)

                                                    l_HibernateComputer_ShutdownImmediately = False
                                                    For l = 0 To l_IfIdleForXMins.Length - 1
                                                        Select Case l
                                                            ' Field 0 set to "1" means act at once and forces
                                                            ' idle minutes to 0. Otherwise field 1 is the idle
                                                            ' minutes. For example, fields 0 and 10 give 10, and
                                                            ' fields 1 and 10 give 0.
                                                            Case 0
                                                                If l_IfIdleForXMins(l) = "1" Then
                                                                    l_HibernateComputer_ShutdownImmediately = True
                                                                    m_HibernateComputer_IfIdleForXMins = 0
                                                                End If
                                                                Continue For
                                                            Case 1
                                                                If l_HibernateComputer_ShutdownImmediately = False Then
                                                                    m_HibernateComputer_IfIdleForXMins = CInt(l_IfIdleForXMins(l))
                                                                End If
                                                        End Select
                                                    Next
                                                End If
                                            End If

                                        Case PolicyActionType.Standby
                                            ' Standby follows the same two-field rule as
                                            ' Hibernate: "1" in field 0 means immediate with 0
                                            ' idle minutes, and otherwise field 1 gives the
                                            ' minutes.
                                            If IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil) = True Then
                                                m_StandbyComputer = True

                                                If y.ActionParameters Is Nothing Then
                                                    Continue For
                                                Else
                                                    l_IfIdleForXMins = y.ActionParameters.Split(l_SplitChar)

                                                    l_StandbyComputer_ShutdownImmediately = False
                                                    For m = 0 To l_IfIdleForXMins.Length - 1
                                                        Select Case m
                                                            Case 0
                                                                If l_IfIdleForXMins(m) = "1" Then
                                                                    l_StandbyComputer_ShutdownImmediately = True
                                                                    m_StandbyComputer_IfIdleForXMins = 0
                                                                End If
                                                                Continue For
                                                            Case 1
                                                                If l_StandbyComputer_ShutdownImmediately = False Then
                                                                    m_StandbyComputer_IfIdleForXMins = CInt(l_IfIdleForXMins(m))
                                                                End If
                                                        End Select
                                                    Next
                                                End If
                                            End If

                                        Case PolicyActionType.Turn_Off_Monitor
                                            ' Turn_Off_Monitor follows the same two-field rule,
                                            ' and the last active item with parameters sets the
                                            ' idle minutes.
                                            If IsSettingEnabledNow(l_SecondsTilEnd, y.PerformActionAt, y.PerformActionUntil) = True Then
                                                m_TurnOffMonitor = True

                                                If y.ActionParameters Is Nothing Then
                                                    Continue For
                                                Else
                                                    l_IfIdleForXMins = y.ActionParameters.Split(l_SplitChar)

                                                    l_TurnOffMonitor_ShutdownImmediately = False
                                                    For n = 0 To l_IfIdleForXMins.Length - 1
                                                        Select Case n
                                                            Case 0
                                                                If l_IfIdleForXMins(n) = "1" Then
                                                                    l_TurnOffMonitor_ShutdownImmediately = True
                                                                    m_TurnOffMonitor_IfIdleForXMins = 0
                                                                End If
                                                                Continue For
                                                            Case 1
                                                                If l_TurnOffMonitor_ShutdownImmediately = False Then
                                                                    m_TurnOffMonitor_IfIdleForXMins = CInt(l_IfIdleForXMins(n))
                                                                End If
                                                        End Select
                                                    Next
                                                End If
                                            End If

                                    End Select
                                Next

                        End Select
                    End If

                Next

            Catch ex As Exception
                ' The error is logged and the policies not yet reached are skipped. Fields already
                ' set in this pass keep their values. The nested Try makes sure a failure while
                ' logging cannot escape this method.
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    End If
                Catch ex2 As Exception

                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Merges the Setting policies in m_AppliedSettingsListPolicies into a single
        ''' m_GroupSettings. The working list tempitems holds one entry per GroupSettingType, along
        ''' with its parameters, whether it is enabled, and the priority of the policy that last
        ''' decided it. A policy can override an entry when its priority is greater than or equal to
        ''' the entry's recorded priority. Settings that a policy leaves out are switched off only
        ''' when that policy's priority is strictly higher.
        ''' </summary>
        Public Sub CalculateAppliedGroupSettingsForResultantSetOfPolicies()

            Try

                'NOTE: THE CODE IN THIS ROUTINE MUST MATCH THE CODE IN ANDROIDS ApplyAppliedActions
                '------------------------
                Dim CurrentTime As Integer = m_ReferenceToApplicationData.WakeOnLanTimes.TaltetraTimeNow

                Dim l_SecondsTilEnd As Integer = 0
                Dim l_SplitChar As Char = Chr(167)
                ' This is set to True before each comparison. Only the DenyRemoteViewingAndControl
                ' tie-break can turn it back to False.
                Dim l_SetGroupSettings As Boolean = False
                Dim tempitems As New List(Of clsSettingAndPriority)
                Dim tempItemsInPolicy As List(Of clsSettingAndPriority)
                Dim x As clsPolicies.clsPolicy
                Dim y As clsPolicies.clsPolicy.clsSettingListItem
                Dim i As Integer
                Dim j As Integer
                Dim k As Integer
                Dim l As Integer
                Dim m As Integer
                Dim t As clsSettingAndPriority
                Dim l_PerformActiononMinorViolation() As String
                Dim l_PerformActionOnModerateViolation() As String
                Dim l_PerformActionOnSevereViolation() As String
                Dim l_NumberOfConcurrentLoginsAllowed As Integer

                ' Every setting starts at Low priority. A Low policy can therefore set anything,
                ' but it cannot turn off settings it does not list.
                FillItemsSet(tempitems, GroupPriorityType.Low)

                ' Policies are merged in list order. Between equal priorities, the later policy's
                ' parameters replace the earlier one's, except for the DenyRemoteViewingAndControl
                ' rule below.
                For i = 0 To m_AppliedSettingsListPolicies.Count - 1

                    x = m_ReferenceToApplicationData.m_Policies.GetPolicyDetails("", m_AppliedSettingsListPolicies(i).PolicyID)

                    If x Is Nothing Then
                        Continue For
                    Else
                        If x.PolicyType = PolicyType.Setting Then
                            'this policy is overriding the current policy
                            Dim l_priority As GroupPriorityType = m_AppliedSettingsListPolicies(i).PolicyPriority
                            ' This list starts with every setting at this policy's priority. Each
                            ' setting the policy lists is removed from it below, so afterwards it
                            ' holds only the settings this policy leaves out.
                            tempItemsInPolicy = New List(Of clsSettingAndPriority)
                            FillItemsSet(tempItemsInPolicy, l_priority)

                            For Each y In x.SettingsList
                                ' This finds the single working entry for the setting type. The
                                ' loop stops at the first match.
                                For j = tempitems.Count - 1 To 0 Step -1
                                    If y.SettingType = tempitems.Item(j).GroupSetting Then
                                        ' A greater or equal priority may replace the entry. A
                                        ' lower priority leaves the entry as it is, but the
                                        ' setting still counts as listed by this policy.
                                        If l_priority >= tempitems.Item(j).PriorityOfPolicySettingThis Then
                                            l_SetGroupSettings = True
                                            'if allow or deny, then always use lowest value - so if one policy says allow/40, anohter says deny, and a third policy says allow/20, then only allow/20 is applied
                                            If l_priority = tempitems.Item(j).PriorityOfPolicySettingThis AndAlso Not String.IsNullOrEmpty(tempitems.Item(j).GroupSettingParameters) Then
                                                ' Both values go through CInt, so a non-numeric
                                                ' parameter throws. The method then ends in the
                                                ' Catch before m_GroupSettings is rebuilt, and the
                                                ' previous m_GroupSettings stays in place.
                                                Select Case y.SettingType
                                                    Case GroupSettingType.DenyRemoteViewingAndControl
                                                        If CInt(tempitems.Item(j).GroupSettingParameters) < CInt(y.SettingParamaters) Then
                                                            l_SetGroupSettings = False
                                                        End If
                                                End Select
                                            End If

                                            ' Applying a setting stores its parameters, marks it
                                            ' enabled, and raises the entry to this policy's
                                            ' priority. From then on, only policies of that
                                            ' priority or higher can change it.
                                            If l_SetGroupSettings = True Then
                                                tempitems.Item(j).GroupSettingParameters = y.SettingParamaters
                                                tempitems.Item(j).GroupSettingEnabled = True
                                                tempitems.Item(j).PriorityOfPolicySettingThis = l_priority
                                            End If
                                        End If
                                        ' The setting is removed whether it was applied or not.
                                        ' Because this policy mentions the setting, the switch-off
                                        ' pass below must not disable it.
                                        For k = 0 To tempItemsInPolicy.Count - 1
                                            If tempItemsInPolicy.Item(k).GroupSetting = y.SettingType Then
                                                tempItemsInPolicy.RemoveAt(k)
                                                Exit For
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next
                            Next

                            ' This pass covers the settings this policy does not list. Every entry
                            ' in tempItemsInPolicy carries l_priority.
                            For l = 0 To tempitems.Count - 1
                                For m = 0 To tempItemsInPolicy.Count - 1
                                    If tempitems.Item(l).GroupSetting = tempItemsInPolicy.Item(m).GroupSetting Then
                                        ' The comparison is strict. A policy that leaves a setting
                                        ' out disables it only when the setting was last decided
                                        ' at a lower priority. Afterwards the entry carries the
                                        ' higher priority, so a later lower-priority policy cannot
                                        ' turn it back on.
                                        If tempItemsInPolicy.Item(m).PriorityOfPolicySettingThis > tempitems.Item(l).PriorityOfPolicySettingThis Then
                                            tempitems.Item(l).GroupSettingEnabled = False
                                            tempitems.Item(l).PriorityOfPolicySettingThis = l_priority
                                        End If
                                        Exit For
                                    End If
                                Next
                            Next

                        End If
                    End If

                Next

                ' A new object is built, so settings that are not enabled keep whatever defaults
                ' clsGroupSettings gives them.
                m_GroupSettings = New clsGroupSettings

                ' Only enabled entries are copied across. A setting with parameters turns into a
                ' number, an enum or a raw string, as its case requires.
                For Each t In tempitems
                    If t.GroupSettingEnabled = True Then
                        Select Case t.GroupSetting
                            Case GroupSettingType.AlertConsolesWhenUserLogsOn
                                m_GroupSettings.AlertConsolesWhenUserLogsOn = True
                            Case GroupSettingType.HideWinlogonApp
                                m_GroupSettings.HideWinlogonApp = True
                            Case GroupSettingType.HideWorkstationIcon
                                m_GroupSettings.HideWorkstationIcon = True
                            Case GroupSettingType.LockScreenWhenCableOut
                                m_GroupSettings.LockScreenWhenCableOut = True
                            Case GroupSettingType.LogOffPCIfIdleFor
                                ' CInt throws on a missing or non-numeric value. The outer Catch
                                ' then leaves m_GroupSettings only partly filled.
                                m_GroupSettings.LogOffPCIfIdleFor = CInt(t.GroupSettingParameters)
                            Case GroupSettingType.LowHDWarning
                                m_GroupSettings.LowHDWarning = True
                            Case GroupSettingType.ShutdownPCIfIdleFor
                                m_GroupSettings.ShutdownPCIfIdleFor = CInt(t.GroupSettingParameters)
                            ' A missing or non-integer parameter falls back to allowing one
                            ' concurrent login. For example, "3" allows three logins, and "abc"
                            ' allows one.
                            Case GroupSettingType.DenyMultipleLogons
                                m_GroupSettings.DenyMultipleLogons = True
                                If t.GroupSettingParameters Is Nothing Then
                                    m_GroupSettings.NumberOfConcurrentLoginsAllowed = 1
                                Else
                                    If Integer.TryParse(t.GroupSettingParameters, l_NumberOfConcurrentLoginsAllowed) = False Then
                                        m_GroupSettings.NumberOfConcurrentLoginsAllowed = 1
                                    Else
                                        m_GroupSettings.NumberOfConcurrentLoginsAllowed = l_NumberOfConcurrentLoginsAllowed
                                    End If
                                End If
                            Case GroupSettingType.HideRunConsoleMenuItem
                                m_GroupSettings.HideRunConsoleIcon = True
                            Case GroupSettingType.PerformActionOnMinorViolation
                                ' The parameters are four comma-separated fields: action type,
                                ' count, time and group ID. With fewer than four fields the code
                                ' throws, and the settings after this one are not filled.
                                l_PerformActiononMinorViolation = t.GroupSettingParameters.Split(","c)
                                m_GroupSettings.PerformActionOnMinorViolation = CType(l_PerformActiononMinorViolation(0), PerformActionOnViolationType)
                                m_GroupSettings.PerformActionOnMinorViolationCount = CInt(l_PerformActiononMinorViolation(1))
                                m_GroupSettings.PerformActionOnMinorViolationTime = CInt(l_PerformActiononMinorViolation(2))
                                m_GroupSettings.PerformActionOnMinorViolationGroupID = l_PerformActiononMinorViolation(3)
                            Case GroupSettingType.PerformActionOnModerateViolation
                                l_PerformActionOnModerateViolation = t.GroupSettingParameters.Split(","c)
                                m_GroupSettings.PerformActionOnModerateViolation = CType(l_PerformActionOnModerateViolation(0), PerformActionOnViolationType)
                                m_GroupSettings.PerformActionOnModerateViolationCount = CInt(l_PerformActionOnModerateViolation(1))
                                m_GroupSettings.PerformActionOnModerateViolationTime = CInt(l_PerformActionOnModerateViolation(2))
                                m_GroupSettings.PerformActionOnModerateViolationGroupID = l_PerformActionOnModerateViolation(3)
                            Case GroupSettingType.PerformActionOnSevereViolation
                                l_PerformActionOnSevereViolation = t.GroupSettingParameters.Split(","c)
                                m_GroupSettings.PerformActionOnSevereViolation = CType(l_PerformActionOnSevereViolation(0), PerformActionOnViolationType)
                                m_GroupSettings.PerformActionOnSevereViolationCount = CInt(l_PerformActionOnSevereViolation(1))
                                m_GroupSettings.PerformActionOnSevereViolationTime = CInt(l_PerformActionOnSevereViolation(2))
                                m_GroupSettings.PerformActionOnSevereViolationGroupID = l_PerformActionOnSevereViolation(3)
                            Case GroupSettingType.DisableWorkstation
                                m_GroupSettings.DisableWorkstation = True
                            Case GroupSettingType.HideDesktopShortcut
                                m_GroupSettings.HideDesktopShortCut = True
                            Case GroupSettingType.NewProxySettings
                                m_GroupSettings.NewProxySettings = t.GroupSettingParameters
                            Case GroupSettingType.AllowConsoleToBypassLowAndMediumGroupBlockingPolicies
                                m_GroupSettings.AllowConsoleToBypassLowAndMediumGroupBlockingPolicies = True
                            Case GroupSettingType.OnlyFilterIEWebTraffic
                                m_GroupSettings.OnlyFilterIEWebTraffic = True
                            Case GroupSettingType.DisablePCredit
                                m_GroupSettings.DisablePCredit = True
                            Case GroupSettingType.WatermarkEachPrintedPage
                                m_GroupSettings.WatermarkPrintedPages = True
                            Case GroupSettingType.HideLayeredWindowsWhenRemoteControlling
                                m_GroupSettings.HideLayeredWindowsWhenRemoteControlling = True
                            Case GroupSettingType.DoNotShowBatteryLevelWarning
                                m_GroupSettings.DoNotShowBatteryLevelWarning = True
                            Case GroupSettingType.DenyRemoteViewingAndControl
                                ' The string is converted to the enum. A value that cannot be
                                ' converted falls back to Allow instead of ending the run.
                                Try
                                    m_GroupSettings.DenyRemoteViewingAndControl = CType(t.GroupSettingParameters, DenyRemoteControlViewingAndControlType)
                                Catch ex As Exception
                                    m_GroupSettings.DenyRemoteViewingAndControl = DenyRemoteControlViewingAndControlType.Allow
                                End Try
                            Case GroupSettingType.ShowFloatForm
                                m_GroupSettings.ShowFloatForm = True
                            Case GroupSettingType.UseV2Proxy
                                m_GroupSettings.UseV2Proxy = True
                            Case GroupSettingType.UseYouSYTELIO
                                m_GroupSettings.UseYouIDSSI = True
                            Case GroupSettingType.ShowAUP
                                ' The parameter string is stored unchanged, and a Nothing value
                                ' stays Nothing.
                                m_GroupSettings.ShowAUP = t.GroupSettingParameters
                        End Select
                    End If
                Next

            Catch ex As Exception
                ' The error is logged and nothing else is done. m_GroupSettings is left as it was,
                ' or partly rebuilt if the failure came after it was replaced.
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    End If
                Catch ex2 As Exception

                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Sets the priority of the first entry in pList whose setting type matches. If no entry
        ''' matches, the list is left unchanged.
        ''' </summary>
        Private Sub SetPriorityForItem(ByRef pList As List(Of clsSettingAndPriority), pGroupSettingType As GroupSettingType, pPriority As GroupPriorityType)
            Dim t As clsSettingAndPriority
            For Each t In pList
                If t.GroupSetting = pGroupSettingType Then
                    t.PriorityOfPolicySettingThis = pPriority
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes the first entry in pList for the given setting type.
        ''' </summary>
        Private Sub RemoveFromItemSet(ByRef pList As List(Of clsSettingAndPriority), pGroupSettingType As GroupSettingType)
            Dim t As clsSettingAndPriority
            For Each t In pList
                If t.GroupSetting = pGroupSettingType Then
                    ' The loop exits immediately after Remove. Moving the enumerator on over a
                    ' list that has just changed would throw InvalidOperationException.
                    pList.Remove(t)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns True only when the entry for the type was last decided at a priority greater
        ''' than or equal to pPriorty. It returns False when that priority is lower, or when the
        ''' type is not in the list.
        ''' </summary>
        Private Function OkToSetItem(ByRef pList As List(Of clsSettingAndPriority), pGroupSettingType As GroupSettingType, pPriorty As GroupPriorityType) As Boolean
            Dim t As clsSettingAndPriority
            For Each t In pList
                If t.GroupSetting = pGroupSettingType Then
                    If t.PriorityOfPolicySettingThis >= pPriorty Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Because pList is passed ByRef, the caller's variable is replaced with a new list,
        ''' whatever it held before. The new list has one entry for each value that Enum.GetValues
        ''' returns for GroupSettingType, all at pPriorty.
        ''' </summary>
        Private Sub FillItemsSet(ByRef pList As List(Of clsSettingAndPriority), pPriorty As GroupPriorityType)
            pList = New List(Of clsSettingAndPriority)
            For Each i As GroupSettingType In [Enum].GetValues(GetType(GroupSettingType))
                pList.Add(New clsSettingAndPriority(i, pPriorty))
            Next
        End Sub

    End Class

End Class
