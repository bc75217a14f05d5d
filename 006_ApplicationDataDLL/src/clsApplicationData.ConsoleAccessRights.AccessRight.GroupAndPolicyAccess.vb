' Keeps a console's per-policy and per-group access entries in two name-keyed lists,
' mPoliciesConsoleCanAccess and mGroupsConsoleCanAccess, and works out what access a named policy
' has. Names are matched with String.Compare ignoring case, except in the two rename methods.
' Adding a new entry or renaming one re-sorts the list with SortGroupsAccess or SortPolicyAccess,
' so Entire Network entries lead. GetPolicyAccess layers mFullAccess and IsSystemPolicy over the
' stored entries. The RemoveAll methods prune entries set to NoAccess, and a group takes its
' default policies with it. Most public methods catch their own exceptions, log them through
' m_ReferenceToApplicationData when it is set, and report failure as False, NoAccess or Nothing.
Option Compare Text
Option Strict On

Imports System.Collections.Generic
Imports Microsoft.Win32
Imports System.Windows.Forms


Partial Public Class clsApplicationData


    Partial Public Class clsTaltetraSettings

        Partial Public Class clsConsoleAccessRights

            Partial Public Class clsAccessRight


#Region "Policies"


                ''' <summary>
                ''' Removes null entries and entries whose AccessType is NoAccess from the policy
                ''' list, and returns True if at least one was removed. Any exception ends the pass
                ''' silently and is not logged, so the result then covers only removals made before
                ''' it.
                ''' </summary>
                Public Function RemoveAllPoliciesSetToNoAccess() As Boolean

                    Dim pItemsRemoved As Boolean = False

                    Try

                        'Start at the last record as we are moving up the stack
                        'as we delete items
                        For x = mPoliciesConsoleCanAccess.Count - 1 To 0 Step -1

                            ' A null entry is removed here because the ElseIf below would throw
                            ' when reading AccessType from it.
                            If mPoliciesConsoleCanAccess(x) Is Nothing = True Then
                                mPoliciesConsoleCanAccess.RemoveAt(x)
                                pItemsRemoved = True
                            ElseIf mPoliciesConsoleCanAccess(x).AccessType = AccessType.NoAccess Then
                                mPoliciesConsoleCanAccess.RemoveAt(x)
                                pItemsRemoved = True
                            End If
                        Next

                    Catch ex As Exception

                    End Try

                    Return pItemsRemoved

                End Function

                ''' <summary> This function will go through the object's privileges and remove any groups that have NoAccess selected, along with their policy access </summary>
                ''' <remarks> </remarks>
                Public Function RemoveAllGroupsSetToNoAccess() As Boolean

                    ' Returns True once any group has been removed. As in the policy pass, an
                    ' exception stops the work silently and the result reflects only what was
                    ' removed before it.
                    Dim pItemsRemoved As Boolean = False

                    Try

                        ' Walks backwards so RemoveAt(h) below never shifts a group that has not
                        ' yet been visited.
                        For h = mGroupsConsoleCanAccess.Count - 1 To 0 Step -1

                            If mGroupsConsoleCanAccess(h).AccessType = AccessType.NoAccess Then

                                'Before we can remove this group, we must also remove its associated policies
                                Dim pPoliciesInGroup As List(Of String) = Nothing
                                ' If this returns Nothing, reading Count below throws and the
                                ' Catch ends the whole pass.
                                pPoliciesInGroup = mGroupsConsoleCanAccess(h).GetDefaultGroupPolicies

                                ' Remove the policies
                                For p = mPoliciesConsoleCanAccess.Count - 1 To 0 Step -1

                                    ' Each policy entry is checked against every default policy
                                    ' name, ignoring case. For example, with defaults "Web" and
                                    ' "Mail", entries "web" and "MAIL" are removed and "Print"
                                    ' stays.
                                    For y = 0 To pPoliciesInGroup.Count - 1

                                        If String.Compare(mPoliciesConsoleCanAccess(p).PolicyName, pPoliciesInGroup(y), True) = 0 Then
                                            'Remove this accss as it does not have access to this code group
                                            mPoliciesConsoleCanAccess.RemoveAt(p)
                                            ' Leaves the inner loop at once because index p no
                                            ' longer holds the entry just compared; the outer loop
                                            ' then moves on to p - 1.
                                            Exit For
                                        End If

                                    Next

                                Next

                                ' Remove the group
                                mGroupsConsoleCanAccess.RemoveAt(h)
                                pItemsRemoved = True
                            End If
                        Next


                    Catch ex As Exception

                    End Try

                    Return pItemsRemoved

                End Function


                ''' <summary> Returns the access type that the console/object has for the policy name. </summary>
                Public Function GetPolicyAccess(ByVal pPolicyName As String) As AccessType

                    ' Resolution order is full console access first, then a list of Nothing, then
                    ' the first stored entry whose name matches. A name with no entry falls
                    ' through to NoAccess at the end.
                    Try

                        ' With full access the stored entries are never read: a system policy
                        ' gives ReadOnlyAccess and any other name gives ModifyAccess, even a name
                        ' with no entry.
                        If mFullAccess = True Then
                            'This entity has full console access
                            If IsSystemPolicy(pPolicyName) = True Then

                                ' Cannot allow a system group to be modified as AutoSync subscribers will overwrite this group anyway
                                Return AccessType.ReadOnlyAccess

                            Else

                                Return AccessType.ModifyAccess

                            End If

                        Else

                            ' A list of Nothing still lets system policies be viewed read-only;
                            ' every other name gets NoAccess.
                            If mPoliciesConsoleCanAccess Is Nothing = True Then

                                If IsSystemPolicy(pPolicyName) = True Then

                                    ' Cannot allow a system group to be modified as AutoSync subscribers will overwrite this group anyway
                                    Return AccessType.ReadOnlyAccess

                                Else

                                    Return AccessType.NoAccess

                                End If

                            End If

                            ' Only the first entry whose name matches counts, compared without
                            ' regard to case.
                            For a = 0 To mPoliciesConsoleCanAccess.Count - 1
                                If String.Compare(mPoliciesConsoleCanAccess.Item(a).PolicyName, pPolicyName, True) = 0 Then
                                    ' Only access values above zero are narrowed for system
                                    ' policies. A system policy stored with an above-zero value is
                                    ' capped at ReadOnlyAccess, while an entry at zero or below is
                                    ' returned as stored.
                                    If CInt(mPoliciesConsoleCanAccess.Item(a).AccessType) > 0 Then

                                        If IsSystemPolicy(pPolicyName) = True Then

                                            ' Cannot allow a system group to be modified as AutoSync subscribers will overwrite this group anyway
                                            Return AccessType.ReadOnlyAccess

                                        Else

                                            Return mPoliciesConsoleCanAccess.Item(a).AccessType

                                        End If

                                    Else

                                        Return mPoliciesConsoleCanAccess.Item(a).AccessType

                                    End If

                                End If
                            Next
                        End If

                    Catch ex As Exception
                        ' Logging is itself guarded so a failure to log cannot escape; the method
                        ' then falls through to NoAccess.
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    ' Reached after an exception, or when the list exists but holds no entry for
                    ' the name. This includes a system policy with no entry, which gets NoAccess
                    ' here rather than ReadOnlyAccess.
                    Return AccessType.NoAccess

                End Function


                ''' <summary> Gets a policy access instance for a specific policy name. </summary>
                ''' <param name="pPolicyName"> The name of the policy to return the instance for. </param>
                ''' <remarks> </remarks>
                Public Function GetPolicyAccessInstance(ByVal pPolicyName As String) As clsPolicyAccess

                    ' Unlike GetPolicyAccess, no IsSystemPolicy check is made here, so under full
                    ' access a system policy still comes back with ModifyAccess.
                    Try

                        ' The instance created for full access is not added to
                        ' mPoliciesConsoleCanAccess, so changes made to it are not kept.
                        If mFullAccess = True Then
                            'This entity has full console access
                            Return New clsPolicyAccess(pPolicyName, AccessType.ModifyAccess)
                        End If

                        Dim PolicyCanAccessID As Integer = GetPolicyCanAccessID(pPolicyName)

                        If PolicyCanAccessID > -1 Then
                            ' Returns the list's own instance, so a caller that changes it changes
                            ' the stored entry.
                            Return mPoliciesConsoleCanAccess(PolicyCanAccessID)
                        End If

                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    ' Nothing means no entry matched or an exception was logged.
                    Return Nothing

                End Function

                ''' <summary> Adds a group that the current console/object has access to </summary>
                Public Function AddGroupAccess(ByVal p_GroupAccess As clsGroupsAccess) As Boolean

                    ' Merges by group name, ignoring case. An existing entry is updated or
                    ' dropped, and a new one is added only if it grants some access. Returns True
                    ' in each of these cases and False only after a logged exception, including
                    ' one caused by a Nothing argument.
                    Try
                        'Check its existing
                        For x = 0 To mGroupsConsoleCanAccess.Count - 1
                            If String.Compare(mGroupsConsoleCanAccess(x).GroupName, p_GroupAccess.GroupName, True) = 0 Then
                                'Its already in there
                                If p_GroupAccess.AccessType = AccessType.NoAccess Then
                                    'Then we need to remove it from the database
                                    mGroupsConsoleCanAccess.RemoveAt(x)
                                Else
                                    ' The existing entry keeps its own object. Only its access
                                    ' type is copied in, and the extended rights are copied
                                    ' through Clone rather than assigned directly.
                                    mGroupsConsoleCanAccess(x).AccessType = p_GroupAccess.AccessType
                                    mGroupsConsoleCanAccess(x).ExtendedAccessRights = p_GroupAccess.ExtendedAccessRights.Clone
                                End If
                                ' Returns straight away, so a match is never followed by an add or
                                ' a sort; the order holds because the name has not changed.
                                Return True
                            End If
                        Next

                        ' A NoAccess group with no existing entry is not stored, so this path
                        ' never adds a NoAccess entry.
                        If p_GroupAccess.AccessType = AccessType.NoAccess Then Return True

                        ' The caller's instance itself is stored. Setting p_GroupAccess to Nothing
                        ' on the next line only drops this method's local reference, not the
                        ' caller's.
                        mGroupsConsoleCanAccess.Add(p_GroupAccess)
                        p_GroupAccess = Nothing

                        Dim pComparison As Comparison(Of clsGroupsAccess) = New Comparison(Of clsGroupsAccess)(AddressOf SortGroupsAccess)
                        ' Re-sorts the whole list after each new entry so it stays in
                        ' SortGroupsAccess order.
                        mGroupsConsoleCanAccess.Sort(pComparison)
                        pComparison = Nothing

                        Return True

                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    Return False

                End Function

                ''' <summary> Adds a group that the current console/object has access to </summary>
                Public Function AddGroupAccess(ByVal p_SerialisedGroup As String) As Boolean

                    ' The new instance only supplies the type for deserialising and is then
                    ' replaced by the result. There is no Try here, so any exception thrown by
                    ' DeSerialise reaches the caller instead of being logged.
                    Dim pGroupAccessToAdd As New clsGroupsAccess
                    pGroupAccessToAdd = CType(clsXMLSerialise.DeSerialise(p_SerialisedGroup, pGroupAccessToAdd.GetType), clsGroupsAccess)

                    ' A result of Nothing is reported as False without calling the object
                    ' overload.
                    If pGroupAccessToAdd Is Nothing = True Then Return False

                    Return AddGroupAccess(pGroupAccessToAdd)

                End Function

                ''' <summary> Removes a group access entity that the console/object has access to </summary>
                Public Function RemoveGroupAccess(ByVal pGroupName As String) As Boolean

                    ' Removes only the first entry whose name matches, ignoring case, and returns
                    ' True whether or not one was found. False comes only from a logged exception.
                    Try

                        For x = 0 To mGroupsConsoleCanAccess.Count - 1

                            If String.Compare(mGroupsConsoleCanAccess(x).GroupName, pGroupName, True) = 0 Then
                                ' Returning right after RemoveAt keeps the forward loop, whose
                                ' bound was fixed at the start, from reading past the shortened
                                ' list.
                                mGroupsConsoleCanAccess.RemoveAt(x)
                                Return True
                            End If

                        Next

                        Return True

                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    Return False

                End Function

                ''' <summary>
                ''' Renames a group entry. Both searches call String.Compare without ignoreCase, so
                ''' unlike the other lookups they match case-sensitively. Returns False if the new
                ''' name is already present, which includes renaming a group to its current name.
                ''' Returns True both after a rename and when the old name is not found.
                ''' </summary>
                Public Function EditGroupAccessName(ByVal pOldGroupName As String, ByVal pNewGroupName As String) As Boolean

                    Try

                        ' Check to see if a group with pNewGroupName already exists
                        For x = 0 To mGroupsConsoleCanAccess.Count - 1
                            ' Example: with entries "Lab1" and "lab2", renaming "lab2" to "Lab1"
                            ' returns False, but renaming it to "LAB1" goes ahead and leaves two
                            ' names that differ only by case.
                            If String.Compare(mGroupsConsoleCanAccess(x).GroupName, pNewGroupName) = 0 Then
                                Return False
                            End If
                        Next

                        For x = 0 To mGroupsConsoleCanAccess.Count - 1
                            If String.Compare(mGroupsConsoleCanAccess(x).GroupName, pOldGroupName) = 0 Then
                                mGroupsConsoleCanAccess(x).GroupName = pNewGroupName

                                Dim pComparison As Comparison(Of clsGroupsAccess) = New Comparison(Of clsGroupsAccess)(AddressOf SortGroupsAccess)
                                ' The sort order depends on the name, so the list is re-sorted
                                ' after the change.
                                mGroupsConsoleCanAccess.Sort(pComparison)
                                pComparison = Nothing

                                Return True
                            End If
                        Next

                        Return True

                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    Return False
                End Function

                ''' <summary> Adds a policy that the current console/object has access to </summary>
                Public Function AddPolicyAccess(ByVal p_PolicyAccess As clsPolicyAccess) As Boolean

                    ' Same merge rules as AddGroupAccess, applied to policy entries. A name
                    ' already present is updated or dropped; otherwise the entry is added only
                    ' when its access is not NoAccess, and the list is then re-sorted.
                    Try
                        'Check its existing
                        For hc = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(hc).PolicyName, p_PolicyAccess.PolicyName, True) = 0 Then
                                'Its already in there
                                If p_PolicyAccess.AccessType = AccessType.NoAccess Then
                                    'Then we need to remove it from the database
                                    mPoliciesConsoleCanAccess.RemoveAt(hc)
                                Else
                                    ' Only the access type and a Clone of the extended rights are
                                    ' copied onto the stored entry; the argument object is not
                                    ' kept.
                                    mPoliciesConsoleCanAccess(hc).AccessType = p_PolicyAccess.AccessType
                                    mPoliciesConsoleCanAccess(hc).ExtendedAccessRights = p_PolicyAccess.ExtendedAccessRights.Clone
                                End If
                                Return True
                            End If
                        Next

                        If p_PolicyAccess.AccessType = AccessType.NoAccess Then Return True

                        ' The argument itself becomes the stored entry, so later changes the
                        ' caller makes to it show in the list.
                        mPoliciesConsoleCanAccess.Add(p_PolicyAccess)

                        Dim pComparison As Comparison(Of clsPolicyAccess) = New Comparison(Of clsPolicyAccess)(AddressOf SortPolicyAccess)
                        mPoliciesConsoleCanAccess.Sort(pComparison)
                        pComparison = Nothing

                        ' Clears only the local parameter; the list and the caller still refer to
                        ' the object.
                        p_PolicyAccess = Nothing

                        Return True

                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    Return False
                End Function


                ''' <summary> Adds a policy that the current console/object has access to </summary>
                Public Function AddPolicyAccess(ByVal p_SerialisedPolicy As String) As Boolean

                    ' Deserialises one clsPolicyAccess from text. A result of Nothing gives False;
                    ' otherwise the object overload decides. Exceptions from DeSerialise are not
                    ' caught here.
                    Dim pPolicyAccessToAdd As New clsPolicyAccess
                    pPolicyAccessToAdd = CType(clsXMLSerialise.DeSerialise(p_SerialisedPolicy, pPolicyAccessToAdd.GetType), clsPolicyAccess)

                    If pPolicyAccessToAdd Is Nothing = True Then Return False

                    Return AddPolicyAccess(pPolicyAccessToAdd)

                End Function


                ''' <summary>
                ''' Removes a policy access instance
                ''' </summary>
                ''' <param name="pPolicyName">The policy to remove</param> 
                Public Function RemovepolicyAccess(ByVal pPolicyName As String) As Boolean

                    ' Same contract as RemoveGroupAccess: the first case-insensitive match is
                    ' removed, and the result is True whether or not a match was found.
                    Try

                        For a = 0 To mPoliciesConsoleCanAccess.Count - 1

                            If String.Compare(mPoliciesConsoleCanAccess(a).PolicyName, pPolicyName, True) = 0 Then
                                mPoliciesConsoleCanAccess.RemoveAt(a)
                                Return True
                            End If

                        Next

                        Return True

                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    Return False

                End Function

                ''' <summary>
                ''' Same rules as EditGroupAccessName, applied to policies, including case-sensitive
                ''' matching and False when the new name already exists.
                ''' </summary>
                Public Function EditPolicyAccessName(ByVal pOldPolicyName As String, ByVal pNewPolicyName As String) As Boolean

                    Try

                        ' Check to see if a Policy with pNewPolicyName already exists
                        For x = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(x).PolicyName, pNewPolicyName) = 0 Then
                                Return False
                            End If
                        Next

                        For x = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess(x).PolicyName, pOldPolicyName) = 0 Then
                                ' Only PolicyName changes, and the access values move with the
                                ' entry. The list is re-sorted because its order depends on the
                                ' name.
                                mPoliciesConsoleCanAccess(x).PolicyName = pNewPolicyName

                                Dim pComparison As Comparison(Of clsPolicyAccess) = New Comparison(Of clsPolicyAccess)(AddressOf SortPolicyAccess)
                                mPoliciesConsoleCanAccess.Sort(pComparison)
                                pComparison = Nothing

                                Return True
                            End If
                        Next

                        Return True

                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch ex2 As Exception

                        End Try
                    End Try

                    Return False
                End Function

#End Region


                ''' <summary>
                ''' Comparison used by List.Sort for groups. Nothing sorts before any entry, names
                ''' otherwise compare ignoring case, and an Entire Network group goes ahead of the
                ''' rest.
                ''' </summary>
                Private Function SortGroupsAccess(ByVal x As clsGroupsAccess, ByVal y As clsGroupsAccess) As Integer

                    If x Is Nothing Then

                        If y Is Nothing Then
                            ' If x is null and y is null, they're  equal.  
                            Return 0
                        Else
                            ' If x is null and y is not null, y is greater.  
                            Return -1
                        End If

                    Else

                        ' If x is not null...

                        If y Is Nothing Then
                            ' ...and y is null, x is greater.
                            Return 1
                        Else
                            ' ...and y is not null, compare the   
                            ' names of the groups.  
                            Dim retval As Integer = String.Compare(x.GroupName, y.GroupName, True)

                            ' When the names differ and one of them is the Entire Network
                            ' group, that group is moved ahead. Option Compare Text makes
                            ' the = test ignore case.
                            If retval <> 0 Then
                                If x.GroupName = "Entire Network" Then
                                    retval = -1
                                ElseIf y.GroupName = "Entire Network" Then
                                    retval = 1
                                End If
                            End If

                            ' Example: for x = "Admin" and y = "Entire Network", the name
                            ' comparison gives a negative value, but y is Entire Network, so 1 is
                            ' returned and Admin sorts after it.
                            Return retval

                        End If

                    End If

                End Function

                ''' <summary>
                ''' Policy counterpart of SortGroupsAccess, except that the lead rule tests a name
                ''' prefix rather than an exact name.
                ''' </summary>
                Private Function SortPolicyAccess(ByVal x As clsPolicyAccess, ByVal y As clsPolicyAccess) As Integer

                    If x Is Nothing Then

                        If y Is Nothing Then
                            ' If x is null and y is null, they're  equal.  
                            Return 0
                        Else
                            ' If x is null and y is not null, y is greater.  
                            Return -1
                        End If

                    Else

                        ' If x is not null...

                        If y Is Nothing Then
                            ' ...and y is null, x is greater.
                            Return 1
                        Else
                            ' ...and y is not null, compare the   
                            ' names of the policies.  
                            Dim retval As Integer = String.Compare(x.PolicyName, y.PolicyName, True)

                            ' Example: "<entire network A" against "Accounts" returns -1 whatever
                            ' the plain comparison gave. When both names carry the prefix, the
                            ' plain case-insensitive result stands.
                            If retval <> 0 Then
                                ' 15 is the length of "<Entire Network", so any policy name
                                ' starting with that text, in any case, is moved ahead of
                                ' names without it.
                                If Left(x.PolicyName, 15) = "<Entire Network" And Left(y.PolicyName, 15) <> "<Entire Network" Then
                                    retval = -1
                                ElseIf Left(y.PolicyName, 15) = "<Entire Network" And Left(x.PolicyName, 15) <> "<Entire Network" Then
                                    retval = 1
                                End If
                            End If

                            Return retval

                        End If

                    End If

                End Function


                ''' <summary>
                ''' Gives the index of the first group whose name matches, ignoring case, or -1 when
                ''' none matches; an exception also gives -1, silently.
                ''' </summary>
                Private Function GetGroupCanAccessID(ByVal pGroupName As String) As Integer

                    Try

                        For x = 0 To mGroupsConsoleCanAccess.Count - 1
                            If String.Compare(mGroupsConsoleCanAccess.Item(x).GroupName, pGroupName, True) = 0 Then
                                Return x
                            End If
                        Next

                    Catch ex As Exception

                    End Try

                    Return -1

                End Function

                ''' <summary>
                ''' Policy index lookup used by GetPolicyAccessInstance. It returns -1 for no match
                ''' or a swallowed exception, which is why callers test for &gt; -1.
                ''' </summary>
                Private Function GetPolicyCanAccessID(ByVal pPolicyName As String) As Integer

                    Try

                        For x = 0 To mPoliciesConsoleCanAccess.Count - 1
                            If String.Compare(mPoliciesConsoleCanAccess.Item(x).PolicyName, pPolicyName, True) = 0 Then
                                Return x
                            End If
                        Next

                    Catch ex As Exception

                    End Try

                    Return -1

                End Function


                ''' <summary>
                ''' Leaves every field at its initial value and sets no
                ''' m_ReferenceToApplicationData, so exceptions in the methods that log are caught
                ''' but not logged.
                ''' </summary>
                Public Sub New()

                End Sub

                ' Non Default initialise
                Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData, Optional ByVal pSetupForNoAccessRights As Boolean = False)

                    MyBase.New()

                    ' Stores the application data used for debug logging. Without
                    ' pSetupForNoAccessRights, all other fields keep the values they were
                    ' initialised with.
                    m_ReferenceToApplicationData = pReferenceToApplicationData

                    ' Only the feature flags and settings below are reset; the group and policy
                    ' lists are left as they are.
                    If pSetupForNoAccessRights = True Then
                        mAllowedToAddGroups = False
                        mAllowedToAddPolicies = False
                        mAllowedToLockScreens = False
                        mAllowedToRemoteControlWorkstations = False
                        mAllowedToRemoteControlConsoles = False
                        mAllowedToBroadcastScreen = False
                        mAllowedToRecordScreens = False
                        mAllowedToSendFiles = False
                        mAllowedToSendMessages = False
                        mAllowedToRunFilesAndWebsites = False
                        mAllowedToAskQuestions = False
                        mAllowedToHostChatForums = False
                        mAllowedToPowerOnComputers = False
                        mAllowedToPowerOffComputers = False
                        mAllowedToLogonComputers = False
                        mAllowedToLogOffComputers = False
                        mAllowedToRestartComputers = False
                        mAllowedToChangeNetworkPasswords = False
                        mAllowedToDisableNetworkAccounts = False
                        mAllowedToSendMimicScripts = False
                        mAllowedToRemoteCommandPrompt = False
                        mAllowedToDisableInternet = False
                        mAllowedToDisablePrinters = False
                        mAllowedToMuteSound = False
                        mAllowedToDisableUSBDrives = False
                        mAllowedToAccessScreenShot = False
                        mAllowedToSendTasks = False
                        mAllowedToLockWindows = False
                        mAllowedToUnlockWindows = False
                        m_ShowGeneralWorkstationAlerts = False
                        m_ShowRequestAssistanceAlerts = False
                        m_ShowViolationAlerts = False
                        mAllowedToAudioConference = False
                        mAllowedToExamPeople = False
                        mAllowedToRemoteFileSearch = False
                        mAllowedToRemoteTaskManager = False
                        mAllowedToRemoteDeployMSi = False
                        mAllowedToAdminYouID = False
                        mAllowedToSoftwareLicence = False

                        ' These three fields hold an AccessType rather than a Boolean, so NoAccess
                        ' is their off value.
                        mAllowedToAccessLogViewer = AccessType.NoAccess
                        mAllowedToAccessInventory = AccessType.NoAccess
                        mAllowedToAccessPrinterCredits = AccessType.NoAccess

                        ' Assigning Nothing gives each of these fields its type's default value
                        ' rather than a chosen one.
                        m_MustEnterTaltetraPasswordToAccessConsole = Nothing
                        m_BasicConsole = Nothing

                        m_SpecialPrivilege_BypassRemoteControlSecurity = Nothing
                        m_SpecialPrivilege_RemoveRemoteControl = Nothing
                        m_SpecialPrivilege_ConfirmOnRemoteControl = Nothing

                    End If

                End Sub

            End Class

        End Class

    End Class
    
End Class
