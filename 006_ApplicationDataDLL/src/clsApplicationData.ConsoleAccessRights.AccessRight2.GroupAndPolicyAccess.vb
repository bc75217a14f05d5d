' Holds the group and policy access entries for one console user or entity, and answers permission
' questions from them. Each list is searched by name without regard to case. The add and rename
' methods re-sort a list with the comparers below, which keep an "Entire Network" group or a
' "<Entire Network" policy at the front. Adding an entry with NoAccess removes or skips it rather
' than storing it. mFullAccess short-circuits the queries, granting group management and
' ModifyAccess on non-system policies without reading either list. Option Compare Text makes the =
' and <> string tests here, including those in the sort comparers, ignore case, while
' String.Compare without its third argument stays case-sensitive.
Option Compare Text

Partial Public Class clsApplicationData
    Partial Public Class clsTaltetraSettings

        Partial Public Class clsConsoleAccessRights

            Partial Public Class clsAccessRight2


#Region "Selection"

#Region "Group"

                ''' <summary>
                ''' Grants the right when mFullAccess is set, or when the group's entry, found by
                ''' case-insensitive name, has ModifyAccess and its ManageGroupName answer is Yes. A
                ''' missing entry, any other access type or any other answer gives False, and so
                ''' does an exception, which is not logged.
                ''' </summary>
                Public Function AllowedToManageGroupName(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then
                            Return True
                        End If


                        ' GetGroupCanAccessID returns -1 for no match, so the x > -1 test keeps
                        ' Item(x) from being read with an invalid index.
                        Dim x As Integer = GetGroupCanAccessID(pGroupName)
                        If x > -1 Then
                            If mGroupsConsoleCanAccess.Item(x).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess.Item(x).ExtendedAccessRights.ManageGroupName = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        Return False

                    Catch ex As Exception

                        Return False
                    End Try

                End Function

                ''' <summary>
                ''' Same test as AllowedToManageGroupName but reads the ManageGroupColour answer.
                ''' For example, an entry with ModifyAccess, ManageGroupColour Yes and
                ''' ManageGroupName No allows a colour change but not a rename.
                ''' </summary>
                Public Function AllowedToManageGroupColour(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess Then
                            Return True
                        End If

                        Dim x As Integer = GetGroupCanAccessID(pGroupName)
                        If x > -1 Then
                            If mGroupsConsoleCanAccess.Item(x).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess.Item(x).ExtendedAccessRights.ManageGroupColour = AnswerType.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If

                        Return False

                    Catch ex As Exception
                        Return False
                    End Try

                End Function

#End Region

                ''' <summary>
                ''' Walks the policy list from the end so each RemoveAt shifts only entries already
                ''' visited. With three entries where index 1 is NoAccess, removing it moves index 2
                ''' down to 1, which the loop has already checked. Null entries are dropped as well.
                ''' Returns True if at least one entry went; an exception ends the pass and keeps
                ''' the removals made so far.
                ''' </summary>
                Public Function RemoveAllPoliciesSetToNoAccess() As Boolean
                    Dim ReturnValue As Boolean = False

                    Try
                        For Z As Integer = mPoliciesConsoleCanAccess.Count - 1 To 0 Step -1
                            If mPoliciesConsoleCanAccess.Item(Z) Is Nothing Then
                                mPoliciesConsoleCanAccess.RemoveAt(Z)
                                ReturnValue = True
                            ElseIf mPoliciesConsoleCanAccess.Item(Z).AccessType = AccessType.NoAccess Then
                                mPoliciesConsoleCanAccess.RemoveAt(Z)
                                ReturnValue = True
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                    Return ReturnValue

                End Function

                ''' <summary>
                ''' For each group set to NoAccess, first removes every policy whose name appears,
                ''' ignoring case, in that group's GetDefaultGroupPolicies, then removes the group.
                ''' Both loops run backwards so removals never skip an entry. An exception ends the
                ''' whole pass silently and returns whether anything was removed before it.
                ''' </summary>
                Public Function RemoveAllGroupsSetToNoAccess() As Boolean
                    Dim ReturnValue As Boolean = False

                    Try
                        For i As Integer = mGroupsConsoleCanAccess.Count - 1 To 0 Step -1
                            If mGroupsConsoleCanAccess.Item(i).AccessType = AccessType.NoAccess Then
                                Dim SecurityPolicyList As List(Of String) = Nothing
                                SecurityPolicyList = mGroupsConsoleCanAccess.Item(i).GetDefaultGroupPolicies
                                For y As Integer = mPoliciesConsoleCanAccess.Count - 1 To 0 Step -1
                                    For s As Integer = 0 To SecurityPolicyList.Count - 1
                                        If String.Compare(mPoliciesConsoleCanAccess(y).PolicyName, SecurityPolicyList.Item(s), True) = 0 Then
                                            'found it, remove it!
                                            mPoliciesConsoleCanAccess.RemoveAt(y)
                                            ' After RemoveAt, index y no longer holds the matched
                                            ' policy, so the inner search stops and the outer loop
                                            ' continues at y - 1.
                                            Exit For
                                        End If
                                    Next
                                Next

                                ' The group entry is removed only after its policy list has been
                                ' read from the entry at index i.
                                mGroupsConsoleCanAccess.RemoveAt(i)
                                ReturnValue = True
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                    Return ReturnValue

                End Function

                ''' <summary>
                ''' Returns the effective access for a policy name. Full access gives ReadOnlyAccess
                ''' when IsSystemPolicy reports the name as a system policy and ModifyAccess
                ''' otherwise. A list that is Nothing gives ReadOnlyAccess or NoAccess by the same
                ''' test. Otherwise the first case-insensitive match decides, and no match gives
                ''' NoAccess.
                ''' </summary>
                Public Function GetPolicyAccess(ByVal pPolicyName As String) As AccessType

                    Try
                        If mFullAccess Then
                            If IsSystemPolicy(pPolicyName) = True Then
                                Return AccessType.ReadOnlyAccess
                            Else
                                Return AccessType.ModifyAccess
                            End If
                        End If

                        If mPoliciesConsoleCanAccess Is Nothing Then
                            If IsSystemPolicy(pPolicyName) = True Then
                                Return AccessType.ReadOnlyAccess
                            Else
                                Return AccessType.NoAccess
                            End If
                        End If

                        For i As Integer = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, pPolicyName, True) = 0 Then
                                ' Relies on the enum order of AccessType: any stored value above
                                ' NoAccess is capped to ReadOnlyAccess for a system policy. A
                                ' stored ModifyAccess entry returns ReadOnlyAccess if
                                ' IsSystemPolicy accepts the name, and returns ModifyAccess
                                ' unchanged if it does not.
                                If mPoliciesConsoleCanAccess(i).AccessType > AccessType.NoAccess Then
                                    If IsSystemPolicy(pPolicyName) = True Then
                                        Return AccessType.ReadOnlyAccess
                                    Else
                                        Return (mPoliciesConsoleCanAccess(i).AccessType)
                                    End If
                                Else

                                    ' A match at or below NoAccess is returned as stored, whether
                                    ' or not it is a system policy.
                                    Return (mPoliciesConsoleCanAccess(i).AccessType)

                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' Logging sits in its own Try so that a failure inside the debug log
                        ' cannot escape; the method then falls through to NoAccess.
                        Try

                            If Not m_ReferenceToApplicationData Is Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch ex2 As Exception

                        End Try

                    End Try

                    ' Reached when no entry matches or an exception was logged. A system policy
                    ' with no entry therefore gets NoAccess here, unlike the full-access and
                    ' Nothing-list branches, which give it ReadOnlyAccess.
                    Return AccessType.NoAccess

                End Function

                ''' <summary>
                ''' With full access this builds a fresh ModifyAccess instance that is never added
                ''' to the list, so changes made to it are not kept. Otherwise it returns the list's
                ''' own entry, a reference since entries are tested with Is Nothing, so edits to the
                ''' result change this access right directly. No system-policy capping is applied
                ''' here, and no match returns Nothing.
                ''' </summary>
                Public Function GetPolicyAccessInstance(ByVal pPolicyName As String) As clsPolicyAccess

                    Try
                        If mFullAccess Then

                            Return (New clsPolicyAccess(pPolicyName, AccessType.ModifyAccess))
                        End If


                        Dim pid As Integer = GetPolicyCanAccessID(pPolicyName)
                        If pid > -1 Then

                            Return (mPoliciesConsoleCanAccess.Item(pid))

                        Else

                            Return Nothing

                        End If

                    Catch ex As Exception
                        Try

                            If Not m_ReferenceToApplicationData Is Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch ex2 As Exception

                        End Try
                    End Try

                    Return Nothing


                End Function

#End Region

#Region "Ammend Rights"

#Region "Group"

                ''' <summary>
                ''' Merges one group entry into the list by case-insensitive name. For an existing
                ''' name, NoAccess deletes the entry; any other access keeps the stored object and
                ''' its name but copies in the new AccessType and a Clone of the extended rights. A
                ''' new name stores the passed object itself. Returns True in every case except
                ''' after a logged exception.
                ''' </summary>
                Public Function AddGroupAccess(ByVal p_GroupAccess As clsGroupsAccess) As Boolean

                    Try

                        For i As Integer = 0 To mGroupsConsoleCanAccess.Count - 1
                            If String.Compare(mGroupsConsoleCanAccess(i).GroupName, p_GroupAccess.GroupName, True) = 0 Then
                                'edit

                                If p_GroupAccess.AccessType = AccessType.NoAccess Then
                                    mGroupsConsoleCanAccess.RemoveAt(i)
                                Else
                                    mGroupsConsoleCanAccess.Item(i).AccessType = p_GroupAccess.AccessType
                                    mGroupsConsoleCanAccess.Item(i).ExtendedAccessRights = p_GroupAccess.ExtendedAccessRights.Clone
                                End If

                                Return True
                            End If
                        Next

                        ' NoAccess for a group that is not in the list needs no entry, so the call
                        ' still reports success.
                        If p_GroupAccess.AccessType = AccessType.NoAccess Then Return True

                        mGroupsConsoleCanAccess.Add(p_GroupAccess)
                        ' Clearing the ByVal parameter drops only the local reference; the
                        ' caller's variable and the object just added are unaffected.
                        p_GroupAccess = Nothing

                        Dim sdOPG As Comparison(Of clsGroupsAccess) = AddressOf SortGroupsAccess
                        ' Sorting after each add keeps the list in the order SortGroupsAccess
                        ' defines, with "Entire Network" first and the other names in
                        ' case-insensitive order.
                        mGroupsConsoleCanAccess.Sort(sdOPG)
                        sdOPG = Nothing

                        Return True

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
                ''' Deserialises an XML string into a clsGroupsAccess, using the New instance only
                ''' for its type, and hands the result to the object overload. A Nothing result
                ''' returns False without touching the list. This overload has no Try of its own.
                ''' </summary>
                Public Function AddGroupAccess(ByVal p_SerialisedGroup As String) As Boolean
                    Dim aGroup As New clsGroupsAccess

                    aGroup = DirectCast(clsXMLSerialise.DeSerialise(p_SerialisedGroup, aGroup.GetType), clsGroupsAccess)
                    If aGroup Is Nothing Then Return False

                    Return AddGroupAccess(aGroup)

                End Function

                ''' <summary>
                ''' Removes only the first case-insensitive match. Returns True whether or not a
                ''' group was found, so False means an exception was logged, not that the name was
                ''' missing.
                ''' </summary>
                Public Function RemoveGroupAccess(ByVal pGroupName As String) As Boolean
                    Try

                        For i As Integer = 0 To mGroupsConsoleCanAccess.Count - 1
                            If String.Compare(mGroupsConsoleCanAccess(i).GroupName, pGroupName, True) = 0 Then
                                'edit
                                mGroupsConsoleCanAccess.RemoveAt(i)
                                Return True
                            End If
                        Next

                        Return True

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
                ''' The duplicate check ignores case, but the search for the old name below calls
                ''' String.Compare without ignoreCase, so pOldGroupName must match the stored name
                ''' exactly. With "Art" and "Maths" stored, renaming "Art" to "MATHS" hits "Maths"
                ''' and returns False. Renaming "Art" to "ART" passes the check, because "Art"
                ''' equals the old name and differs from the new one only in case, and then renames.
                ''' </summary>
                Public Function EditGroupAccessName(ByVal pOldGroupName As String, ByVal pNewGroupName As String) As Boolean
                    Try

                        'check to see if newgroupname already exists
                        For i As Integer = 0 To mGroupsConsoleCanAccess.Count - 1
                            ' Matched without regard to case, like the other lookups in this
                            ' class. The group being renamed may change only the case of its own
                            ' name. Renaming a group to its exact own name returns False.
                            If String.Compare(mGroupsConsoleCanAccess(i).GroupName, pNewGroupName, True) = 0 AndAlso (String.Compare(mGroupsConsoleCanAccess(i).GroupName, pOldGroupName) <> 0 OrElse String.Compare(mGroupsConsoleCanAccess(i).GroupName, pNewGroupName) = 0) Then
                                Return False
                            End If
                        Next


                        For i As Integer = 0 To mGroupsConsoleCanAccess.Count - 1
                            If String.Compare(mGroupsConsoleCanAccess(i).GroupName, pOldGroupName) = 0 Then
                                'edit
                                mGroupsConsoleCanAccess.Item(i).GroupName = pNewGroupName


                                ' A rename can change the entry's position, so the list is
                                ' re-sorted before returning.
                                Dim sdOPG As Comparison(Of clsGroupsAccess) = AddressOf SortGroupsAccess
                                mGroupsConsoleCanAccess.Sort(sdOPG)
                                sdOPG = Nothing

                                Return True
                            End If
                        Next

                        ' An old name that matches nothing, including one that differs only in
                        ' case, leaves the list unchanged yet returns True.
                        Return True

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

#End Region

#Region "Policy"

                ''' <summary>
                ''' Policy counterpart of AddGroupAccess with the same rules. An existing name is
                ''' updated in place or, for NoAccess, removed; a new name with any other access
                ''' stores the passed object and re-sorts; False only after a logged exception.
                ''' </summary>
                Public Function AddPolicyAccess(ByVal p_PolicyAccess As clsPolicyAccess) As Boolean
                    Try

                        For i As Integer = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, p_PolicyAccess.PolicyName, True) = 0 Then
                                'edit

                                If p_PolicyAccess.AccessType = AccessType.NoAccess Then
                                    mPoliciesConsoleCanAccess.RemoveAt(i)
                                Else
                                    mPoliciesConsoleCanAccess.Item(i).AccessType = p_PolicyAccess.AccessType
                                    ' The stored entry keeps its own object and name; only the
                                    ' access type and a Clone of the extended rights are taken
                                    ' from the argument.
                                    mPoliciesConsoleCanAccess.Item(i).ExtendedAccessRights = p_PolicyAccess.ExtendedAccessRights.Clone
                                End If

                                Return True
                            End If
                        Next

                        ' As for groups, NoAccess for a policy that is not in the list is a
                        ' successful no-op.
                        If p_PolicyAccess.AccessType = AccessType.NoAccess Then Return True

                        mPoliciesConsoleCanAccess.Add(p_PolicyAccess)

                        Dim sdOPG As Comparison(Of clsPolicyAccess) = AddressOf SortPolicyAccess
                        ' Re-sorts so that policies whose names start with "<Entire Network" come
                        ' first, followed by the rest in case-insensitive name order.
                        mPoliciesConsoleCanAccess.Sort(sdOPG)
                        sdOPG = Nothing

                        p_PolicyAccess = Nothing
                        Return True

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
                ''' Same as the group string overload: deserialise, return False on Nothing,
                ''' otherwise delegate to the object overload.
                ''' </summary>
                Public Function AddPolicyAccess(ByVal p_SerialisedPolicy As String) As Boolean
                    Dim aPolicy As New clsPolicyAccess


                    aPolicy = DirectCast(clsXMLSerialise.DeSerialise(p_SerialisedPolicy, aPolicy.GetType), clsPolicyAccess)
                    If aPolicy Is Nothing Then Return False

                    Return AddPolicyAccess(aPolicy)


                End Function

                ''' <summary>
                ''' Same contract as RemoveGroupAccess: True whether or not the name was found,
                ''' False only after a logged exception.
                ''' </summary>
                Public Function RemovepolicyAccess(ByVal pPolicyName As String) As Boolean
                    Try

                        For i As Integer = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, pPolicyName, True) = 0 Then
                                'edit
                                mPoliciesConsoleCanAccess.RemoveAt(i)
                                Return True
                            End If
                        Next

                        Return True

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
                ''' As with groups, pOldPolicyName must match the stored name in exact case for the
                ''' rename to happen, and the renamed entry is then re-sorted into place.
                ''' </summary>
                Public Function EditPolicyAccessName(ByVal pOldPolicyName As String, ByVal pNewPolicyName As String) As Boolean
                    Try

                        'check to see if newpolicyname already exists
                        For i As Integer = 0 To mPoliciesConsoleCanAccess.Count - 1
                            ' Same rules as for groups: matched without regard to case, except
                            ' that a policy may change only the case of its own name. An existing
                            ' new name returns False, and a missing old name still returns True.
                            If String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, pNewPolicyName, True) = 0 AndAlso (String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, pOldPolicyName) <> 0 OrElse String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, pNewPolicyName) = 0) Then
                                Return False
                            End If
                        Next


                        For i As Integer = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, pOldPolicyName) = 0 Then
                                'edit
                                mPoliciesConsoleCanAccess.Item(i).PolicyName = pNewPolicyName

                                Dim sdOPG As Comparison(Of clsPolicyAccess) = AddressOf SortPolicyAccess
                                mPoliciesConsoleCanAccess.Sort(sdOPG)
                                sdOPG = Nothing

                                Return True
                            End If
                        Next


                        Return True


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

#End Region

#End Region

#Region "Sort"

                ''' <summary>
                ''' Comparison delegate for List.Sort. Nothing sorts before any entry, two Nothings
                ''' are equal, and other entries compare by name ignoring case. Because = ignores
                ''' case under Option Compare Text, a name equal to "Entire Network" in any case is
                ''' forced ahead of every other name. "Art" would compare lower alphabetically, yet
                ''' against "Entire Network" the override returns 1, so Entire Network sorts first.
                ''' </summary>
                Private Function SortGroupsAccess(ByVal x As clsGroupsAccess, ByVal y As clsGroupsAccess) As Integer

                    If x Is Nothing Then
                        If y Is Nothing Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If y Is Nothing Then
                            Return 1
                        Else

                            Dim retcode As Integer = String.Compare(x.GroupName, y.GroupName, True)


                            ' Only unequal names are overridden, so two entries that both read
                            ' "Entire Network" keep a result of 0.
                            If retcode <> 0 Then
                                If x.GroupName = "Entire Network" Then
                                    retcode = -1
                                ElseIf y.GroupName = "Entire Network" Then
                                    retcode = 1
                                End If

                            End If
                            Return retcode
                        End If
                    End If

                End Function

                ''' <summary>
                ''' Same Nothing handling and case-insensitive base order as SortGroupsAccess, but
                ''' the front-of-list rule tests a 15-character name prefix rather than the whole
                ''' name.
                ''' </summary>
                Private Function SortPolicyAccess(ByVal x As clsPolicyAccess, ByVal y As clsPolicyAccess) As Integer

                    If x Is Nothing Then
                        If y Is Nothing Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If y Is Nothing Then
                            Return 1
                        Else

                            Dim retcode As Integer = String.Compare(x.PolicyName, y.PolicyName, True)

                            ' When both names carry the prefix, or neither does, neither branch
                            ' applies and the plain comparison stands, so prefixed policies are
                            ' still ordered among themselves.
                            If retcode <> 0 Then
                                ' Any policy whose name begins with "<Entire Network" (the first
                                ' 15 characters, compared case-insensitively) sorts before the
                                ' names without it. Left returns the whole string when it is
                                ' shorter than 15 characters.
                                If Microsoft.VisualBasic.Left(x.PolicyName, 15) = "<Entire Network" And Microsoft.VisualBasic.Left(y.PolicyName, 15) <> "<Entire Network" Then
                                    retcode = -1
                                ElseIf Microsoft.VisualBasic.Left(y.PolicyName, 15) = "<Entire Network" And Microsoft.VisualBasic.Left(x.PolicyName, 15) <> "<Entire Network" Then
                                    retcode = 1
                                End If

                            End If

                            Return retcode
                        End If
                    End If

                End Function

#End Region

#Region "Get Access ID"

                'functions to check what access we have over specific settings
                Private Function GetGroupCanAccessID(ByVal pGroupName As String) As Integer
                    ' Linear, case-insensitive search that returns the first matching index, or -1
                    ' when nothing matches or the search throws; both AllowedToManage checks
                    ' depend on that -1.
                    Try
                        For i As Integer = 0 To mGroupsConsoleCanAccess.Count - 1
                            If String.Compare(mGroupsConsoleCanAccess(i).GroupName, pGroupName, True) = 0 Then
                                Return i
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                    Return -1
                End Function

                ''' <summary>
                ''' Policy counterpart used by GetPolicyAccessInstance, with the same first-match
                ''' and -1 rules.
                ''' </summary>
                Private Function GetPolicyCanAccessID(ByVal pPolicyName As String) As Integer
                    Try
                        For i As Integer = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(i).PolicyName, pPolicyName, True) = 0 Then
                                Return i
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                    Return -1
                End Function


#End Region

#Region "Constructor"

                ''' <summary>
                ''' Sets defaults for a new access right: no full access and empty, non-Nothing
                ''' group and policy lists. Until entries are added, GetPolicyAccess returns
                ''' NoAccess for every name and both AllowedToManage checks return False. The entity
                ''' starts as a Username with an empty name. Most feature permissions below start
                ''' enabled, while BypassRemoteControlSecurity, ConfirmOnRemoteView, the two
                ''' password flags and m_BasicConsole start off.
                ''' </summary>
                Public Sub New()
                    m_ReferenceToApplicationData = Nothing
                    mCanAccessTaltetraConsole = True
                    mFullAccess = False
                    mEntityName = ""
                    mEntityType = ApplicationDataDLL.EntityType.Username
                    mAllowedToAddGroups = True
                    mGroupsConsoleCanAccess = New List(Of clsGroupsAccess)
                    mAllowedToAddPolicies = True
                    mPoliciesConsoleCanAccess = New List(Of clsPolicyAccess)
                    ' Every new instance starts with the same six fixed names here.
                    mSystemPolices = New String() {"DRUGS", "GAMBLING", "HACKING", "PORN", "RACISM", "VIOLENCE"}
                    mPasswordNeeded = False
                    m_MustEnterTaltetraPasswordToAccessConsole = False
                    m_BasicConsole = False
                    ViewThumbnails = True
                    ViewRoomLayout = True
                    CanLockGroup = True
                    CanLockInternet = True
                    CanDisablePrinting = True
                    CanMuteSound = True
                    CanDisableUSB = True
                    CanLockUser = True
                    CanBroadcast = True
                    CanScreenshot = True
                    CanRecordScreen = True
                    CanSendMessage = True
                    CanCreateForum = True
                    CanUseExam = ExamType.NewExam
                    CanQuickQuestion = True
                    CanSendFiles = True
                    CanRunAsOnSendFile = True
                    CanCollectFiles = True
                    CanRunWebandFile = True
                    CanRunAsOnRunWebandFile = True
                    CanAssignTask = True
                    CanLogOniOS = True
                    CanLogOffiOS = True
                    CanPowerOn = True
                    CanPowerOff = True
                    CanRestart = True
                    CanLogOn = True
                    CanLogOff = True
                    CanStandby = True
                    CanHibernate = True
                    CanLockStation = True
                    CanUnlockStation = True
                    CanUseBlockList = True
                    CanUseAllowList = True
                    CanUseKeywordList = True
                    CanUseAdvancedPolicies = AdvancedPolicyAccess.AccessAll
                    CanUseLogViewer = AdvancedPolicyAccess.AccessAll
                    CanDisableADAccounts = True
                    CanEnableAdAccounts = True
                    CanChangePasswords = True
                    CanAccessRemoteTaskManager = True
                    CanUseRemoteCommandPrompt = True
                    CanRemoteFileSearch = True
                    CanRemoteMimicScript = True
                    CanAccessInventoryViewer = True
                    EventViewer = True
                    EventAllowedToClear = True
                    CanAdminYouID = True
                    CanDeployMsi = True
                    CanAdminSoftwareLicencing = True
                    CanAccessResourceGraphs = True
                    CanAdminPowerManagement = True
                    CanAdminUsbTracking = True
                    CanAdminPrintManagement = PrintAccess.FullAccess
                    ShowViolationsInConsole = True
                    ShowViolationAlerts = True
                    AdminRequestAssistance = True
                    ShowRequestAssistanceAlerts = True
                    ShowAlertsInConsole = True
                    ShowGeneralWorkstationAlerts = True
                    AllowedToAccessPersonalGroup = PersonalGroupAccessType.AccessAll
                    CanViewWorkstations = True
                    CanViewConsoles = True
                    AllowedToControl = True
                    CanTalkAndListen = True
                    BypassRemoteControlSecurity = False
                    ConfirmOnRemoteView = False
                    FavouritesAccessLevel = ApplicationDataDLL.FavouritesData.Favourite_Access_Level.Full_Access
                    ' Assigned after every property above, so whatever those setters do, a new
                    ' instance starts with this flag False.
                    m_MadeChangesToThisEntity = False
                End Sub

#End Region


            End Class

        End Class

    End Class


End Class
