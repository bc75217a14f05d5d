Option Compare Text
Imports System.Threading
Imports System.Management
Imports System.Security.Cryptography
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class clsApplicationData

    ''' <summary>
    ''' Speciality class containing a way to quickly Add/Delete items through the application without users feeling the lag *and* get the information
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class clsGroups

        Partial Public Class clsGroup

            ''' <summary>
            ''' Check to see if current user/computer is in exemption list
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Private Function IsUserExemptFromGroup(ByVal pGroupMembers As List(Of clsGroupMember), ByVal pComputerName As String, ByVal pUserName As String, ByVal pADGroups As List(Of String), ByVal pIPAddress As List(Of String), ByVal pMACAddress As List(Of String), ByVal pOperatingSystem As String, ByVal pTaltetraVersion As String, ByVal pFullName As String, ByVal p_HostName As String, ByVal p_WindowsSessionID As String, p_TypeOfClient As String) As Boolean
                Try
                    Dim xExemptGroup As String = ""
                    Dim xList As New List(Of String)

                    For Each xMember As clsGroupMember In pGroupMembers
                        If xMember Is Nothing Then Continue For

                        'is this an exception?
                        If Not String.IsNullOrEmpty(xMember.MemberName) AndAlso xMember.MemberName.Substring(0, 1) = "!" Then
                            xExemptGroup = xMember.MemberName.Substring(1, xMember.MemberName.Length - 1)

                            'ok Group name
                            xList = Nothing
                            xList = New List(Of String)

                            'what filter is it ?
                            Select Case xMember.MemberFilterType
                                Case FilterType.AD_Group
                                    'In this...must be real time as the delayed lookup method could take up to 2 mins which is too long (and worse for Terminal Servers)
                                    xList = pADGroups

                                Case FilterType.Computer_Name
                                    xList.Add(pComputerName)

                                Case FilterType.Full_Name
                                    xList.Add(pFullName)

                                Case FilterType.Taltetra_Version
                                    xList.Add(pTaltetraVersion)

                                Case FilterType.IP_Address
                                    'get the current computers IP's
                                    If pIPAddress IsNot Nothing Then xList = New List(Of String)(pIPAddress.ToArray)

                                Case FilterType.MAC_Address
                                    'get the current computers MAC addresses
                                    xList = pMACAddress

                                Case FilterType.Operating_System
                                    xList.Add(pOperatingSystem)

                                Case FilterType.Username
                                    xList.Add(pUserName)

                                Case FilterType.Host_Name
                                    xList.Add(p_HostName)

                                Case FilterType.Windows_Session_ID
                                    xList.Add(p_WindowsSessionID)

                            End Select

                            'setup the comparison method
                            If xMember.CompareType = CompareType.CompareNone Then xMember.CalculateCompareMethod()

                            ' A filter type not listed above leaves xList as the empty list
                            ' made above, so that member can never match.
                            If xList IsNot Nothing Then
                                For Each xEntry As String In xList
                                    ' Empty or Nothing entries are skipped so a blank value
                                    ' can never match.
                                    If Not String.IsNullOrEmpty(xEntry) Then
                                        'compare
                                        Select Case xMember.CompareType
                                            Case CompareType.CompareEquals
                                                If String.Compare(xEntry.ToUpper, xMember.MemberNameToCompare, False) = 0 Then
                                                    Return True
                                                End If
                                            Case CompareType.CompareIndexOf
                                                If xEntry.ToUpper.IndexOf(xMember.MemberNameToCompare, StringComparison.Ordinal) > -1 Then
                                                    Return True
                                                End If
                                            Case CompareType.CompareLike
                                                ' Option Compare Text at the top of the file makes
                                                ' Like case-insensitive. The Equals and IndexOf
                                                ' branches compare case-sensitively (ignoreCase
                                                ' False, Ordinal), so for those a match needs
                                                ' MemberNameToCompare in upper case.
                                                If xEntry.ToUpper Like xMember.MemberNameToCompare Then
                                                    Return True
                                                End If
                                            Case CompareType.CompareIndexOfZero
                                                If xEntry.ToUpper.IndexOf(xMember.MemberNameToCompare, StringComparison.Ordinal) = 0 Then
                                                    Return True
                                                End If
                                        End Select

                                    End If

                                Next
                            End If
                        End If
                    Next

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try
                    Return False
                End Try

            End Function

            ''' <summary>
            ''' Check group object for setting specified, return string of setting type or string empty if no setting found
            ''' </summary>
            ''' <param name="pSetting"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function isGroupSettingSet(ByVal pSetting As GroupSettingType) As String
                Try
                    ' Group settings live in a policy named "<GroupName Settings List>". If no
                    ' such policy exists, the empty string is returned.
                    Dim xPol As clsPolicies.clsPolicy = m_ReferenceToApplicationData.Policies.GetPolicyDetails("<" & m_GroupNameAndType.GroupName & " Settings List>", -1)

                    If xPol IsNot Nothing Then
                        For Each xSetting As clsPolicies.clsPolicy.clsSettingListItem In xPol.SettingsList
                            If xSetting.SettingType = pSetting Then
                                ' Only DenyRemoteViewingAndControl reports its parameter.
                                ' Values 0 to 3 give a detailed answer; any other value falls
                                ' through to a plain "Yes".
                                If xSetting.SettingType = GroupSettingType.DenyRemoteViewingAndControl Then
                                    Select Case xSetting.SettingParamaters
                                        Case "0" 'allow all connections
                                            Return "Yes (Allow)"
                                        Case "1"
                                            Return "Yes (Deny)"
                                        Case "2"
                                            Return "Yes (Auto Allow after timeout)"
                                        Case "3"
                                            Return "Yes (Auto Deny after timeout)"
                                        Case Else
                                            'just report as yes
                                    End Select
                                End If
                                ' The first setting of the requested type decides the result,
                                ' and later duplicates are ignored.
                                Return "Yes"
                            End If
                        Next xSetting

                    End If

                    ' An empty string means both "not set" and "lookup failed", so callers
                    ' cannot tell the two apart.
                    Return ""

                Catch ex As Exception
                    Return ""
                End Try

            End Function

            ''' <summary>
            ''' Does exactly what it says on the tin - just name is different
            ''' </summary>
            ''' <param name="PolicyName"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function isGroupPolicy(ByVal PolicyName As String) As Boolean
                Try
                    For Each xPolicy As clsGroupPolicy In m_GroupPolicies
                        ' With Option Compare Text, this = compares names case-insensitively.
                        If xPolicy.PolicyName = PolicyName Then
                            Return True
                        End If
                    Next
                Catch ex As Exception
                    ' If nothing matches, the function ends without a Return, which gives
                    ' False; an exception gives False as well.
                    Return False
                End Try
            End Function

            Public Function isGroupPolicyActiveNow(ByVal p_PolicyName As String, ByVal p_TaltetraTimeNow As Integer) As Boolean
                Dim i As Integer, j As Integer

                Try
                    'waiting for this code to cause problems! If the group settings are removed then the child class has been created but does not have any parent so stops?
                    If m_GroupPolicies Is Nothing Then Exit Function

                    For i = 0 To m_GroupPolicies.Count - 1

                        ' Only the first policy with this name is checked. A state not handled
                        ' below lets the loop go on and can end in False.
                        If String.Compare(m_GroupPolicies(i).PolicyName, p_PolicyName, True) = 0 Then

                            Select Case m_GroupPolicies(i).PolicyStatus
                                Case PolicyState.Enabled
                                    Return True
                                ' A Scheduled policy with no schedules is never active.
                                Case PolicyState.Scheduled

                                    'for each schedule, check if it is between now
                                    For j = 0 To (m_GroupPolicies(i).PolicySchedules.Count - 1)

                                        ' StartTime is inclusive and EndTime is exclusive.
                                        ' With a schedule of 900 to 1000, a time of 900 is
                                        ' active and 1000 is not, so back-to-back schedules
                                        ' never both match.
                                        If m_GroupPolicies(i).PolicySchedules(j).StartTime <= p_TaltetraTimeNow And m_GroupPolicies(i).PolicySchedules(j).EndTime > p_TaltetraTimeNow Then
                                            Return True
                                        End If
                                    Next

                                    Return False
                                Case PolicyState.Disabled
                                    Return False
                            End Select

                        End If
                    Next
                Catch ex As Exception
                    Try
                        ' Errors are logged and the function then returns False. A failure
                        ' while logging is swallowed so it cannot escape.
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
            End Function

            ''' <summary>
            ''' Adds a new group member with the specified name/filter, by Default the removal time an reeason are set to null
            ''' </summary>
            ''' <param name="pMemberName">Member Name</param>
            ''' <param name="pFilterType"></param>
            ''' <param name="pRemoveAt"></param>
            ''' <param name="pReasonAddedToGroup"></param>
            ''' <returns>True if success, False if failure (likely as already exists in group)</returns>
            ''' <remarks></remarks>
            Public Function AddGroupMember(ByVal pMemberName As String, ByVal pFilterType As FilterType, Optional ByVal pRemoveAt As Integer = -1, Optional ByVal pReasonAddedToGroup As String = "") As Boolean
                Dim xGroupMember As New clsGroupMember
                xGroupMember.MemberName = pMemberName
                xGroupMember.MemberFilterType = pFilterType
                ' -1 is the default removal time used when none is given.
                xGroupMember.MemberRemoveAtTime = pRemoveAt
                xGroupMember.MemberWhyAdded = pReasonAddedToGroup
                Return AddGroupMember(xGroupMember)
            End Function

            ''' <summary>
            ''' Adds a group member (one User name/computer name or ad group) to target list
            ''' </summary>
            ''' <param name="pSerialisedMemberDetails">Serialised clsGroup/clsGroupMember</param>
            ''' <returns>True if success, False if failure (likely as already exists in group)</returns>
            ''' <remarks></remarks>
            Public Function AddGroupMember(ByVal pSerialisedMemberDetails As String) As Boolean
                Try
                    Dim xMember As New clsGroupMember
                    ' A failed deserialise is not logged; it only returns False.
                    xMember = clsXMLSerialise.DeSerialise(pSerialisedMemberDetails, xMember.GetType)
                    Return AddGroupMember(xMember)
                Catch ex As Exception
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Adds group member (filled class object filled out) to master group
            ''' </summary>
            ''' <param name="pMember">clsGroupMember</param>
            ''' <returns>True if success, False if failure</returns>
            ''' <remarks>Also sorts the member list again</remarks>
            Public Function AddGroupMember(ByVal pMember As clsGroupMember) As Boolean
                Try
                    'is it already in the list ?
                    For xcnt As Integer = m_GroupMembers.Count - 1 To 0 Step -1
                        If m_GroupMembers(xcnt) Is Nothing Then
                            m_GroupMembers.RemoveAt(xcnt)
                        Else
                            ' Names are compared case-insensitively, so "PC01" and "pc01"
                            ' count as the same member.
                            If String.Compare(m_GroupMembers(xcnt).MemberName, pMember.MemberName, True) = 0 Then
                                'problem - already here!
                                Return False
                            End If
                        End If
                    Next

                    ' The caller's object is stored itself, not copied. Clearing pMember only
                    ' clears this ByVal parameter, not the caller's reference.
                    m_GroupMembers.Add(pMember)
                    pMember = Nothing

                    Dim xsortmethod As New Comparison(Of clsGroupMember)(AddressOf SortGroupMembers)
                    m_GroupMembers.Sort(xsortmethod)
                    xsortmethod = Nothing

                    'flag changes
                    m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return False
            End Function

            ''' <summary>
            ''' Remove all group members from the target list
            ''' </summary>
            ''' <returns>True if members were removed, False if there were none or on failure</returns>
            ''' <remarks></remarks>
            Public Function RemoveGroupMemberALL() As Boolean
                Try

                    ' An empty list returns False and does not flag changes; an exception also
                    ' returns False, with nothing logged.
                    If m_GroupMembers.Count > 0 Then
                        m_GroupMembers.Clear()
                        'flag changes
                        m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                        Return True
                    End If
                Catch ex As Exception

                End Try
                Return False
            End Function

            Public Function RemoveGroupMember(ByVal pMemberName As String) As Boolean
                Try

                    ' Walking backwards keeps RemoveAt from skipping entries. AddGroupMember
                    ' rejects duplicate names, so stopping at the first match leaves no copies
                    ' behind.
                    For xcnt As Integer = m_GroupMembers.Count - 1 To 0 Step -1
                        If m_GroupMembers(xcnt) Is Nothing Then

                            'this cannot happen?, here for legacy
                            m_GroupMembers.RemoveAt(xcnt)

                        ElseIf String.Compare(m_GroupMembers(xcnt).MemberName, pMemberName, True) = 0 Then
                            'found it - remove

                            m_GroupMembers.RemoveAt(xcnt)

                            'flag changes
                            m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True

                            Return True
                        End If

                    Next
                    Return False

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try
                End Try
                Return False

            End Function

            ''' <summary>
            ''' Adds a new policy to the group
            ''' </summary>
            ''' <param name="pSerialisedGroup">Serialised clsGroupPolicy</param>
            ''' <returns>True if success, False if failure (likely as already exists in group  - SHOULDN'T HAPPEN NOW)</returns>
            ''' <remarks></remarks>
            Public Function AddGroupPolicy(ByVal pSerialisedGroup As String) As Boolean

                Try
                    Dim xPolicy As New clsGroupPolicy
                    xPolicy = clsXMLSerialise.DeSerialise(pSerialisedGroup, xPolicy.GetType)

                    'add reference to application data
                    xPolicy.SetReferenceToApplicationData(m_ReferenceToApplicationData)

                    Return AddGroupPolicy(xPolicy)
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Adds a full group policy setting (name, state, schedule) to this group
            ''' </summary>
            ''' <param name="pGroupPolicy">clsGroupPolicy class containing group settings</param>
            ''' <returns>True if success, False on failure</returns>
            ''' <remarks>An existing policy of the same name is replaced</remarks>
            Public Function AddGroupPolicy(ByVal pGroupPolicy As clsGroupPolicy) As Boolean
                Try
                    'does the policy already exist?
                    Dim xExistingNode As Integer = GetIDofGroupPolicy(pGroupPolicy.PolicyName)
                    If xExistingNode = -1 Then
                        'new entry
                        m_GroupPolicies.Add(pGroupPolicy)
                    Else
                        ' A policy with the same name is replaced in place rather than added
                        ' again, so each name appears at most once.
                        m_GroupPolicies(xExistingNode) = pGroupPolicy
                    End If

                    pGroupPolicy = Nothing

                    Dim xsortmethod As New Comparison(Of clsGroupPolicy)(AddressOf SortGroupPolicies)
                    ' The list is sorted again after every add or replace, as it is after a
                    ' rename.
                    m_GroupPolicies.Sort(xsortmethod)
                    xsortmethod = Nothing

                    'flag changes
                    m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return False
            End Function

            ''' <summary>
            ''' Adds a policy to the group along with a schedule for when it should be active
            ''' </summary>
            ''' <param name="pPolicyName">Name of the policy</param>
            ''' <param name="pPolicyState">Whether enabled/disabled/scheduled</param>
            ''' <param name="pPolicySchedules">Schedule for when the policy can run</param>
            ''' <returns>True if success</returns>
            ''' <remarks></remarks>
            Public Function AddGroupPolicy(ByVal pPolicyName As String, ByVal pPolicyState As PolicyState, Optional ByVal pPolicySchedules As List(Of clsGroupPolicy.clsGroupPolicySchedule) = Nothing) As Boolean
                Try
                    Dim xPolicy As New clsGroupPolicy
                    'add reference to application data
                    xPolicy.SetReferenceToApplicationData(m_ReferenceToApplicationData)

                    xPolicy.PolicyName = pPolicyName
                    xPolicy.PolicyStatus = pPolicyState
                    xPolicy.PolicySchedules = pPolicySchedules

                    ' A Nothing schedule list is replaced with an empty one so the schedule
                    ' loop in isGroupPolicyActiveNow can read Count. A list that is passed in
                    ' is stored as it is, not copied.
                    If xPolicy.PolicySchedules Is Nothing Then xPolicy.PolicySchedules = New List(Of clsGroupPolicy.clsGroupPolicySchedule)

                    Return AddGroupPolicy(xPolicy)

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Remove a policy from the group (if exists)
            ''' </summary>
            ''' <param name="pPolicyName">Policy to remove</param>
            ''' <returns>True if success, False if failure</returns>
            ''' <remarks></remarks>
            Public Function RemoveGroupPolicy(ByVal pPolicyName As String) As Boolean
                Try
                    'find the search policy
                    Dim xIndex As Integer = GetIDofGroupPolicy(pPolicyName)
                    If xIndex > -1 Then
                        ' Only an existing policy is removed and flagged. An unknown name
                        ' returns False and leaves the save flag alone.
                        m_GroupPolicies.RemoveAt(xIndex)
                        'flag changes
                        m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try
                End Try
                Return False
            End Function

            ''' <summary>
            ''' Rename a group policy
            ''' </summary>
            ''' <param name="pOldPolicyName"></param>
            ''' <param name="pNewPolicyName"></param>
            ''' <returns>True if success, False if failure (the policy to change does not exist or the new policy name is already being used)</returns>
            ''' <remarks></remarks>
            Public Function RenameGroupPolicy(ByVal pOldPolicyName As String, ByVal pNewPolicyName As String) As Boolean
                Try
                    'find the search policy
                    Dim xIndex As Integer = GetIDofGroupPolicy(pOldPolicyName)
                    If xIndex > -1 Then

                        'check for an existing replacement
                        Dim xGroupPolIndex As Integer = GetIDofGroupPolicy(pNewPolicyName)
                        ' Renaming a policy to its own current name finds itself here and
                        ' returns False. GetIDofGroupPolicy decides whether a change of case
                        ' alone counts as the same name.
                        If xGroupPolIndex = -1 Then
                            m_GroupPolicies(xIndex).PolicyName = pNewPolicyName

                            Dim xsortmethod As New Comparison(Of clsGroupPolicy)(AddressOf SortGroupPolicies)
                            m_GroupPolicies.Sort(xsortmethod)
                            xsortmethod = Nothing

                            'flag changes
                            m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                            Return True
                        End If

                    End If

                    Return False

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try
                End Try
                Return False
            End Function

            ''' <summary>
            ''' Change the state of the named policy
            ''' </summary>
            ''' <param name="pGroupPolicy">Name of the policy</param>
            ''' <param name="pNewState">New state to use</param>
            ''' <returns>True if success, False if failure - no such policy</returns>
            ''' <remarks></remarks>
            Public Function EditGroupPolicyState(ByVal pGroupPolicy As String, ByVal pNewState As PolicyState) As Boolean
                Try
                    'get the relevant policy name
                    Dim xIndex As Integer = GetIDofGroupPolicy(pGroupPolicy)
                    If xIndex > -1 Then

                        ' Only the state changes here; the schedules stay as they are, and the
                        ' list is not sorted again.
                        m_GroupPolicies(xIndex).PolicyStatus = pNewState

                        'flag changes
                        m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True

                        Return True

                    End If
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return False
            End Function

            Public Function SetGroupMemberClassroomPositions(pSerialisedMembersDetails As String) As Boolean
                Try

                    Dim xGroupMembers As New List(Of clsGroupMemberPosition)

                    xGroupMembers = clsXMLSerialise.DeSerialise(pSerialisedMembersDetails, xGroupMembers.GetType)

                    ' The whole list is replaced. If deserialising throws, the old positions
                    ' are kept and False is returned.
                    m_GroupMemberPositions = xGroupMembers

                    'flag changes
                    m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True

                    xGroupMembers = Nothing

                    Return True
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return False
            End Function

            Public Function SetGroupMemberClassroomPosition(pSerialisedMemberDetails As String) As Boolean
                Try

                    Dim xGroupMember As New clsGroupMemberPosition
                    xGroupMember = clsXMLSerialise.DeSerialise(pSerialisedMemberDetails, xGroupMember.GetType)

                    Return SetGroupMemberClassroomPosition(xGroupMember)
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return False
            End Function

            Public Function SetGroupMemberClassroomPosition(pGroupMember As clsGroupMemberPosition) As Boolean
                Try

                    'is it already in the list ?
                    For xcnt As Integer = 0 To m_GroupMemberPositions.Count - 1
                        If String.Compare(m_GroupMemberPositions(xcnt).MemberName, pGroupMember.MemberName, True) = 0 Then
                            ' Only the coordinates are copied into the existing entry. Any
                            ' other field on pGroupMember is ignored for a member already
                            ' placed.
                            m_GroupMemberPositions(xcnt).Xpos = pGroupMember.Xpos
                            m_GroupMemberPositions(xcnt).Ypos = pGroupMember.Ypos

                            'flag changes
                            m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True

                            Return True
                        End If
                    Next

                    ' New positions are appended and not sorted. Name lookups here scan the
                    ' whole list, so the order does not matter to them.
                    m_GroupMemberPositions.Add(pGroupMember)
                    pGroupMember = Nothing

                    'flag changes
                    m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return False
            End Function

            Public Function SetGroupMemberClassroomPosition(pMemberName As String, Xpos As Integer, Ypos As Integer) As Boolean
                Try

                    Dim xMapMember As New clsGroupMemberPosition
                    xMapMember.MemberName = pMemberName
                    xMapMember.Xpos = Xpos
                    xMapMember.Ypos = Ypos

                    Return SetGroupMemberClassroomPosition(xMapMember)

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return False
            End Function

            Public Function GetGroupMemberClassroomPosition(pMemberName As String) As clsGroupMemberPosition
                Try
                    For xCnt As Integer = 0 To m_GroupMemberPositions.Count - 1
                        If String.Compare(m_GroupMemberPositions(xCnt).MemberName, pMemberName, True) = 0 Then
                            ' The stored object itself is returned. A caller that changes Xpos
                            ' or Ypos changes the list directly, without ChangesNeedSaving
                            ' being set.
                            Return m_GroupMemberPositions(xCnt)
                        End If
                    Next

                    ' When nothing is found, a new position with an empty name and -1, -1
                    ' comes back, never Nothing, so callers test the values rather than for
                    ' Nothing.
                    Return New clsGroupMemberPosition("", -1, -1)

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch exx As Exception

                    End Try

                End Try
                Return New clsGroupMemberPosition("", -1, -1)
            End Function

            Public Function GroupMemberPositionsAsString() As String
                ' This serialises the current list, whatever it holds, with no error handling
                ' here.
                Return clsXMLSerialise.Serialise(m_GroupMemberPositions)
            End Function

            Public Function SetBackgroundImageFromFile(p_FileLocation As String) As Boolean
                Try
                    'store the image

                    Dim xImageData As String = LoadImageFromDiskIntoString(p_FileLocation)
                    'the above method returns length of 0 if problem with image so...
                    If xImageData IsNot Nothing AndAlso xImageData.Length > 0 Then
                        m_GroupBackgroundImage = xImageData
                        'flag changes
                        m_ReferenceToApplicationData.Groups.ChangesNeedSaving = True
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    'failed to load, will return false below
                End Try
                Return False
            End Function

            Public Function SetBackgroundImage(p_ImageData As String) As Boolean
                Try
                    'store the image
                    m_GroupBackgroundImage = p_ImageData
                    'flag changes
                    m_ReferenceToApplicationData.Groups.ChangesNeedSaving = True
                    Return True
                Catch ex As Exception
                    'failed to store, will return false below
                End Try
                Return False
            End Function

        End Class
    End Class
End Class
