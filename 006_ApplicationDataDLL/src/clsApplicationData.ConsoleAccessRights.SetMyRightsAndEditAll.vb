' Works out the console access rights that apply to the current computer, user and Active
' Directory groups, and keeps every stored access-right entry in step when a group or policy is
' added, renamed or removed. SetMyAccessRights reads the shared list m_ConsoleAccessRightsList2
' and merges every matching entry into one object. It stores that object in
' m_myAppliedConsoleAccessRights, then grants modify access to each personal group and its five
' per-group lists. The bulk add, remove and rename functions walk the same list and pass each
' change to the entry's own method. Every function catches its own exceptions, logs them through
' m_ReferenceToApplicationData's debug log when that reference is set, and reports failure by
' returning Nothing or False. Option Compare Text makes the =, <> and Like comparisons below
' case-insensitive.
Option Compare Text

Partial Public Class clsApplicationData

#Region "Declarations"

#Region "Declarations - Enums"

#End Region

#End Region

#Region "Properties"


#End Region

#Region "Functions / Subroutines"

    Partial Public Class clsTaltetraSettings

        Partial Public Class clsConsoleAccessRights

#Region "Functions / Subroutines - Access Rights"

            ''' <summary>
            ''' Returns the stored entry at the index that FindAccessRightInList reports for this
            ''' name with EntityType.Username; any negative result means no match and gives Nothing.
            ''' </summary>
            Public Function GetAccessRightForEntity(ByVal pEntityName As String) As clsConsoleAccessRights.clsAccessRight2
                Try

                    Dim lIndex As Integer = FindAccessRightInList(pEntityName, EntityType.Username, False)
                    If lIndex > -1 Then
                        Return m_ConsoleAccessRightsList2.Item(lIndex)
                    Else
                        Return Nothing
                    End If

                Catch ex As Exception
                    ' Logging is wrapped in its own Try so that a failure while logging cannot
                    ' escape; the function then falls through and returns Nothing.
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try

                Return Nothing
            End Function

            ''' <summary>
            ''' Returns the entry at a position in the list. An index at or past Count gives
            ''' Nothing, and any exception raised by the lookup, including one from a missing list,
            ''' is logged and also gives Nothing.
            ''' </summary>
            Public Function GetAccessRightForEntity(ByVal pEntityIndex As Integer) As clsConsoleAccessRights.clsAccessRight2
                Try
                    If m_ConsoleAccessRightsList2.Count > pEntityIndex Then
                        Return m_ConsoleAccessRightsList2.Item(pEntityIndex)
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try

                Return Nothing
            End Function

            ''' <summary>
            ''' Builds the effective rights for the given computer, user and group names and stores
            ''' them in m_myAppliedConsoleAccessRights. Returns True when that finishes and False
            ''' when an exception was caught. lDebug records how far the work got, so the log entry
            ''' shows the stage at which it failed.
            ''' </summary>
            Public Function SetMyAccessRights(ByVal pComputerName As String, ByVal pUsername As String, ByVal pADGroupsImIn As String()) As Boolean
                Dim lDebug As Integer = 0
                Try
                    ' The working object that every matching entry is merged into.
                    Dim lAccessRight2 As New clsAccessRight2(m_ReferenceToApplicationData, True)

                    ' The applied rights are replaced with a fresh object before any other work.
                    ' If an exception occurs before the merged result is assigned, callers see
                    ' this default object rather than rights left over from an earlier call.
                    m_myAppliedConsoleAccessRights = New clsAccessRight2(m_ReferenceToApplicationData, True)

                    lDebug = 1
                    ' When everyone has full access, the stored entries are not consulted at all.
                    ' A new object gets console access and full access, with remote control
                    ' security bypass left off. The function then returns at once, without adding
                    ' the personal group rights below.
                    If mEveryonHasFullAccess = True Then
                        lAccessRight2 = Nothing
                        lAccessRight2 = New clsAccessRight2(m_ReferenceToApplicationData, False)
                        lAccessRight2.CanAccessTaltetraConsole = True
                        lAccessRight2.FullAccess = True
                        lAccessRight2.BypassRemoteControlSecurity = False

                        m_myAppliedConsoleAccessRights = lAccessRight2
                        lAccessRight2 = Nothing

                        Return True
                    End If

                    ' Outside that mode the merge starts with console access and full access
                    ' switched off, so only matching entries can grant them.
                    lAccessRight2.CanAccessTaltetraConsole = False
                    lAccessRight2.FullAccess = False
                    lDebug = 2
                    If m_ConsoleAccessRightsList2 IsNot Nothing Then

                        ' Each entry is checked against the caller by its entity type, and every
                        ' match is merged into lAccessRight2 through MergeTheseAccessRights, so
                        ' rights from several entries add up. EntityName is used as a Like
                        ' pattern, so wildcards such as * and ? in a stored name match many
                        ' callers; for example, a computer entry named PC-* matches PC-042.
                        For i As Integer = 0 To m_ConsoleAccessRightsList2.Count - 1
                            Select Case m_ConsoleAccessRightsList2.Item(i).EntityType
                                Case EntityType.ActiveDirectoryGroup
                                    ' A null group array skips AD group entries only; empty group
                                    ' names inside the array are ignored.
                                    If pADGroupsImIn Is Nothing Then Continue For
                                    ' The entry is merged once for every group in the array that
                                    ' matches it. An entry named SALES* is therefore merged twice
                                    ' for a user who is in both SALES-EU and SALES-US.
                                    For f As Integer = 0 To UBound(pADGroupsImIn)
                                        If pADGroupsImIn(f) <> "" Then
                                            ' Both sides are upper-cased before the Like test;
                                            ' under Option Compare Text the test is
                                            ' case-insensitive either way.
                                            If pADGroupsImIn(f).ToUpper Like m_ConsoleAccessRightsList2.Item(i).EntityName.ToUpper Then
                                                MergeTheseAccessRights(lAccessRight2, m_ConsoleAccessRightsList2.Item(i))
                                            End If
                                        End If
                                    Next
                                Case EntityType.ComputerName
                                    ' pComputerName and pUsername are used without a null check. A
                                    ' Nothing value raises an exception that is logged with stage
                                    ' 2 and makes the function return False.
                                    If pComputerName.ToUpper Like m_ConsoleAccessRightsList2.Item(i).EntityName.ToUpper Then
                                        MergeTheseAccessRights(lAccessRight2, m_ConsoleAccessRightsList2.Item(i))
                                    End If
                                Case EntityType.Username
                                    If pUsername.ToUpper Like m_ConsoleAccessRightsList2.Item(i).EntityName.ToUpper Then
                                        MergeTheseAccessRights(lAccessRight2, m_ConsoleAccessRightsList2.Item(i))
                                    End If
                            End Select
                        Next

                        ' The merged result becomes the applied rights before the steps below edit
                        ' it in place.
                        m_myAppliedConsoleAccessRights = lAccessRight2
                        lAccessRight2 = Nothing
                        lDebug = 3
                        ' Console access is switched on when at least one group in the merged
                        ' rights has an access type other than NoAccess, even if no entry granted
                        ' CanAccessTaltetraConsole directly. Nothing here switches it off, so a
                        ' grant from the merge stays.
                        If m_myAppliedConsoleAccessRights.GroupsConsoleCanAccess IsNot Nothing Then
                            For i As Integer = 0 To m_myAppliedConsoleAccessRights.GroupsConsoleCanAccess.Count - 1
                                If m_myAppliedConsoleAccessRights.GroupsConsoleCanAccess.Item(i).AccessType <> AccessType.NoAccess Then
                                    m_myAppliedConsoleAccessRights.CanAccessTaltetraConsole = True
                                    Exit For
                                End If
                            Next
                        End If
                        lDebug = 4
                        Dim lPersonalGroup As Boolean = False
                        ' Every personal group in the application's group list is given modify
                        ' access. A group entry is added unless one with the same name already
                        ' exists, and the same check is made for each of the group's five named
                        ' lists. Non-personal groups are passed over.
                        For i As Integer = 0 To m_ReferenceToApplicationData.Groups.GroupsList.Count - 1
                            ' lPersonalGroup is reset for each group and here means that the group
                            ' still needs an entry; it becomes False once a matching name is found
                            ' in GroupsConsoleCanAccess.
                            lPersonalGroup = True
                            If m_ReferenceToApplicationData.Groups.GroupsList.Item(i).PersonalGroup = True Then
                                If m_myAppliedConsoleAccessRights.GroupsConsoleCanAccess IsNot Nothing Then
                                    For a As Integer = 0 To m_myAppliedConsoleAccessRights.GroupsConsoleCanAccess.Count - 1
                                        ' Names are compared case-insensitively under Option
                                        ' Compare Text, so an existing entry spelt Sales stops a
                                        ' second one being added for SALES.
                                        If m_myAppliedConsoleAccessRights.GroupsConsoleCanAccess.Item(a).GroupName = m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName Then
                                            lPersonalGroup = False
                                            Exit For
                                        End If
                                    Next
                                Else
                                    lPersonalGroup = True
                                End If
                                lDebug = 5
                                If lPersonalGroup = True Then
                                    ' The new group entry gets its own empty extended rights
                                    ' object and ModifyAccess. An existing entry for the group
                                    ' keeps whatever access type it already has.
                                    Dim lGAccess As New clsConsoleAccessRights.clsGroupsAccess
                                    lGAccess.ExtendedAccessRights = Nothing
                                    lGAccess.ExtendedAccessRights = New clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsGroupsAccess.clsExtendedGroupAccessRights
                                    lGAccess.GroupName = m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName
                                    lGAccess.AccessType = AccessType.ModifyAccess
                                    m_myAppliedConsoleAccessRights.GroupsConsoleCanAccess.Add(lGAccess)
                                    lGAccess = Nothing
                                End If
                                lDebug = 6
                                Dim lBlockList As Boolean = False
                                Dim lActionList As Boolean = False
                                Dim lSettingsList As Boolean = False
                                Dim lAllowList As Boolean = False
                                Dim lWhiteList As Boolean = False

                                ' Each policy name is an opening angle bracket, the group name, a
                                ' space, the list kind and a closing angle bracket. A personal
                                ' group called Sales therefore yields <Sales Block List>, <Sales
                                ' Action List>, <Sales Settings List>, <Sales Allow List> and
                                ' <Sales White List>. Each flag records whether that name is
                                ' already present, compared case-insensitively.
                                For a As Integer = 0 To m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Count - 1
                                    If m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Item(a).PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Block List>" Then
                                        lBlockList = True
                                    End If
                                    If m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Item(a).PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Action List>" Then
                                        lActionList = True
                                    End If
                                    If m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Item(a).PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Settings List>" Then
                                        lSettingsList = True
                                    End If
                                    If m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Item(a).PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Allow List>" Then
                                        lAllowList = True
                                    End If
                                    If m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Item(a).PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " White List>" Then
                                        lWhiteList = True
                                    End If
                                Next
                                lDebug = 7
                                ' Each missing list gets a new ModifyAccess policy entry with its
                                ' own empty extended rights; lists already present keep their
                                ' existing access type.
                                If lBlockList = False Then
                                    Dim lPAccess As New clsConsoleAccessRights.clsPolicyAccess
                                    lPAccess.ExtendedAccessRights = Nothing
                                    lPAccess.ExtendedAccessRights = New clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess.clsExtendedAccessRights
                                    lPAccess.AccessType = AccessType.ModifyAccess
                                    lPAccess.PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Block List>"
                                    m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Add(lPAccess)
                                    lPAccess = Nothing
                                End If
                                If lActionList = False Then
                                    Dim lPAccess As New clsConsoleAccessRights.clsPolicyAccess
                                    lPAccess.ExtendedAccessRights = Nothing
                                    lPAccess.ExtendedAccessRights = New clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess.clsExtendedAccessRights
                                    lPAccess.AccessType = AccessType.ModifyAccess
                                    lPAccess.PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Action List>"
                                    m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Add(lPAccess)
                                    lPAccess = Nothing
                                End If
                                If lSettingsList = False Then
                                    Dim lPAccess As New clsConsoleAccessRights.clsPolicyAccess
                                    lPAccess.ExtendedAccessRights = Nothing
                                    lPAccess.ExtendedAccessRights = New clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess.clsExtendedAccessRights
                                    lPAccess.AccessType = AccessType.ModifyAccess
                                    lPAccess.PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Settings List>"
                                    m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Add(lPAccess)
                                    lPAccess = Nothing
                                End If
                                If lAllowList = False Then
                                    Dim lPAccess As New clsConsoleAccessRights.clsPolicyAccess
                                    lPAccess.ExtendedAccessRights = Nothing
                                    lPAccess.ExtendedAccessRights = New clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess.clsExtendedAccessRights
                                    lPAccess.AccessType = AccessType.ModifyAccess
                                    lPAccess.PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " Allow List>"
                                    m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Add(lPAccess)
                                    lPAccess = Nothing
                                End If
                                If lWhiteList = False Then
                                    Dim lPAccess As New clsConsoleAccessRights.clsPolicyAccess
                                    lPAccess.ExtendedAccessRights = Nothing
                                    lPAccess.ExtendedAccessRights = New clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess.clsExtendedAccessRights
                                    lPAccess.AccessType = AccessType.ModifyAccess
                                    lPAccess.PolicyName = "<" & m_ReferenceToApplicationData.Groups.GroupsList.Item(i).GroupNameAndType.GroupName & " White List>"
                                    m_myAppliedConsoleAccessRights.PoliciesConsoleCanAccess.Add(lPAccess)
                                    lPAccess = Nothing
                                End If

                            End If
                        Next


                    Else
                        ' With no stored list, the applied rights are the starting object with
                        ' console access and full access off, and the call still counts as a
                        ' success.
                        lDebug = 8

                        m_myAppliedConsoleAccessRights = lAccessRight2
                        lAccessRight2 = Nothing
                        Return True
                    End If

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            ' The logged message carries lDebug. A value of 5, for example, means
                            ' the failure happened while a personal group entry was being added.
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "Debug stage = " & lDebug)
                        End If
                    Catch exINNER As Exception

                    End Try

                End Try

                ' Reached only after an exception has been caught. Whatever was assigned to
                ' m_myAppliedConsoleAccessRights by then stays in place, so callers should check
                ' the result.
                Return False
            End Function

            ''' <summary>
            ''' Removes the named policy from every stored entry through each entry's
            ''' RemovepolicyAccess. Returns False only when there is no list or an exception occurs;
            ''' an empty list still gives True. An exception part-way through leaves the earlier
            ''' entries already changed.
            ''' </summary>
            Public Function RemovePolicyFromAllAccessRights(ByVal pPolicyName As String) As Boolean
                Try
                    If m_ConsoleAccessRightsList2 Is Nothing Then Return False
                    For i As Integer = 0 To m_ConsoleAccessRightsList2.Count - 1
                        m_ConsoleAccessRightsList2.Item(i).RemovepolicyAccess(pPolicyName)
                    Next
                    Return True
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try
                Return False
            End Function

            ''' <summary>
            ''' Follows the same pattern as the policy removal, using each entry's
            ''' RemoveGroupAccess; entries handled before an exception keep the change.
            ''' </summary>
            Public Function RemoveGroupFromAllAccessRights(ByVal pGroupName As String) As Boolean
                Try
                    If m_ConsoleAccessRightsList2 Is Nothing Then Return False
                    For i As Integer = 0 To m_ConsoleAccessRightsList2.Count - 1
                        m_ConsoleAccessRightsList2.Item(i).RemoveGroupAccess(pGroupName)
                    Next
                    Return True
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try

                Return False
            End Function

            ''' <summary>
            ''' Rebuilds a group access object from its XML form with clsXMLSerialise.DeSerialise
            ''' and hands it to the object overload. The instance created first serves only to
            ''' supply the type. A deserialisation failure returns False without being logged,
            ''' unlike the other functions here.
            ''' </summary>
            Public Function AddGroupToAllAccessRights(ByVal p_SerialisedGroup As String) As Boolean
                Try
                    Dim lGroup As New clsConsoleAccessRights.clsGroupsAccess
                    lGroup = clsXMLSerialise.DeSerialise(p_SerialisedGroup, lGroup.GetType)
                    Return AddGroupToAllAccessRights(lGroup)
                Catch ex As Exception
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Each entry receives its own Clone of p_Group, so the entries are not handed one
            ''' shared object. A missing list returns False; an exception part-way through leaves
            ''' the earlier entries already updated.
            ''' </summary>
            Public Function AddGroupToAllAccessRights(ByVal p_Group As clsConsoleAccessRights.clsGroupsAccess) As Boolean
                Try
                    If m_ConsoleAccessRightsList2 Is Nothing Then Return False
                    For i As Integer = 0 To m_ConsoleAccessRightsList2.Count - 1
                        m_ConsoleAccessRightsList2.Item(i).AddGroupAccess(p_Group.Clone)
                    Next
                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try

                Return False
            End Function

            ''' <summary>
            ''' Uses the same deserialise-then-delegate path as the group overload, for a policy
            ''' access object; failures return False without being logged.
            ''' </summary>
            Public Function AddPolicyToAllAccessRights(ByVal p_SerialisedPolicy As String) As Boolean
                Try
                    Dim lPolicy As New clsConsoleAccessRights.clsPolicyAccess
                    lPolicy = clsXMLSerialise.DeSerialise(p_SerialisedPolicy, lPolicy.GetType)
                    Return AddPolicyToAllAccessRights(lPolicy)
                Catch ex As Exception
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Unlike the group overload, no Clone is taken here: the same p_Policy object is
            ''' passed to every entry's AddPolicyAccess.
            ''' </summary>
            Public Function AddPolicyToAllAccessRights(ByVal p_Policy As clsConsoleAccessRights.clsPolicyAccess) As Boolean
                Try
                    If m_ConsoleAccessRightsList2 Is Nothing Then Return False
                    For i As Integer = 0 To m_ConsoleAccessRightsList2.Count - 1
                        m_ConsoleAccessRightsList2.Item(i).AddPolicyAccess(p_Policy)
                    Next
                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try

                Return False
            End Function

            ''' <summary>
            ''' Applies the rename to every stored entry through its EditPolicyAccessName. It
            ''' returns False for a missing list or an exception and True otherwise, including for
            ''' an empty list.
            ''' </summary>
            Public Function EditPolicyNameForAllAccessRights(ByVal pOldPolicyName As String, ByVal pNewPolicyName As String) As Boolean
                Try
                    If m_ConsoleAccessRightsList2 Is Nothing Then Return False
                    For i As Integer = 0 To m_ConsoleAccessRightsList2.Count - 1
                        m_ConsoleAccessRightsList2.Item(i).EditPolicyAccessName(pOldPolicyName, pNewPolicyName)
                    Next
                    Return True
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try

                Return False
            End Function

            ''' <summary>
            ''' Group counterpart of the policy rename, passing the old and new names to each
            ''' entry's EditGroupAccessName under the same result rules.
            ''' </summary>
            Public Function EditGroupNameForAllAccessRights(ByVal pOldGroupName As String, ByVal pNewGroupName As String) As Boolean
                Try
                    If m_ConsoleAccessRightsList2 Is Nothing Then Return False
                    For i As Integer = 0 To m_ConsoleAccessRightsList2.Count - 1
                        m_ConsoleAccessRightsList2.Item(i).EditGroupAccessName(pOldGroupName, pNewGroupName)
                    Next
                    Return True
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exINNER As Exception

                    End Try
                End Try

                Return False
            End Function

#End Region

#Region "Functions / Subroutines - Dependancies"

#End Region

        End Class

    End Class

#End Region

End Class
