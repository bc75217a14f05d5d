' Maintains the list of groups held by clsGroups. It builds the built-in default groups, checks
' that each group has its five named policy lists, removes duplicate groups and empty members,
' looks groups up, adds new groups and writes the list to disk. Groups are identified by their
' index in m_Groups, and AddNewGroup re-sorts that list, so an index held across an add can point
' to a different group. Changes are flagged in m_ChangesNeedSaving and reach the file only through
' SaveChanges, which holds m_LockObject while writing. Option Compare Text makes every = string
' comparison here case-insensitive, including the duplicate-name checks.
Option Compare Text

Imports System.Text.RegularExpressions

Partial Public Class clsApplicationData

    Partial Public Class clsGroups
        ''' <summary>
        ''' The owning application data, used for policies, settings, the file name, save permission
        ''' and the debug log. While it is Nothing, errors are not logged, and calls that use it
        ''' fail into their Catch blocks.
        ''' </summary>
        Private m_ReferenceToApplicationData As clsApplicationData

        ''' <summary>
        ''' Only sets the flag. Nothing here clears it, so once called it stays True.
        ''' </summary>
        Public Sub SetApplicationIsTaltetraClientApplication()
            m_ApplicationIsTaltetraClientApplication = True
        End Sub

        ''' <summary>
        ''' Stores the reference and passes it to every group currently in m_Groups. Groups added
        ''' afterwards do not get it from here; CreateDefaultGroupsAndSave sets it on each group it
        ''' builds.
        ''' </summary>
        Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
            Dim z_Group As clsApplicationData.clsGroups.clsGroup
            m_ReferenceToApplicationData = p_Ref

            For Each z_Group In m_Groups
                z_Group.SetReferenceToApplicationData(p_Ref)
            Next
        End Sub

        ''' <summary>
        ''' Hands out the live list, so callers' edits change the groups directly. The setter
        ''' replaces the list without passing the application-data reference to the new groups and
        ''' without flagging changes for saving.
        ''' </summary>
        Public Property GroupsList As List(Of clsGroup)
            Get
                Return m_Groups
            End Get
            Set(value As List(Of clsGroup))
                m_Groups = value
            End Set
        End Property
        ''' <summary>
        ''' Reading this does not recompute the hash. It is current only after GenerateGroupMD5Hash
        ''' has run, as it does in GetAllGroupsInformationAsString and in SaveChanges.
        ''' </summary>
        Public ReadOnly Property GroupsMD5Hash As String
            Get
                Return m_GroupsMD5Hash
            End Get
        End Property
        Public Property ChangesNeedSaving As Boolean
            Get
                Return m_ChangesNeedSaving
            End Get
            Set(value As Boolean)
                m_ChangesNeedSaving = value
            End Set
        End Property

        ''' <summary>
        ''' GenerateGroupMD5Hash runs first and is relied on to refresh m_GroupsCacheAsString. That
        ''' string is then returned as is, or compressed into Base64. SaveChanges asks for the
        ''' uncompressed form.
        ''' </summary>
        Public Function GetAllGroupsInformationAsString(p_Compress As Boolean) As String
            GenerateGroupMD5Hash()

            If p_Compress Then
                Return clsUtils.CompressStringToBase64String(m_GroupsCacheAsString)
            Else
                Return m_GroupsCacheAsString
            End If
        End Function

        ''' <summary>
        ''' Discards every existing group, rebuilds six built-in ones and saves. Each group gets
        ''' five enabled policy entries named "&lt;Name Kind List&gt;" for Block, Action, Settings,
        ''' White and Allow, which is the pattern MakeSureAllDefaultPoliciesExistForAllGroups later
        ''' checks. The list is built in order without sorting, with Entire Network first. If
        ''' anything throws, the error is logged and m_Groups keeps only the groups added before the
        ''' failure, with nothing saved.
        ''' </summary>
        Public Sub CreateDefaultGroupsAndSave()
            Dim z_Group As clsGroup
            Dim i As Integer

            Try
                m_Groups.Clear()

                z_Group = New clsGroup()
                z_Group.SetReferenceToApplicationData(m_ReferenceToApplicationData)
                z_Group.GroupNameAndType.GroupName = "Entire Network"
                ' Only this group gets the EntireNetwork type; the other five are
                ' BuiltinUserGroup.
                z_Group.GroupNameAndType.GroupType = GroupType.EntireNetwork
                z_Group.GroupPriority = GroupPriorityType.Medium
                z_Group.GroupColor = Drawing.Color.Black.ToArgb
                z_Group.AddGroupPolicy("<Entire Network Block List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Entire Network Action List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Entire Network Settings List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Entire Network White List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Entire Network Allow List>", PolicyState.Enabled)

                ' Every entry of m_SystemPolices is attached to Entire Network as disabled, so the
                ' group lists those policies without applying them. An empty array adds none.
                For i = 0 To m_SystemPolices.Length - 1
                    z_Group.AddGroupPolicy(m_SystemPolices(i), PolicyState.Disabled)
                Next

                m_Groups.Add(z_Group)
                z_Group = Nothing

                'create default groups 
                z_Group = New clsGroup()
                z_Group.SetReferenceToApplicationData(m_ReferenceToApplicationData)
                z_Group.GroupNameAndType.GroupName = "Internet Banned"
                z_Group.GroupNameAndType.GroupType = GroupType.BuiltinUserGroup
                z_Group.GroupPriority = GroupPriorityType.Medium
                z_Group.GroupColor = Drawing.Color.Black.ToArgb
                z_Group.AddGroupPolicy("<Internet Banned Block List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Internet Banned Action List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Internet Banned Settings List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Internet Banned White List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Internet Banned Allow List>", PolicyState.Enabled)
                m_Groups.Add(z_Group)
                z_Group = Nothing

                z_Group = New clsGroup()
                z_Group.SetReferenceToApplicationData(m_ReferenceToApplicationData)
                ' The group name comes from screenLockedNameStr, while the policy names on the
                ' following lines are fixed literal text and do not follow that value.
                z_Group.GroupNameAndType.GroupName = screenLockedNameStr
                z_Group.GroupNameAndType.GroupType = GroupType.BuiltinUserGroup
                z_Group.GroupPriority = GroupPriorityType.Medium
                z_Group.GroupColor = Drawing.Color.Black.ToArgb
                z_Group.AddGroupPolicy("<Screens Locked Block List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Screens Locked Action List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Screens Locked Settings List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Screens Locked White List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Screens Locked Allow List>", PolicyState.Enabled)
                m_Groups.Add(z_Group)
                z_Group = Nothing

                z_Group = New clsGroup()
                z_Group.SetReferenceToApplicationData(m_ReferenceToApplicationData)
                z_Group.GroupNameAndType.GroupName = "Printing Disabled"
                z_Group.GroupNameAndType.GroupType = GroupType.BuiltinUserGroup
                z_Group.GroupPriority = GroupPriorityType.Medium
                z_Group.GroupColor = Drawing.Color.Black.ToArgb
                z_Group.AddGroupPolicy("<Printing Disabled Block List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Printing Disabled Action List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Printing Disabled Settings List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Printing Disabled White List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Printing Disabled Allow List>", PolicyState.Enabled)
                m_Groups.Add(z_Group)
                z_Group = Nothing

                z_Group = New clsGroup()
                z_Group.SetReferenceToApplicationData(m_ReferenceToApplicationData)
                z_Group.GroupNameAndType.GroupName = "Removable Media Disabled"
                z_Group.GroupNameAndType.GroupType = GroupType.BuiltinUserGroup
                z_Group.GroupPriority = GroupPriorityType.Medium
                z_Group.GroupColor = Drawing.Color.Black.ToArgb
                z_Group.AddGroupPolicy("<Removable Media Disabled Block List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Removable Media Disabled Action List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Removable Media Disabled Settings List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Removable Media Disabled White List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Removable Media Disabled Allow List>", PolicyState.Enabled)
                m_Groups.Add(z_Group)
                z_Group = Nothing

                z_Group = New clsGroup()
                z_Group.SetReferenceToApplicationData(m_ReferenceToApplicationData)
                z_Group.GroupNameAndType.GroupName = "Sound Muted"
                z_Group.GroupNameAndType.GroupType = GroupType.BuiltinUserGroup
                z_Group.GroupPriority = GroupPriorityType.Medium
                z_Group.GroupColor = Drawing.Color.Black.ToArgb
                z_Group.AddGroupPolicy("<Sound Muted Block List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Sound Muted Action List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Sound Muted Settings List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Sound Muted White List>", PolicyState.Enabled)
                z_Group.AddGroupPolicy("<Sound Muted Allow List>", PolicyState.Enabled)
                m_Groups.Add(z_Group)
                z_Group = Nothing

                ' The flag is set first because SaveChanges writes only when it is True. If saving
                ' is not allowed, only the hash is regenerated and the rebuilt groups stay in
                ' memory.
                m_ChangesNeedSaving = True
                SaveChanges()

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Makes two passes per group. First it adds any of the five "&lt;Name Kind List&gt;"
        ''' entries the group's own policy list lacks. Then it checks the shared Policies collection
        ''' for the same five names and creates any missing one with the matching PolicyType. Only
        ''' the second pass sets the return value, so True means new policies were created. Example:
        ''' if Policies has no "&lt;Sound Muted Block List&gt;", GetPolicyIDFromName gives -1,
        ''' AddNewPolicy creates it as PolicyType.Block, and the function returns True. An empty
        ''' list returns False.
        ''' </summary>
        Public Function MakeSureAllDefaultPoliciesExistForAllGroups() As Boolean
            Dim i As Integer
            Dim z_ChangesMade As Boolean
            Dim z_PolicyID As Integer
            Dim z_MissingSystemListStr As List(Of String)
            Try

                z_ChangesMade = False
                z_PolicyID = -1
                z_MissingSystemListStr = New List(Of String)

                'do for each Taltetra group
                For i = 0 To m_Groups.Count - 1

                    'make sure the group has all default policies listed
                    z_PolicyID = -1
                    ' Names are built from the group's current name, so a renamed group gets fresh
                    ' entries under its new name. Entries that already exist keep their enabled or
                    ' disabled state.
                    If m_Groups.Item(i).GetGroupPolicyDetails("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Allow List>") Is Nothing Then
                        m_Groups.Item(i).AddGroupPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Allow List>", PolicyState.Enabled)
                    End If
                    If m_Groups.Item(i).GetGroupPolicyDetails("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " White List>") Is Nothing Then
                        m_Groups.Item(i).AddGroupPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " White List>", PolicyState.Enabled)
                    End If
                    If m_Groups.Item(i).GetGroupPolicyDetails("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Action List>") Is Nothing Then
                        m_Groups.Item(i).AddGroupPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Action List>", PolicyState.Enabled)
                    End If
                    If m_Groups.Item(i).GetGroupPolicyDetails("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Block List>") Is Nothing Then
                        m_Groups.Item(i).AddGroupPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Block List>", PolicyState.Enabled)
                    End If
                    If m_Groups.Item(i).GetGroupPolicyDetails("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Settings List>") Is Nothing Then
                        m_Groups.Item(i).AddGroupPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Settings List>", PolicyState.Enabled)
                    End If

                    ' Needs m_ReferenceToApplicationData. If it is Nothing, this throws, the Catch
                    ' cannot log, and the function returns False even if earlier groups already
                    ' gained entries.
                    z_PolicyID = m_ReferenceToApplicationData.Policies.GetPolicyIDFromName("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Allow List>")
                    If z_PolicyID = -1 Then
                        'policy missing, automatically add it
                        z_ChangesMade = True
                        m_ReferenceToApplicationData.Policies.AddNewPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Allow List>", PolicyType.Allow, False)
                    End If

                    z_PolicyID = m_ReferenceToApplicationData.Policies.GetPolicyIDFromName("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " White List>")
                    If z_PolicyID = -1 Then
                        'policy missing, automatically add it
                        z_ChangesMade = True
                        m_ReferenceToApplicationData.Policies.AddNewPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " White List>", PolicyType.Whitelist, False)
                    End If


                    z_PolicyID = m_ReferenceToApplicationData.Policies.GetPolicyIDFromName("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Action List>")
                    If z_PolicyID = -1 Then
                        'policy missing, automatically add it
                        z_ChangesMade = True
                        m_ReferenceToApplicationData.Policies.AddNewPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Action List>", PolicyType.Action, False)
                    End If

                    z_PolicyID = m_ReferenceToApplicationData.Policies.GetPolicyIDFromName("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Block List>")
                    If z_PolicyID = -1 Then
                        'policy missing, automatically add it
                        z_ChangesMade = True
                        m_ReferenceToApplicationData.Policies.AddNewPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Block List>", PolicyType.Block, False)
                    End If

                    z_PolicyID = m_ReferenceToApplicationData.Policies.GetPolicyIDFromName("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Settings List>")
                    If z_PolicyID = -1 Then
                        'policy missing, automatically add it
                        z_ChangesMade = True
                        m_ReferenceToApplicationData.Policies.AddNewPolicy("<" & m_Groups.Item(i).GroupNameAndType.GroupName & " Settings List>", PolicyType.Setting, False)
                    End If

                Next

                Return z_ChangesMade
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try

            ' Reached only after an exception; any changes made before it are not reported.
            Return False
        End Function

        ''' <summary>
        ''' Walks the groups from last to first. For each group it drops Nothing entries from
        ''' GroupMembers, then removes the group itself if any other group has the same name,
        ''' compared case-insensitively. Going backwards means later copies are deleted and the
        ''' earliest survives. Example: for [A, B, a], at index 2 "a" matches index 0 and is
        ''' removed; B and then A are unique, leaving [A, B]. Changes are not flagged for saving.
        ''' </summary>
        Public Sub RemoveDuplicateGroupsAndNullUsers()
            Dim intLoop As Integer
            Dim intLoop2 As Integer

            Try

                For intLoop = m_Groups.Count - 1 To 0 Step -1

                    ' The loop runs backwards so that RemoveAt does not shift members not yet
                    ' visited. A failure on one member is swallowed and the loop moves on.
                    For intLoop2 = m_Groups(intLoop).GroupMembers.Count - 1 To 0 Step -1
                        Try
                            If m_Groups(intLoop).GroupMembers(intLoop2) Is Nothing Then
                                'if we have nothing then remove it
                                m_Groups(intLoop).GroupMembers.RemoveAt(intLoop2)
                            End If
                        Catch ex As Exception
                        End Try
                    Next

                    For intLoop2 = m_Groups.Count - 1 To 0 Step -1
                        If intLoop <> intLoop2 AndAlso m_Groups(intLoop).GroupNameAndType.GroupName = m_Groups(intLoop2).GroupNameAndType.GroupName Then
                            'we have a duplicate
                            m_Groups.RemoveAt(intLoop)
                            ' Leaving here is required, because after the removal
                            ' m_Groups(intLoop) no longer refers to the group being checked. The
                            ' outer loop continues at intLoop - 1, which is still valid since only
                            ' a higher index was removed.
                            Exit For
                        End If
                    Next
                Next

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Holds m_LockObject through modTimeLock.TimedLock.Lock for the whole save. The Using
        ''' block releases it on every exit, including both Exit Sub paths. If the lock cannot be
        ''' taken or the application-data reference is Nothing, the outer Catch swallows the error
        ''' without logging and nothing is written.
        ''' </summary>
        Public Sub SaveChanges()
            Try

                Using lock = modTimeLock.TimedLock.Lock(m_LockObject, 10)

                    ' When saving is not allowed, the hash is still regenerated from the in-memory
                    ' groups, but the file and m_ChangesNeedSaving are left untouched.
                    If m_ReferenceToApplicationData.AllowedToSaveChange = False Then
                        GenerateGroupMD5Hash()
                        Exit Sub
                    End If


                    Try
                        ' Writes the uncompressed text to the groups file with
                        ' ReadOrWrite.WriteNew. m_ChangesNeedSaving is not cleared afterwards, so
                        ' later calls keep writing until something sets it False.
                        If m_ChangesNeedSaving Then
                            modLockFile.ReadToOrWriteToTextFile(m_ReferenceToApplicationData.TaltetraGroupsFilename, GetAllGroupsInformationAsString(False), ReadOrWrite.WriteNew)
                        End If
                        Exit Sub
                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                        Catch ex2 As Exception
                        End Try
                    End Try

                End Using

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Looks a group up by its list index. The name is used only when pGroupID is left at -1,
        ''' in which case GetGroupIDFromName supplies the index. A negative index other than -1
        ''' skips the lookup and returns Nothing. Example: with six groups, pGroupID 5 returns the
        ''' last group and 6 returns Nothing.
        ''' </summary>
        Public Function GetGroupDetails(pGroupName As String, Optional pGroupID As Integer = -1) As clsGroup
            Try


                If pGroupID = -1 Then pGroupID = GetGroupIDFromName(pGroupName)

                If pGroupID > -1 Then
                    If pGroupID > m_Groups.Count - 1 Then Return Nothing
                    Return m_Groups.Item(pGroupID)
                End If

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try

            Return Nothing
        End Function

        Public Function GetGroupName(pGroupID As Integer) As String

            Try

                ' Out-of-range indexes fall through to the empty string instead of throwing.
                If pGroupID > -1 And pGroupID <= m_Groups.Count - 1 Then Return m_Groups.Item(pGroupID).GroupNameAndType.GroupName

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try

            Return ""
        End Function

        Public Function GetGroupType(pGroupID As Integer) As GroupType

            Try

                ' Out-of-range indexes fall through to GroupType.GroupUnknown instead of throwing.
                If pGroupID > -1 And pGroupID <= m_Groups.Count - 1 Then Return m_Groups.Item(pGroupID).GroupNameAndType.GroupType

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try

            Return GroupType.GroupUnknown
        End Function

        ''' <summary>
        ''' Each entry is either the bare name, or the name, the group type as an integer and
        ''' PersonalGroup as True/False text, separated by ChrW(2) so callers can split on that
        ''' character.
        ''' </summary>
        Public Function GetListOfGroupNames(Optional pIncludeGroupType As Boolean = True) As String()
            Dim z_List() As String
            Dim i As Integer

            Try

                ' ReDim takes the upper bound, so the array has Count + 1 slots and the last one
                ' stays Nothing. With three groups, indexes 0 to 2 hold names and index 3 is
                ' Nothing; an empty list yields a single Nothing element.
                ReDim z_List(m_Groups.Count)

                For i = 0 To m_Groups.Count - 1
                    If pIncludeGroupType Then
                        z_List(i) = m_Groups.Item(i).GroupNameAndType.GroupName & ChrW(2) & CInt(m_Groups.Item(i).GroupNameAndType.GroupType) & ChrW(2) & m_Groups(i).PersonalGroup
                    Else
                        z_List(i) = m_Groups.Item(i).GroupNameAndType.GroupName
                    End If
                Next

                Return z_List

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing if a group with the same name already exists, compared
        ''' case-insensitively. Otherwise it adds the group and re-sorts m_Groups with SortGroups,
        ''' which can change the indexes of existing groups, so IDs held by callers must be looked
        ''' up again. Non-personal groups also get modify access in every console access right. Both
        ''' groups and policies are flagged for saving, but nothing is written until SaveChanges
        ''' runs.
        ''' </summary>
        Public Function AddNewGroup(p_Group As clsApplicationData.clsGroups.clsGroup) As clsApplicationData.clsGroups.clsGroup
            Dim i As Integer
            Dim z_SortFunction As Comparison(Of clsApplicationData.clsGroups.clsGroup)
            Dim z_GroupsAccess As clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsGroupsAccess

            Try

                For i = 0 To m_Groups.Count - 1
                    If m_Groups.Item(i).GroupNameAndType.GroupName = p_Group.GroupNameAndType.GroupName Then Return Nothing
                Next

                m_Groups.Add(p_Group)

                z_SortFunction = AddressOf SortGroups
                ' Sorting after each add puts Entire Network, when present, at index 0 and the
                ' rest in case-insensitive name order.
                m_Groups.Sort(z_SortFunction)
                z_SortFunction = Nothing

                If p_Group.PersonalGroup = False Then
                    'if the group is not a "personal" group then make sure the group has modify access to the console
                    z_GroupsAccess = New clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsGroupsAccess(p_Group.GroupNameAndType.GroupName, AccessType.ModifyAccess)
                    m_ReferenceToApplicationData.m_TaltetraSettings.ConsoleAccessRights.AddGroupToAllAccessRights(z_GroupsAccess)
                End If

                m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                m_ChangesNeedSaving = True
                Return p_Group

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try

            Return Nothing
        End Function
        ''' <summary>
        ''' Rebuilds a group from its XML text, then takes the same path as the object overload:
        ''' duplicate check, sort and access rights. A deserialisation failure is logged and returns
        ''' Nothing.
        ''' </summary>
        Public Function AddNewGroup(ByVal pSerialisedGroup As String) As clsApplicationData.clsGroups.clsGroup
            Try
                Dim z_Group As clsApplicationData.clsGroups.clsGroup = New clsApplicationData.clsGroups.clsGroup()
                ' The new instance only supplies the target type; the deserialised object replaces
                ' it.
                z_Group = clsXMLSerialise.DeSerialise(pSerialisedGroup, z_Group.GetType)

                Return AddNewGroup(z_Group)
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Comparison passed to List.Sort. Example: for x "Application Block" and y "Entire
        ''' Network", String.Compare is negative, but y's name matches, so val becomes 1 and Entire
        ''' Network sorts first. Two groups both named Entire Network compare as 0 and are left
        ''' unadjusted.
        ''' </summary>
        Private Function SortGroups(x As clsApplicationData.clsGroups.clsGroup,
                                y As clsApplicationData.clsGroups.clsGroup) As Integer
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
                    Dim val As Integer

                    ' True ignores case, so names differing only in case compare as 0.
                    val = String.Compare(x.GroupNameAndType.GroupName, y.GroupNameAndType.GroupName, True)


                    ' Any unequal result is adjusted, so "Entire Network" sorts ahead of every
                    ' other name. Null groups sort before all others.
                    If val <> 0 Then
                        ' Because of Option Compare Text, this test also matches "entire network"
                        ' in any letter case.
                        If x.GroupNameAndType.GroupName = "Entire Network" Then
                            val = -1
                        ElseIf y.GroupNameAndType.GroupName = "Entire Network" Then
                            val = 1
                        End If
                    End If
                    Return val
                End If
            End If
        End Function

    End Class
End Class
