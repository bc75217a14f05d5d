' Merges one console access-right record into another so the first grants everything that either
' of them grants. MergeTheseAccessRights changes pAccessRight1 in place and reads pAccessRight2.
' It ORs the yes/no rights and raises each graded right to the higher of the two values. It then
' merges the group entries and policy entries by case-insensitive name, raising matching entries
' and appending copies of the rest. On success it returns True. Any exception is logged through
' m_ReferenceToApplicationData when that is set, and the function returns False, with no rollback
' of changes already made.
Option Compare Text

Imports Microsoft.Win32
Imports System.Security
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Partial Public Class clsApplicationData

#Region "Settings read/write"
    Partial Public Class clsTaltetraSettings

        Partial Public Class clsConsoleAccessRights


            ''' <summary>
            ''' Widens pAccessRight1 with pAccessRight2 and never narrows it, so merging several
            ''' records one after another gives the union of their rights. If either argument is
            ''' Nothing, the first member access throws, the Catch handles it, and the result is
            ''' False.
            ''' </summary>
            Private Function MergeTheseAccessRights(ByVal pAccessRight1 As clsConsoleAccessRights.clsAccessRight2, _
                                                            ByVal pAccessRight2 As clsConsoleAccessRights.clsAccessRight2) As Boolean
                Try

                    Dim i As Integer
                    Dim j As Integer
                    ' This one flag serves both the group loop and the policy loop. It is reset
                    ' for each source entry before that entry's search.
                    Dim bGroupFound As Boolean

                    bGroupFound = False

                    ' A ComputerName entity always turns PasswordNeeded on. Any other entity type
                    ' turns it on only when the source record demands the console password.
                    ' Nothing here ever sets it back to False, so once it is True it stays True
                    ' through later merges.
                    If pAccessRight2.EntityType = EntityType.ComputerName Then
                        pAccessRight1.PasswordNeeded = True
                    Else
                        If pAccessRight2.MustEnterTaltetraPasswordToAccessConsole Then
                            pAccessRight1.PasswordNeeded = True
                        End If
                    End If

                    ' Each yes/no right is merged with Or, so a False in the source never removes
                    ' a right the target already has. For example, ViewThumbnails False in the
                    ' target and True in the source ends as True.
                    pAccessRight1.ViewThumbnails = pAccessRight1.ViewThumbnails Or pAccessRight2.ViewThumbnails
                    pAccessRight1.ViewRoomLayout = pAccessRight1.ViewRoomLayout Or pAccessRight2.ViewRoomLayout
                    pAccessRight1.CanLockGroup = pAccessRight1.CanLockGroup Or pAccessRight2.CanLockGroup
                    pAccessRight1.CanLockInternet = pAccessRight1.CanLockInternet Or pAccessRight2.CanLockInternet
                    pAccessRight1.CanDisablePrinting = pAccessRight1.CanDisablePrinting Or pAccessRight2.CanDisablePrinting
                    pAccessRight1.CanMuteSound = pAccessRight1.CanMuteSound Or pAccessRight2.CanMuteSound
                    pAccessRight1.CanDisableUSB = pAccessRight1.CanDisableUSB Or pAccessRight2.CanDisableUSB
                    pAccessRight1.CanLockUser = pAccessRight1.CanLockUser Or pAccessRight2.CanLockUser
                    pAccessRight1.CanBroadcast = pAccessRight1.CanBroadcast Or pAccessRight2.CanBroadcast
                    pAccessRight1.CanScreenshot = pAccessRight1.CanScreenshot Or pAccessRight2.CanScreenshot
                    pAccessRight1.CanRecordScreen = pAccessRight1.CanRecordScreen Or pAccessRight2.CanRecordScreen
                    pAccessRight1.CanSendMessage = pAccessRight1.CanSendMessage Or pAccessRight2.CanSendMessage
                    pAccessRight1.CanCreateForum = pAccessRight1.CanCreateForum Or pAccessRight2.CanCreateForum
                    ' CanUseExam is compared with "<", so it is an ordered level, not a flag. The
                    ' larger value wins: a target of 1 and a source of 2 leave 2, and a target of
                    ' 2 and a source of 1 leave 2.
                    If (pAccessRight1.CanUseExam < pAccessRight2.CanUseExam) Then
                        pAccessRight1.CanUseExam = pAccessRight2.CanUseExam
                    End If
                    pAccessRight1.CanQuickQuestion = pAccessRight1.CanQuickQuestion Or pAccessRight2.CanQuickQuestion
                    pAccessRight1.CanSendFiles = pAccessRight1.CanSendFiles Or pAccessRight2.CanSendFiles
                    pAccessRight1.CanRunAsOnSendFile = pAccessRight1.CanRunAsOnSendFile Or pAccessRight2.CanRunAsOnSendFile
                    pAccessRight1.CanCollectFiles = pAccessRight1.CanCollectFiles Or pAccessRight2.CanCollectFiles
                    pAccessRight1.CanRunWebandFile = pAccessRight1.CanRunWebandFile Or pAccessRight2.CanRunWebandFile
                    pAccessRight1.CanRunAsOnRunWebandFile = pAccessRight1.CanRunAsOnRunWebandFile Or pAccessRight2.CanRunAsOnRunWebandFile
                    pAccessRight1.CanAssignTask = pAccessRight1.CanAssignTask Or pAccessRight2.CanAssignTask
                    pAccessRight1.CanLogOniOS = pAccessRight1.CanLogOniOS Or pAccessRight2.CanLogOniOS
                    pAccessRight1.CanLogOffiOS = pAccessRight1.CanLogOffiOS Or pAccessRight2.CanLogOffiOS
                    pAccessRight1.CanPowerOn = pAccessRight1.CanPowerOn Or pAccessRight2.CanPowerOn
                    pAccessRight1.CanPowerOff = pAccessRight1.CanPowerOff Or pAccessRight2.CanPowerOff
                    pAccessRight1.CanRestart = pAccessRight1.CanRestart Or pAccessRight2.CanRestart
                    pAccessRight1.CanLogOn = pAccessRight1.CanLogOn Or pAccessRight2.CanLogOn
                    pAccessRight1.CanLogOff = pAccessRight1.CanLogOff Or pAccessRight2.CanLogOff
                    pAccessRight1.CanStandby = pAccessRight1.CanStandby Or pAccessRight2.CanStandby
                    pAccessRight1.CanHibernate = pAccessRight1.CanHibernate Or pAccessRight2.CanHibernate
                    pAccessRight1.CanLockStation = pAccessRight1.CanLockStation Or pAccessRight2.CanLockStation
                    pAccessRight1.CanUnlockStation = pAccessRight1.CanUnlockStation Or pAccessRight2.CanUnlockStation
                    pAccessRight1.CanUseBlockList = pAccessRight1.CanUseBlockList Or pAccessRight2.CanUseBlockList
                    pAccessRight1.CanUseAllowList = pAccessRight1.CanUseAllowList Or pAccessRight2.CanUseAllowList
                    pAccessRight1.CanUseKeywordList = pAccessRight1.CanUseKeywordList Or pAccessRight2.CanUseKeywordList
                    ' Same higher-value-wins rule as the exam level, applied here to advanced
                    ' policies and, just below, to the log viewer.
                    If (pAccessRight1.CanUseAdvancedPolicies < pAccessRight2.CanUseAdvancedPolicies) Then
                        pAccessRight1.CanUseAdvancedPolicies = pAccessRight2.CanUseAdvancedPolicies
                    End If
                    If (pAccessRight1.CanUseLogViewer < pAccessRight2.CanUseLogViewer) Then
                        pAccessRight1.CanUseLogViewer = pAccessRight2.CanUseLogViewer
                    End If
                    pAccessRight1.AllowedToAddGroups = pAccessRight1.AllowedToAddGroups Or pAccessRight2.AllowedToAddGroups
                    pAccessRight1.CanDisableADAccounts = pAccessRight1.CanDisableADAccounts Or pAccessRight2.CanDisableADAccounts
                    pAccessRight1.CanEnableAdAccounts = pAccessRight1.CanEnableAdAccounts Or pAccessRight2.CanEnableAdAccounts
                    pAccessRight1.CanChangePasswords = pAccessRight1.CanChangePasswords Or pAccessRight2.CanChangePasswords
                    pAccessRight1.CanAccessRemoteTaskManager = pAccessRight1.CanAccessRemoteTaskManager Or pAccessRight2.CanAccessRemoteTaskManager
                    pAccessRight1.CanUseRemoteCommandPrompt = pAccessRight1.CanUseRemoteCommandPrompt Or pAccessRight2.CanUseRemoteCommandPrompt
                    pAccessRight1.CanRemoteFileSearch = pAccessRight1.CanRemoteFileSearch Or pAccessRight2.CanRemoteFileSearch
                    pAccessRight1.CanRemoteMimicScript = pAccessRight1.CanRemoteMimicScript Or pAccessRight2.CanRemoteMimicScript
                    pAccessRight1.CanAccessInventoryViewer = pAccessRight1.CanAccessInventoryViewer Or pAccessRight2.CanAccessInventoryViewer
                    pAccessRight1.EventViewer = pAccessRight1.EventViewer Or pAccessRight2.EventViewer
                    pAccessRight1.CanAdminYouID = pAccessRight1.CanAdminYouID Or pAccessRight2.CanAdminYouID
                    pAccessRight1.CanDeployMsi = pAccessRight1.CanDeployMsi Or pAccessRight2.CanDeployMsi
                    pAccessRight1.CanAdminSoftwareLicencing = pAccessRight1.CanAdminSoftwareLicencing Or pAccessRight2.CanAdminSoftwareLicencing
                    pAccessRight1.CanAccessResourceGraphs = pAccessRight1.CanAccessResourceGraphs Or pAccessRight2.CanAccessResourceGraphs
                    pAccessRight1.CanAdminPowerManagement = pAccessRight1.CanAdminPowerManagement Or pAccessRight2.CanAdminPowerManagement
                    pAccessRight1.CanAdminUsbTracking = pAccessRight1.CanAdminUsbTracking Or pAccessRight2.CanAdminUsbTracking
                    ' Print management is also a graded level rather than a flag, so it takes the
                    ' maximum instead of an Or.
                    If (pAccessRight1.CanAdminPrintManagement < pAccessRight2.CanAdminPrintManagement) Then
                        pAccessRight1.CanAdminPrintManagement = pAccessRight2.CanAdminPrintManagement
                    End If
                    pAccessRight1.ShowGeneralWorkstationAlerts = pAccessRight1.ShowGeneralWorkstationAlerts Or pAccessRight2.ShowGeneralWorkstationAlerts
                    pAccessRight1.ShowRequestAssistanceAlerts = pAccessRight1.ShowRequestAssistanceAlerts Or pAccessRight2.ShowRequestAssistanceAlerts
                    pAccessRight1.AdminRequestAssistance = pAccessRight1.AdminRequestAssistance Or pAccessRight2.AdminRequestAssistance
                    pAccessRight1.ShowViolationAlerts = pAccessRight1.ShowViolationAlerts Or pAccessRight2.ShowViolationAlerts
                    pAccessRight1.ShowViolationsInConsole = pAccessRight1.ShowViolationsInConsole Or pAccessRight2.ShowViolationsInConsole
                    pAccessRight1.ShowAlertsInConsole = pAccessRight1.ShowAlertsInConsole Or pAccessRight2.ShowAlertsInConsole

                    ' Personal-group access is graded as well. The target takes the source's value
                    ' only when the source's value is strictly greater.
                    If (pAccessRight1.AllowedToAccessPersonalGroup < pAccessRight2.AllowedToAccessPersonalGroup) Then
                        pAccessRight1.AllowedToAccessPersonalGroup = pAccessRight2.AllowedToAccessPersonalGroup
                    End If
                    pAccessRight1.CanViewWorkstations = pAccessRight1.CanViewWorkstations Or pAccessRight2.CanViewWorkstations
                    pAccessRight1.CanViewConsoles = pAccessRight1.CanViewConsoles Or pAccessRight2.CanViewConsoles
                    pAccessRight1.AllowedToControl = pAccessRight1.AllowedToControl Or pAccessRight2.AllowedToControl
                    pAccessRight1.CanTalkAndListen = pAccessRight1.CanTalkAndListen Or pAccessRight2.CanTalkAndListen
                    ' These two are merged with Or like the grants. If either record asks for
                    ' remote-view confirmation, or for the bypass, the merged record has it too.
                    pAccessRight1.BypassRemoteControlSecurity = pAccessRight1.BypassRemoteControlSecurity Or pAccessRight2.BypassRemoteControlSecurity
                    pAccessRight1.ConfirmOnRemoteView = pAccessRight1.ConfirmOnRemoteView Or pAccessRight2.ConfirmOnRemoteView
                    ' The PasswordNeeded decision above reads the source's value of this setting.
                    ' Merging it here afterwards does not change that decision.
                    pAccessRight1.MustEnterTaltetraPasswordToAccessConsole = pAccessRight1.MustEnterTaltetraPasswordToAccessConsole Or pAccessRight2.MustEnterTaltetraPasswordToAccessConsole
                    pAccessRight1.BasicConsole = pAccessRight1.BasicConsole Or pAccessRight2.BasicConsole
                    ' The favourites level follows the same maximum rule as the other graded
                    ' rights.
                    If (pAccessRight1.FavouritesAccessLevel < pAccessRight2.FavouritesAccessLevel) Then
                        pAccessRight1.FavouritesAccessLevel = pAccessRight2.FavouritesAccessLevel
                    End If

                    'Merge, if possible, the GroupsConsoleCanAccess
                    If (Not pAccessRight2.GroupsConsoleCanAccess Is Nothing) Then
                        ' Every source group is compared with every target group, so the work
                        ' grows with the product of the two counts. The inner loop's upper bound
                        ' is taken again each time that loop starts. Entries appended for earlier
                        ' source items are therefore searched as well.
                        For i = 0 To pAccessRight2.GroupsConsoleCanAccess.Count - 1
                            bGroupFound = False
                            If (Not pAccessRight1.GroupsConsoleCanAccess Is Nothing) Then
                                For j = 0 To pAccessRight1.GroupsConsoleCanAccess.Count - 1
                                    ' Names are matched ignoring case, so "Lab1" and "LAB1" count
                                    ' as the same group and are merged rather than both kept.
                                    If (String.Compare(pAccessRight2.GroupsConsoleCanAccess.Item(i).GroupName, pAccessRight1.GroupsConsoleCanAccess.Item(j).GroupName, True) = 0) Then
                                        ' An entry's access type is only ever raised. A source
                                        ' entry with a lower or equal type leaves both the type
                                        ' and the extended rights of the target entry untouched.
                                        If (pAccessRight1.GroupsConsoleCanAccess.Item(j).AccessType < pAccessRight2.GroupsConsoleCanAccess.Item(i).AccessType) Then
                                            pAccessRight1.GroupsConsoleCanAccess.Item(j).AccessType = pAccessRight2.GroupsConsoleCanAccess.Item(i).AccessType
                                            ' Extended rights are copied only when the raised type
                                            ' is ModifyAccess, and they replace the target's whole
                                            ' set. If the source entry has no extended rights
                                            ' object at that point, Clone throws and the merge
                                            ' ends with False.
                                            If (pAccessRight1.GroupsConsoleCanAccess.Item(j).AccessType = AccessType.ModifyAccess) Then
                                                pAccessRight1.GroupsConsoleCanAccess.Item(j).ExtendedAccessRights = pAccessRight2.GroupsConsoleCanAccess.Item(i).ExtendedAccessRights.Clone
                                            End If
                                        End If
                                        ' There is no early exit from the search. If the target
                                        ' holds several entries with the same name, each of them
                                        ' is raised.
                                        bGroupFound = True
                                    End If
                                Next
                            End If

                            ' A source group with no match in the target is appended. If the
                            ' source list contains the same name twice, the second occurrence
                            ' finds the entry added for the first and is merged into it instead of
                            ' being added again.
                            If (Not bGroupFound) Then
                                Dim tmpGroupsAccess As New clsConsoleAccessRights.clsGroupsAccess
                                ' The object created by New on the declaration is replaced at once
                                ' by the clone of the source entry.
                                tmpGroupsAccess = pAccessRight2.GroupsConsoleCanAccess.Item(i).Clone
                                tmpGroupsAccess.ExtendedAccessRights = Nothing
                                tmpGroupsAccess.ExtendedAccessRights = New clsConsoleAccessRights.clsGroupsAccess.clsExtendedGroupAccessRights
                                ' The appended entry ends up holding this separate clone of the
                                ' source's extended rights. The two assignments just above are
                                ' overwritten by it.
                                tmpGroupsAccess.ExtendedAccessRights = pAccessRight2.GroupsConsoleCanAccess.Item(i).ExtendedAccessRights.Clone
                                ' The new entry is handed to the target's own AddGroupAccess, so
                                ' any handling that method gives to its list applies here too.
                                pAccessRight1.AddGroupAccess(tmpGroupsAccess)
                                tmpGroupsAccess = Nothing
                            End If
                        Next
                    End If

                    'Merge, if possible, the PoliciesConsoleCanAccess
                    If (Not pAccessRight2.PoliciesConsoleCanAccess Is Nothing) Then
                        ' Policies are merged by the same rules as groups, keyed on PolicyName and
                        ' again matched ignoring case.
                        For i = 0 To pAccessRight2.PoliciesConsoleCanAccess.Count - 1
                            bGroupFound = False
                            If (Not pAccessRight1.PoliciesConsoleCanAccess Is Nothing) Then
                                For j = 0 To pAccessRight1.PoliciesConsoleCanAccess.Count - 1
                                    If (String.Compare(pAccessRight2.PoliciesConsoleCanAccess.Item(i).PolicyName, pAccessRight1.PoliciesConsoleCanAccess.Item(j).PolicyName, True) = 0) Then
                                        ' As with groups, a policy's access type is only raised.
                                        ' Extended rights are copied from the source only when the
                                        ' raised type is ModifyAccess.
                                        If (pAccessRight1.PoliciesConsoleCanAccess.Item(j).AccessType < pAccessRight2.PoliciesConsoleCanAccess.Item(i).AccessType) Then
                                            pAccessRight1.PoliciesConsoleCanAccess.Item(j).AccessType = pAccessRight2.PoliciesConsoleCanAccess.Item(i).AccessType
                                            If (pAccessRight1.PoliciesConsoleCanAccess.Item(j).AccessType = AccessType.ModifyAccess) Then
                                                pAccessRight1.PoliciesConsoleCanAccess.Item(j).ExtendedAccessRights = pAccessRight2.PoliciesConsoleCanAccess.Item(i).ExtendedAccessRights.Clone
                                            End If
                                        End If
                                        ' The shared flag is reused here. A policy with no
                                        ' matching name falls through to the append below.
                                        bGroupFound = True
                                    End If
                                Next
                            End If

                            ' An unmatched policy is appended as a clone with its own cloned
                            ' extended rights. As with groups, a missing extended-rights object on
                            ' the source makes Clone throw, and the function returns False.
                            If (Not bGroupFound) Then
                                Dim tmpPolicyAccess As New clsConsoleAccessRights.clsPolicyAccess
                                tmpPolicyAccess = pAccessRight2.PoliciesConsoleCanAccess.Item(i).Clone
                                tmpPolicyAccess.ExtendedAccessRights = Nothing
                                tmpPolicyAccess.ExtendedAccessRights = New clsConsoleAccessRights.clsPolicyAccess.clsExtendedAccessRights
                                tmpPolicyAccess.ExtendedAccessRights = pAccessRight2.PoliciesConsoleCanAccess.Item(i).ExtendedAccessRights.Clone
                                pAccessRight1.AddPolicyAccess(tmpPolicyAccess)
                                tmpPolicyAccess = Nothing
                            End If
                        Next
                    End If

                    ' True is reached only after the flags, groups and policies have all been
                    ' merged without an exception.
                    Return True

                Catch ex As Exception
                    ' The inner Try stops a failure inside the logger from escaping this function.
                    ' Such a failure is dropped, and the caller still gets False.
                    Try
                        ' With no application-data reference set, the exception is swallowed
                        ' without any log entry.
                        If (Not m_ReferenceToApplicationData Is Nothing) Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exc As Exception

                    End Try

                End Try
                ' False means the merge stopped part-way. Because every change is written straight
                ' into pAccessRight1, that record may already hold some merged flags or entries.
                Return False
            End Function


        End Class
    End Class

#End Region

End Class
