' Keeps the in-memory list of groups: it removes and renames groups, expires timed group members,
' finds a group by name and hashes the serialised groups after changes. Removing or renaming a
' group also updates the five policy lists tied to its name ("<name Block List>", Action,
' Settings, Allow, White) and the console access rights. Every path that changes the list sets
' m_ChangesNeedSaving, and GenerateGroupMD5Hash later reads that flag to rebuild the cached text
' and its MD5. The nested clsGroup holds one group's settings, user counters and member filters,
' and its isUserInGroup decides whether a client matches any member filter. Option Compare Text
' makes the plain = and Like comparisons in this file case-insensitive.
Option Compare Text
Imports System.Collections.Generic
Imports ApplicationDataDLL.clsApplicationData.clsSocuSnoops.clsSocuSnoopItem
Imports System.ServiceProcess
Imports System.Xml.XPath
Imports System.Drawing
Imports System.Net.Sockets

Partial Public Class clsApplicationData
    Partial Public Class clsGroups
        ''' <summary>
        ''' Dirty flag for the group list. The methods below that change groups set it, and
        ''' GenerateGroupMD5Hash clears it once it has rebuilt the cache and hash.
        ''' </summary>
        Private m_ChangesNeedSaving As Boolean = False
        ''' <summary>
        ''' The groups, kept in SortGroups order after a rename. Indexes returned by
        ''' GetGroupIDFromName are positions in this list, so they go stale after any remove or
        ''' rename.
        ''' </summary>
        Private m_Groups As List(Of clsGroup) = New List(Of clsGroup)
        ''' <summary>
        ''' MD5 of m_GroupsCacheAsString, recomputed only when m_ChangesNeedSaving was set.
        ''' </summary>
        Private m_GroupsMD5Hash As String = ""
        ''' <summary>
        ''' Serialised form of this object, Base64-compressed when CompressApplicationData is True.
        ''' It is emptied after hashing when the client-application flag is set.
        ''' </summary>
        Private m_GroupsCacheAsString As String = ""
        Private m_SystemPolices As String() = {"DRUGS", "GAMBLING", "HACKING", "PORN", "RACISM", "VIOLENCE"}
        ''' <summary>
        ''' When True, GenerateGroupMD5Hash keeps only the hash and drops the serialised text.
        ''' </summary>
        Private m_ApplicationIsTaltetraClientApplication As Boolean = False
        Private m_LockObject As Object = New Object

        ''' <summary>
        ''' Removes the first group whose name matches case-insensitively, regardless of its type.
        ''' It then removes that group's five named policy lists and its entries in the console
        ''' access rights, and marks both policies and groups as changed. It returns False when no
        ''' group matches or when any step throws; steps done before the exception stay applied.
        ''' </summary>
        Public Function RemoveGroup(ByVal pGroupName As String) As Boolean
            Try
                ' Returning straight after RemoveAt keeps the loop from reading past the shortened
                ' list.
                For I As Integer = 0 To m_Groups.Count - 1
                    If String.Compare(m_Groups(I).GroupNameAndType.GroupName, pGroupName, True) = 0 Then
                        m_Groups.RemoveAt(I)
                        m_ReferenceToApplicationData.m_Policies.RemovePolicy("<" & pGroupName & " Block List" & ">")
                        m_ReferenceToApplicationData.m_Policies.RemovePolicy("<" & pGroupName & " Action List" & ">")
                        m_ReferenceToApplicationData.m_Policies.RemovePolicy("<" & pGroupName & " Settings List" & ">")
                        m_ReferenceToApplicationData.m_Policies.RemovePolicy("<" & pGroupName & " Allow List" & ">")
                        m_ReferenceToApplicationData.m_Policies.RemovePolicy("<" & pGroupName & " White List" & ">")
                        m_ReferenceToApplicationData.m_TaltetraSettings.ConsoleAccessRights.RemoveGroupFromAllAccessRights(pGroupName)
                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        m_ChangesNeedSaving = True
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                Catch exx As Exception

                End Try
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Renames a computer or user group and carries the new name into the group's own policy
        ''' references, the console access rights and the global policy lists. It returns False if
        ''' the old name is not found, the group is of another type, or the new name is already
        ''' taken.
        ''' </summary>
        Public Function RenameGroup(ByVal pOldGroupName As String, ByVal pNewGroupName As String) As Boolean
            Try
                For iRow As Integer = 0 To m_Groups.Count - 1
                    ' With Option Compare Text this = ignores case, as does the duplicate check
                    ' below. So renaming "Sales" to "SALES" returns False, because the group
                    ' itself matches the new name.
                    If m_Groups.Item(iRow).GroupNameAndType.GroupName = pOldGroupName Then
                        If m_Groups(iRow).GroupNameAndType.GroupType = GroupType.ComputerGroup Or m_Groups(iRow).GroupNameAndType.GroupType = GroupType.UserGroup Then
                        Else
                            Return False
                        End If
                        For I As Integer = 0 To m_Groups.Count - 1
                            If m_Groups(I).GroupNameAndType.GroupName = pNewGroupName Then Return False
                        Next
                        ' The reference is taken before sorting, because after Sort the group may
                        ' sit at a different index than iRow.
                        Dim renamedGroup As clsGroup = m_Groups.Item(iRow)
                        m_Groups.Item(iRow).GroupNameAndType.GroupName = pNewGroupName
                        Dim comp As Comparison(Of clsGroup) = AddressOf SortGroups
                        m_Groups.Sort(comp)
                        comp = Nothing
                        ' These calls use the names captured in the parameters, so they still work
                        ' after GroupName has been overwritten.
                        renamedGroup.RenameGroupPolicy("<" & pOldGroupName & " Block List>", "<" & pNewGroupName & " Block List>")
                        renamedGroup.RenameGroupPolicy("<" & pOldGroupName & " Action List>", "<" & pNewGroupName & " Action List>")
                        renamedGroup.RenameGroupPolicy("<" & pOldGroupName & " Settings List>", "<" & pNewGroupName & " Settings List>")
                        renamedGroup.RenameGroupPolicy("<" & pOldGroupName & " White List>", "<" & pNewGroupName & " White List>")
                        renamedGroup.RenameGroupPolicy("<" & pOldGroupName & " Allow List>", "<" & pNewGroupName & " Allow List>")
                        m_ReferenceToApplicationData.m_TaltetraSettings.ConsoleAccessRights.EditGroupNameForAllAccessRights(pOldGroupName, pNewGroupName)
                        m_ReferenceToApplicationData.m_Policies.RenamePolicy("<" & pOldGroupName & " Block List>", "<" & pNewGroupName & " Block List>")
                        m_ReferenceToApplicationData.m_Policies.RenamePolicy("<" & pOldGroupName & " Action List>", "<" & pNewGroupName & " Action List>")
                        m_ReferenceToApplicationData.m_Policies.RenamePolicy("<" & pOldGroupName & " Settings List>", "<" & pNewGroupName & " Settings List>")
                        m_ReferenceToApplicationData.m_Policies.RenamePolicy("<" & pOldGroupName & " Allow List>", "<" & pNewGroupName & " Allow List>")
                        m_ReferenceToApplicationData.m_Policies.RenamePolicy("<" & pOldGroupName & " White List>", "<" & pNewGroupName & " White List>")
                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        m_ChangesNeedSaving = True
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                Catch exx As Exception

                End Try
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Deletes members whose removal time has passed and saves at once if any were deleted. It
        ''' returns True only in that case, and False when nothing was due or an exception occurred.
        ''' </summary>
        Public Function RemoveOutOfDateGroupMembers() As Boolean
            Try
                RemoveOutOfDateGroupMembers = False
                Dim iTimeValue As Integer = -1, sTimeValue As String = ""
                ' MemberRemoveAtTime is counted in whole minutes from this fixed reference moment;
                ' -1 means the member never expires.
                Dim sStaticDateTime As Date = DateConverter.ParseDate("2008-11-01 00:00:00", DateConverter.CalendarType.SystemCalendar)
                Dim list As New List(Of String)
                ' Despite its prefix, this is a Boolean that records whether any member was
                ' removed in any group.
                Dim iRemovedOrPendingRemove As Boolean = False
                For iGroupID As Integer = 0 To m_Groups.Count - 1
                    list.Clear()
                    For I As Integer = 0 To m_Groups(iGroupID).GroupMembers.Count - 1
                        If (m_Groups(iGroupID).GroupMembers(I) Is Nothing) Then Continue For
                        If (m_Groups(iGroupID).GroupMembers(I).MemberRemoveAtTime > -1) Then
                            ' The current time is turned into minutes only once per call, and only
                            ' when a timed member exists. For example, a member stamped 5000 is
                            ' removed once now is 5000 or more minutes past the reference.
                            If iTimeValue = -1 Then
                                ' The current moment is written as "yyyy-M-d HH:mm:ss" text and
                                ' parsed back by CDate, which truncates it to whole seconds.
                                sTimeValue = Year(Now) & "-" & Month(Now) & "-" & Day(Now) & " " & Format(TimeOfDay.Hour, "00") & ":" & Format(TimeOfDay.Minute, "00") & ":" & Format(TimeOfDay.Second, "00")
                                iTimeValue = DateDiff(DateInterval.Minute, sStaticDateTime, CDate(sTimeValue))
                            End If
                            If m_Groups(iGroupID).GroupMembers(I).MemberRemoveAtTime <= iTimeValue Then list.Add(m_Groups(iGroupID).GroupMembers(I).MemberName)
                        End If
                    Next
                    ' Names are gathered first and removed afterwards, so the GroupMembers list is
                    ' not changed while the loop above walks it.
                    For I As Integer = 0 To list.Count - 1
                        m_Groups(iGroupID).RemoveGroupMember(list.Item(I))
                    Next
                    If list.Count > 0 Then iRemovedOrPendingRemove = True
                Next

                If iRemovedOrPendingRemove = True Then
                    m_ChangesNeedSaving = True
                    ' SaveChanges runs straight away, so expired members are persisted by this
                    ' call and not left for a later save.
                    SaveChanges()
                    Return True
                End If

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                Catch exx As Exception

                End Try
            End Try
        End Function

        ''' <summary>
        ''' Recomputes the cached serialised groups and their MD5 only when the dirty flag is set;
        ''' otherwise it leaves the previous cache and hash unchanged.
        ''' </summary>
        Public Sub GenerateGroupMD5Hash()
            Try
                If m_ChangesNeedSaving = True Then
                    ' The flag is cleared before serialising. If serialising or hashing throws,
                    ' the flag stays False and the old cache and hash remain until the next change
                    ' sets it again.
                    m_ChangesNeedSaving = False
                    If m_ReferenceToApplicationData.CompressApplicationData = True Then
                        m_GroupsCacheAsString = clsUtils.CompressStringToBase64String((clsXMLSerialise.Serialise(Me)))
                    Else
                        m_GroupsCacheAsString = clsXMLSerialise.Serialise(Me)
                    End If
                    m_GroupsMD5Hash = clsUtils.GetMD5(m_GroupsCacheAsString)
                    ' The hash is computed before this, so it still reflects the full serialised
                    ' text even though the text itself is dropped.
                    If m_ApplicationIsTaltetraClientApplication = True Then m_GroupsCacheAsString = ""
                End If
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                Catch exx As Exception

                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Returns the index of the first group whose name matches case-insensitively, or -1 when
        ''' none matches or an exception occurs.
        ''' </summary>
        Public Function GetGroupIDFromName(ByVal pGroupName As String) As Integer
            Try
                For I As Integer = 0 To m_Groups.Count - 1
                    If String.Compare(m_Groups(I).GroupNameAndType.GroupName, pGroupName, True) = 0 Then Return I
                Next
                Return -1
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                Catch exx As Exception

                End Try
            End Try
            Return -1
        End Function

        Partial Public Class clsGroup
            ''' <summary>
            ''' Set through SetReferenceToApplicationData. While it is Nothing, the setters below
            ''' cannot mark the group list as changed, and SetPCreditSettings skips that step.
            ''' </summary>
            Private m_ReferenceToApplicationData As clsApplicationData

            Public Property PersonalGroup() As Boolean
                Get
                    PersonalGroup = m_PersonalGroup
                End Get
                Set(ByVal Value As Boolean)
                    ' Flags the owning group list so that GenerateGroupMD5Hash and saving pick up
                    ' the change. The same pattern is used by Status, State, GroupColor and
                    ' GroupPriority.
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                    m_PersonalGroup = Value
                End Set
            End Property

            Public Property Status() As GroupStatus
                Get
                    Status = m_Status
                End Get
                Set(ByVal Value As GroupStatus)
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                    m_Status = Value
                End Set
            End Property

            Public Property State() As GroupState
                Get
                    State = m_State
                End Get
                Set(ByVal Value As GroupState)
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                    m_State = Value
                End Set
            End Property

            Public ReadOnly Property UserCountTotal() As Integer
                Get
                    Return m_UserCountTotal
                End Get
            End Property

            Public ReadOnly Property UserCountActive() As Integer
                Get
                    Return m_UserCountActive
                End Get
            End Property

            Public Sub IncrementUserCountTotal()
                m_UserCountTotal += 1
            End Sub

            ''' <summary>
            ''' Clamped at zero, so extra decrements never drive the count negative.
            ''' </summary>
            Public Sub DecrementUserCountTotal()
                m_UserCountTotal -= 1
                If m_UserCountTotal < 0 Then m_UserCountTotal = 0
            End Sub

            ''' <summary>
            ''' Capped at the total, so the total must be incremented first. With total 2 and active
            ''' 2, another increment gives 3, which is cut back to 2.
            ''' </summary>
            Public Sub IncrementUserCountActive()
                m_UserCountActive += 1
                If m_UserCountActive > m_UserCountTotal Then m_UserCountActive = m_UserCountTotal
            End Sub

            Public Sub DecrementUserCountActive()
                m_UserCountActive -= 1
                If m_UserCountActive < 0 Then m_UserCountActive = 0
            End Sub

            Public Sub ResetUserCountTotal()
                m_UserCountTotal = 0
            End Sub

            Public Sub ResetUserCountActive()
                m_UserCountActive = 0
            End Sub

            ''' <summary>
            ''' Unlike PersonalGroup and Status, this setter and the other pCredit setters do not
            ''' flag the group list as changed. Only SetPCreditSettings does that.
            ''' </summary>
            Public Property pCreditDefaultCredits() As Integer
                Get
                    pCreditDefaultCredits = m_pCreditDefaultCredits
                End Get
                Set(ByVal Value As Integer)
                    m_pCreditDefaultCredits = Value
                End Set
            End Property

            Public Property pCreditRechargeAmount() As Integer
                Get
                    pCreditRechargeAmount = m_pCreditRechargeAmount
                End Get
                Set(ByVal Value As Integer)
                    m_pCreditRechargeAmount = Value
                End Set
            End Property

            Public Property pCreditRechargeOn() As Integer
                Get
                    pCreditRechargeOn = m_pCreditRechargeOn
                End Get
                Set(ByVal Value As Integer)
                    m_pCreditRechargeOn = Value
                End Set
            End Property

            Public Property pCreditRechargeToMaximum() As Integer
                Get
                    pCreditRechargeToMaximum = m_pCreditRechargeToMaximum
                End Get
                Set(ByVal Value As Integer)
                    m_pCreditRechargeToMaximum = Value
                End Set
            End Property

            Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
                m_ReferenceToApplicationData = p_Ref
            End Sub

            Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                Get
                    Return m_ReferenceToApplicationData
                End Get
            End Property

            ''' <summary>
            ''' Returns Nothing for empty stored data, and also when decoding the stored string
            ''' fails.
            ''' </summary>
            Public ReadOnly Property GroupBackgroundImageAsImage() As Image
                Get
                    If m_GroupBackgroundImage.Length = 0 Then Return Nothing
                    Try
                        GroupBackgroundImageAsImage = CreateImageFromStringData(m_GroupBackgroundImage)
                    Catch ex As Exception
                        GroupBackgroundImageAsImage = Nothing
                    End Try
                End Get
            End Property

            Public Property GroupBackgroundImage() As String
                Get
                    GroupBackgroundImage = m_GroupBackgroundImage
                End Get
                Set(ByVal Value As String)
                    m_GroupBackgroundImage = Value
                End Set
            End Property

            ''' <summary>
            ''' The group's name and type. RemoveGroup, RenameGroup, GetGroupIDFromName and
            ''' isUserInGroup all match on GroupName here.
            ''' </summary>
            Public Property GroupNameAndType() As clsGroupNameAndType
                Get
                    GroupNameAndType = m_GroupNameAndType
                End Get
                Set(ByVal Value As clsGroupNameAndType)
                    m_GroupNameAndType = Value
                End Set
            End Property

            Public Property GroupColor() As String
                Get
                    GroupColor = m_GroupColor
                End Get
                Set(ByVal Value As String)
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                    m_GroupColor = Value
                End Set
            End Property

            Public Property GroupMembers() As List(Of clsGroupMember)
                Get
                    GroupMembers = m_GroupMembers
                End Get
                Set(ByVal Value As List(Of clsGroupMember))
                    m_GroupMembers = Value
                End Set
            End Property

            Public Property GroupPolicies() As List(Of clsGroupPolicy)
                Get
                    GroupPolicies = m_GroupPolicies
                End Get
                Set(ByVal Value As List(Of clsGroupPolicy))
                    m_GroupPolicies = Value
                End Set
            End Property

            Public Property GroupMemberPositions() As List(Of clsGroupMemberPosition)
                Get
                    GroupMemberPositions = m_GroupMemberPositions
                End Get
                Set(ByVal Value As List(Of clsGroupMemberPosition))
                    m_GroupMemberPositions = Value
                End Set
            End Property


            Public Property GroupPriority() As GroupPriorityType
                Get
                    GroupPriority = m_GroupPriority
                End Get
                Set(ByVal Value As GroupPriorityType)
                    If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                    m_GroupPriority = Value
                End Set
            End Property


            ''' <summary>
            ''' Parses four integers separated by Chr(2) in the order default credits, recharge
            ''' amount, recharge-on and recharge-to-maximum. For example, "10" &amp; Chr(2) &amp;
            ''' "5" &amp; Chr(2) &amp; "0" &amp; Chr(2) &amp; "20" sets 10, 5, 0 and 20. Parts
            ''' beyond the fourth are ignored. It returns True on success, even when no
            ''' application-data reference is set to flag the change.
            ''' </summary>
            Public Function SetPCreditSettings(ByVal pData As String) As Boolean
                Try
                    Dim sSplit As String() = pData.Split(Chr(2))
                    ' Each part is converted to Integer implicitly. A missing or non-numeric part
                    ' throws before any field is set, and False is returned.
                    Dim iDefaultCredits As Integer = sSplit(0)
                    Dim iRechargeAmount As Integer = sSplit(1)
                    Dim iRechargeOn As Integer = sSplit(2)
                    Dim iRechargeToMaximum As Integer = sSplit(3)
                    m_pCreditDefaultCredits = iDefaultCredits
                    m_pCreditRechargeAmount = iRechargeAmount
                    m_pCreditRechargeOn = iRechargeOn
                    m_pCreditRechargeToMaximum = iRechargeToMaximum
                    ' Exit Try leaves the block without flagging, and execution continues to
                    ' Return True.
                    If m_ReferenceToApplicationData Is Nothing Then Exit Try
                    m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                Catch exx As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(exx, "")
                    Catch ex As Exception

                    End Try
                    Return False
                End Try
                Return True
            End Function

            ''' <summary>
            ''' Decides whether a client described by the given fields matches this group. A
            ''' disabled group never matches, and a group named "Entire Network" matches every
            ''' client. Otherwise each member filter picks one or more client values by its
            ''' MemberFilterType and compares them, in upper case, with MemberNameToCompare. A hit
            ''' counts only when IsUserExemptFromGroup, which is given the whole member list,
            ''' returns False.
            ''' </summary>
            Public Function isUserInGroup(ByVal pComputerName As String, ByVal pUserName As String, ByVal pADGroups As List(Of String), ByVal pIPAddress As List(Of String), ByVal pMACAddress As List(Of String), ByVal pOperatingSystem As String, ByVal pTaltetraVersion As String, ByVal pFullName As String, ByVal p_HostName As String, ByVal p_WindowsSessionID As String, ByVal p_TypeOfClient As String, ByVal p_DomainName As String) As Boolean
                Dim iUserInGroup As Boolean = False
                Try
                    Dim sNameToCompare As List(Of String) = New List(Of String)
                    Dim iExclude As Boolean = False
                    If m_State = GroupState.Disabled Then Return False
                    ' The name test is case-insensitive, so "entire network" also matches
                    ' everyone.
                    If String.Compare(m_GroupNameAndType.GroupName, "Entire Network", True) = 0 Then iUserInGroup = True
                    If iUserInGroup = True Then Exit Try
                    If m_GroupMembers Is Nothing Then Exit Try
                    For I As Integer = 0 To m_GroupMembers.Count - 1
                        iExclude = False
                        If (m_GroupMembers(I) Is Nothing) Then Continue For
                        ' Members whose name starts with "!", or whose name is empty, are never
                        ' used as a match here.
                        If String.IsNullOrEmpty(m_GroupMembers(I).MemberName) OrElse m_GroupMembers(I).MemberName.Substring(0, 1) = "!" Then Continue For
                        ' Each member starts from a fresh list, so values chosen for one member
                        ' never carry over to the next.
                        sNameToCompare = Nothing
                        sNameToCompare = New List(Of String)
                        Select Case m_GroupMembers(I).MemberFilterType
                            ' The caller's AD group list is used as it is, and is only read. If
                            ' the caller passes Nothing, this member is skipped by the Nothing
                            ' check below.
                            Case FilterType.AD_Group : sNameToCompare = pADGroups
                            Case FilterType.Computer_Name : sNameToCompare.Add(pComputerName)
                            Case FilterType.Full_Name : sNameToCompare.Add(pFullName)
                            Case FilterType.Taltetra_Version : sNameToCompare.Add(pTaltetraVersion)
                            ' The IP list is copied into a new list. When pIPAddress is Nothing,
                            ' the empty list stays and nothing matches.
                            Case FilterType.IP_Address : If pIPAddress IsNot Nothing Then sNameToCompare = New List(Of String)(pIPAddress.ToArray)
                            Case FilterType.MAC_Address : sNameToCompare = pMACAddress
                            ' Underscores in the OS string become spaces before comparing, so
                            ' "Windows_Server" is compared as "WINDOWS SERVER".
                            Case FilterType.Operating_System : sNameToCompare.Add(pOperatingSystem.Replace("_", " "))
                            Case FilterType.Username : sNameToCompare.Add(pUserName)
                            Case FilterType.Host_Name : sNameToCompare.Add(p_HostName)
                            Case FilterType.Windows_Session_ID : sNameToCompare.Add(p_WindowsSessionID)
                            Case FilterType.Domain_Name : sNameToCompare.Add(p_DomainName)
                        End Select
                        ' The compare method is worked out once and then stored on the member, so
                        ' later calls skip this step.
                        If m_GroupMembers(I).CompareType = CompareType.CompareNone Then m_GroupMembers(I).CalculateCompareMethod()
                        If sNameToCompare Is Nothing = False Then
                            For Each sName As String In sNameToCompare
                                ' Empty or Nothing client values are skipped, so a blank field never
                                ' matches any filter.
                                If Not String.IsNullOrEmpty(sName) Then
                                    ' Equals needs the whole value, IndexOf matches anywhere in
                                    ' the value, IndexOfZero matches only at the start, and Like
                                    ' matches a wildcard pattern.
                                    Select Case m_GroupMembers(I).CompareType
                                        Case CompareType.CompareEquals
                                            If String.Compare(sName.ToUpper, m_GroupMembers(I).MemberNameToCompare, False) = 0 Then
                                                iUserInGroup = True
                                                ' Exit For leaves only the value loop. A match that
                                                ' is exempt is reset to False, and checking goes on
                                                ' with the remaining values and members.
                                                If IsUserExemptFromGroup(m_GroupMembers, pComputerName, pUserName, pADGroups, pIPAddress, pMACAddress, pOperatingSystem, pTaltetraVersion, pFullName, p_HostName, p_WindowsSessionID, p_TypeOfClient) = False Then Exit For
                                                iUserInGroup = False
                                            End If
                                        Case CompareType.CompareIndexOf
                                            If sName.ToUpper.IndexOf(m_GroupMembers(I).MemberNameToCompare, StringComparison.Ordinal) > -1 Then
                                                iUserInGroup = True
                                                If IsUserExemptFromGroup(m_GroupMembers, pComputerName, pUserName, pADGroups, pIPAddress, pMACAddress, pOperatingSystem, pTaltetraVersion, pFullName, p_HostName, p_WindowsSessionID, p_TypeOfClient) = False Then Exit For
                                                iUserInGroup = False
                                            End If
                                        Case CompareType.CompareLike
                                            ' Under Option Compare Text this Like test is
                                            ' case-insensitive, on top of the upper-casing.
                                            If sName.ToUpper Like m_GroupMembers(I).MemberNameToCompare Then
                                                iUserInGroup = True
                                                If IsUserExemptFromGroup(m_GroupMembers, pComputerName, pUserName, pADGroups, pIPAddress, pMACAddress, pOperatingSystem, pTaltetraVersion, pFullName, p_HostName, p_WindowsSessionID, p_TypeOfClient) = False Then Exit For
                                                iUserInGroup = False
                                            End If
                                        Case CompareType.CompareIndexOfZero
                                            If sName.ToUpper.IndexOf(m_GroupMembers(I).MemberNameToCompare, StringComparison.Ordinal) = 0 Then
                                                iUserInGroup = True
                                                If IsUserExemptFromGroup(m_GroupMembers, pComputerName, pUserName, pADGroups, pIPAddress, pMACAddress, pOperatingSystem, pTaltetraVersion, pFullName, p_HostName, p_WindowsSessionID, p_TypeOfClient) = False Then Exit For
                                                iUserInGroup = False
                                            End If
                                    End Select
                                End If
                            Next
                        End If
                        ' Stops at the first member that matched without an exemption.
                        If iUserInGroup = True Then Exit For
                    Next
                Catch ex As Exception
                End Try
                ' An exception is swallowed, and the result is whatever iUserInGroup held when it
                ' occurred. For example, it stays True if IsUserExemptFromGroup throws after a
                ' match.
                Return iUserInGroup
            End Function
        End Class
    End Class

End Class
