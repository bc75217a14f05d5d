' Converts one console access-right entry to and from a single comma-separated line, and answers
' per-group permission questions for it. SerializeAsString does the round trip: its getter writes
' the backing fields in a fixed order. Its setter splits a stored line, rejoins an entity name
' that held commas, and then assigns the fields by position. It reads the later trailing fields
' only when the line is long enough to hold them. The wrapper properties read and write the same
' backing fields and are marked XmlIgnore, so XML serialisation leaves them out and their values
' travel inside the string. The group checks grant everything when full access is set; otherwise
' they look up the group's entry by name and require modify access plus the matching extended
' right.
Option Compare Text
Option Explicit On
Option Strict On
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Management
Imports System.Security.Cryptography
Imports System.Security.Principal

Partial Public Class clsApplicationData

    Partial Public Class clsTaltetraSettings

        Partial Public Class clsConsoleAccessRights
            Partial Public Class clsAccessRight2

                ''' <summary>
                ''' This property is not marked XmlIgnore, so XmlSerializer writes this string as
                ''' the element that carries the rights listed in it, and assigning it during
                ''' loading runs the setter below.
                ''' </summary>
                Public Property SerializeAsString() As String
                    Get
                        ' The field order here is the stored format, and each position must match
                        ' the index read in the setter. Booleans are written as True or False, and
                        ' enums as their integer values. A comma in EntityName is written as it is;
                        ' the setter joins the extra fields back into the name.
                        Return mCanAccessTaltetraConsole & "," & mFullAccess & "," & mEntityName & "," & CInt(mEntityType) & "," & mAllowedToAddGroups & "," & mAllowedToAddPolicies & "," & mPasswordNeeded & "," & m_MustEnterTaltetraPasswordToAccessConsole & "," & ViewThumbnails & "," & ViewRoomLayout & "," & CanLockGroup & "," & CanLockInternet & "," & CanDisablePrinting & "," & CanMuteSound & "," & CanDisableUSB & "," & CanLockUser & "," & CanBroadcast & "," & CanScreenshot & "," & CanRecordScreen & "," & CanSendMessage & "," & CanCreateForum & "," & CInt(CanUseExam) & "," & CanQuickQuestion & "," & CanSendFiles & "," & CanRunAsOnSendFile & "," & CanCollectFiles & "," & CanRunWebandFile & "," & CanRunAsOnRunWebandFile & "," & CanAssignTask & "," & CanPowerOn & "," & CanPowerOff & "," & CanRestart & "," & CanLogOn & "," & CanLogOff & "," & CanStandby & "," & CanHibernate & "," & CanLockStation & "," & CanUnlockStation & "," & CanUseBlockList & "," & CanUseAllowList & "," & CanUseKeywordList & "," & CInt(CanUseAdvancedPolicies) & "," & CInt(CanUseLogViewer) & "," & CanDisableADAccounts & "," & CanEnableAdAccounts & "," & CanChangePasswords & "," & CanAccessRemoteTaskManager & "," & CanUseRemoteCommandPrompt & "," & CanRemoteFileSearch & "," & CanRemoteMimicScript & "," & CanAccessInventoryViewer & "," & EventViewer & "," & EventAllowedToClear & "," & CanAdminYouID & "," & CanDeployMsi & "," & CanAdminSoftwareLicencing & "," & CanAccessResourceGraphs & "," & CanAdminPowerManagement & "," & CanAdminUsbTracking & "," & CInt(CanAdminPrintManagement) & "," & ShowViolationsInConsole & "," & ShowViolationAlerts & "," & AdminRequestAssistance & "," & ShowRequestAssistanceAlerts & "," & ShowAlertsInConsole & "," & ShowGeneralWorkstationAlerts & "," & CInt(AllowedToAccessPersonalGroup) & "," & CanViewWorkstations & "," & CanViewConsoles & "," & AllowedToControl & "," & CanTalkAndListen & "," & BypassRemoteControlSecurity & "," & ConfirmOnRemoteView & "," & CInt(FavouritesAccessLevel) & "," & m_BasicConsole & "," & CanLogOniOS & "," & CanLogOffiOS
                    End Get
                    Set(ByVal value As String)
                        ' Split keeps empty pieces, so an empty EntityName still takes its own
                        ' slot and the positions read below stay aligned.
                        Dim lst() As String = value.Split(",".ToCharArray)
                        ' With c at 74, a full line has 77 fields: indices 0 to 73 hold the first
                        ' rights, 74 holds BasicConsole, and 75 and 76 hold the two iOS rights.
                        ' For example, a name with two commas gives 79 pieces. The join takes 79 -
                        ' 76 = 3 pieces from index 2 as the name, Skip(79 - 74) keeps the last 74,
                        ' and the result is again 2 + 1 + 74 = 77 fields.
                        Dim c As Int32 = 74 'increment as new access rights are added
                        ' A line longer than the c + 3 fields the getter writes holds a name with
                        ' commas, so the fields from index 2 that make up the name are joined again.
                        If lst.Length > c + 3 Then lst = lst.Take(2).Concat({String.Join(",", lst, 2, lst.Length - (c + 2))}).Concat(lst.Skip(lst.Length - c)).ToArray()
                        ' A line with fewer than 74 fields assigns nothing, so every property
                        ' keeps the value it had before the set. CBool and Enum.Parse throw on a
                        ' piece they cannot read, and because there is no Try here, the fields
                        ' assigned before that piece stay changed.
                        If lst.Length >= c Then
                            mCanAccessTaltetraConsole = CBool(lst(0))
                            mFullAccess = CBool(lst(1))
                            mEntityName = lst(2)
                            ' Enum.Parse accepts the integer text the getter writes and also a
                            ' member name; an integer with no matching member is still stored as
                            ' that number.
                            mEntityType = CType([Enum].Parse(GetType(EntityType), lst(3)), EntityType)
                            mAllowedToAddGroups = CBool(lst(4))
                            mAllowedToAddPolicies = CBool(lst(5))
                            mPasswordNeeded = CBool(lst(6))
                            m_MustEnterTaltetraPasswordToAccessConsole = CBool(lst(7))
                            ViewThumbnails = CBool(lst(8))
                            ViewRoomLayout = CBool(lst(9))
                            CanLockGroup = CBool(lst(10))
                            CanLockInternet = CBool(lst(11))
                            CanDisablePrinting = CBool(lst(12))
                            CanMuteSound = CBool(lst(13))
                            CanDisableUSB = CBool(lst(14))
                            CanLockUser = CBool(lst(15))
                            CanBroadcast = CBool(lst(16))
                            CanScreenshot = CBool(lst(17))
                            CanRecordScreen = CBool(lst(18))
                            CanSendMessage = CBool(lst(19))
                            CanCreateForum = CBool(lst(20))
                            CanUseExam = CType([Enum].Parse(GetType(ExamType), lst(21)), ExamType)
                            CanQuickQuestion = CBool(lst(22))
                            CanSendFiles = CBool(lst(23))
                            CanRunAsOnSendFile = CBool(lst(24))
                            CanCollectFiles = CBool(lst(25))
                            CanRunWebandFile = CBool(lst(26))
                            CanRunAsOnRunWebandFile = CBool(lst(27))
                            CanAssignTask = CBool(lst(28))
                            CanPowerOn = CBool(lst(29))
                            CanPowerOff = CBool(lst(30))
                            CanRestart = CBool(lst(31))
                            CanLogOn = CBool(lst(32))
                            CanLogOff = CBool(lst(33))
                            CanStandby = CBool(lst(34))
                            CanHibernate = CBool(lst(35))
                            CanLockStation = CBool(lst(36))
                            CanUnlockStation = CBool(lst(37))
                            CanUseBlockList = CBool(lst(38))
                            CanUseAllowList = CBool(lst(39))
                            CanUseKeywordList = CBool(lst(40))
                            CanUseAdvancedPolicies = CType([Enum].Parse(GetType(AdvancedPolicyAccess), lst(41)), AdvancedPolicyAccess)
                            CanUseLogViewer = CType([Enum].Parse(GetType(AdvancedPolicyAccess), lst(42)), AdvancedPolicyAccess)
                            CanDisableADAccounts = CBool(lst(43))
                            CanEnableAdAccounts = CBool(lst(44))
                            CanChangePasswords = CBool(lst(45))
                            CanAccessRemoteTaskManager = CBool(lst(46))
                            CanUseRemoteCommandPrompt = CBool(lst(47))
                            CanRemoteFileSearch = CBool(lst(48))
                            CanRemoteMimicScript = CBool(lst(49))
                            CanAccessInventoryViewer = CBool(lst(50))
                            EventViewer = CBool(lst(51))
                            EventAllowedToClear = CBool(lst(52))
                            CanAdminYouID = CBool(lst(53))
                            CanDeployMsi = CBool(lst(54))
                            CanAdminSoftwareLicencing = CBool(lst(55))
                            CanAccessResourceGraphs = CBool(lst(56))
                            CanAdminPowerManagement = CBool(lst(57))
                            CanAdminUsbTracking = CBool(lst(58))
                            CanAdminPrintManagement = CType([Enum].Parse(GetType(PrintAccess), lst(59)), PrintAccess)
                            ShowViolationsInConsole = CBool(lst(60))
                            ShowViolationAlerts = CBool(lst(61))
                            AdminRequestAssistance = CBool(lst(62))
                            ShowRequestAssistanceAlerts = CBool(lst(63))
                            ShowAlertsInConsole = CBool(lst(64))
                            ShowGeneralWorkstationAlerts = CBool(lst(65))
                            AllowedToAccessPersonalGroup = CType([Enum].Parse(GetType(PersonalGroupAccessType), lst(66)), PersonalGroupAccessType)
                            CanViewWorkstations = CBool(lst(67))
                            CanViewConsoles = CBool(lst(68))
                            AllowedToControl = CBool(lst(69))
                            CanTalkAndListen = CBool(lst(70))
                            BypassRemoteControlSecurity = CBool(lst(71))
                            ConfirmOnRemoteView = CBool(lst(72))
                            FavouritesAccessLevel = CType([Enum].Parse(GetType(FavouritesData.Favourite_Access_Level), lst(73)), FavouritesData.Favourite_Access_Level)
                        End If

                        ' A line of exactly 75 fields carries BasicConsole but no iOS rights, so
                        ' CanLogOniOS and CanLogOffiOS keep their current values. A 76-field line
                        ' passes neither this test nor the next, so BasicConsole is not read from
                        ' it.
                        If lst.Length = c + 1 Then
                            m_BasicConsole = CBool(lst(74))
                        End If

                        ' Only a 77-field line, the length the getter writes and the rejoin
                        ' produces, sets all three trailing rights.
                        If lst.Length = c + 3 Then
                            m_BasicConsole = CBool(lst(74))
                            CanLogOniOS = CBool(lst(75))
                            CanLogOffiOS = CBool(lst(76))
                        End If
                    End Set
                End Property

                ''' <summary>
                ''' XmlIgnore keeps this property out of XML output; its value is saved at index 7
                ''' of SerializeAsString instead.
                ''' </summary>
                <XmlIgnore()> Public Property MustEnterTaltetraPasswordToAccessConsole() As Boolean
                    Get
                        Return m_MustEnterTaltetraPasswordToAccessConsole
                    End Get
                    Set(ByVal value As Boolean)
                        m_MustEnterTaltetraPasswordToAccessConsole = value
                    End Set
                End Property

                ''' <summary>
                ''' Saved at index 74 of the string, so it is restored only from lines of 75 or 77
                ''' fields.
                ''' </summary>
                <XmlIgnore()> Public Property BasicConsole() As Boolean
                    Get
                        Return m_BasicConsole
                    End Get
                    Set(ByVal value As Boolean)
                        m_BasicConsole = value
                    End Set
                End Property

                ''' <summary>
                ''' The flag can change only through SetMadeChangesToThisEntity, and
                ''' SerializeAsString does not write it.
                ''' </summary>
                <XmlIgnore()> Public ReadOnly Property MadeChangesToThisEntity() As Boolean
                    Get
                        Return m_MadeChangesToThisEntity
                    End Get
                End Property
                ''' <summary>
                ''' No property setter in this class changes the flag, so callers must set and clear
                ''' it themselves.
                ''' </summary>
                Public Sub SetMadeChangesToThisEntity(ByVal pMadeChanges As Boolean)
                    m_MadeChangesToThisEntity = pMadeChanges
                End Sub
                ''' <summary>
                ''' Case-insensitive linear match against mSystemPolices; any exception, such as
                ''' that array being Nothing, gives False instead of propagating.
                ''' </summary>
                Private Function IsSystemPolicy(ByVal p_PolicyName As String) As Boolean
                    Try

                        For x As Integer = 0 To mSystemPolices.Length - 1 Step 1
                            If String.Compare(p_PolicyName, mSystemPolices(x), True) = 0 Then Return True
                        Next
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function


                ''' <summary>
                ''' Saved at index 6 of the string, separate from
                ''' MustEnterTaltetraPasswordToAccessConsole at index 7.
                ''' </summary>
                <XmlIgnore()> Public Property PasswordNeeded() As Boolean
                    Get
                        Return mPasswordNeeded
                    End Get
                    Set(ByVal value As Boolean)
                        mPasswordNeeded = value
                    End Set
                End Property
                ''' <summary>
                ''' The getter can report True while the stored field is False, because any
                ''' personal-group access other than NoAccess also grants console access.
                ''' SerializeAsString writes the field, not this result, so saving and loading keeps
                ''' the stored False.
                ''' </summary>
                <XmlIgnore()> Public Property CanAccessTaltetraConsole() As Boolean
                    Get
                        Dim b As Boolean = mCanAccessTaltetraConsole
                        If mCanAccessTaltetraConsole = False AndAlso AllowedToAccessPersonalGroup <> PersonalGroupAccessType.NoAccess Then
                            Return True
                        End If
                        Return b
                    End Get
                    Set(ByVal value As Boolean)
                        mCanAccessTaltetraConsole = value
                    End Set
                End Property

                ''' <summary>
                ''' When True, every group check below grants its right without consulting
                ''' GroupsConsoleCanAccess.
                ''' </summary>
                <XmlIgnore()> Public Property FullAccess() As Boolean
                    Get
                        Return mFullAccess
                    End Get
                    Set(ByVal value As Boolean)
                        mFullAccess = value
                    End Set
                End Property
                ''' <summary>
                ''' This list is not part of the string and is not marked XmlIgnore, so
                ''' XmlSerializer writes it as its own element. It may be Nothing, which
                ''' GetGroupAccess treats as no access.
                ''' </summary>
                Public Property GroupsConsoleCanAccess() As List(Of clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsGroupsAccess)
                    Get
                        Return mGroupsConsoleCanAccess
                    End Get
                    Set(ByVal value As List(Of clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsGroupsAccess))
                        mGroupsConsoleCanAccess = value
                    End Set
                End Property
                ''' <summary>
                ''' Like the groups list, this is kept outside SerializeAsString and serialised by
                ''' XmlSerializer as a separate element.
                ''' </summary>
                Public Property PoliciesConsoleCanAccess() As List(Of clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess)
                    Get
                        Return mPoliciesConsoleCanAccess
                    End Get
                    Set(ByVal value As List(Of clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess))
                        mPoliciesConsoleCanAccess = value
                    End Set
                End Property

                ''' <summary>
                ''' Saved at index 2 of the string; the setter recovers commas in it only when the
                ''' line splits into more than 77 pieces.
                ''' </summary>
                <XmlIgnore()> Public Property EntityName() As String
                    Get
                        Return mEntityName
                    End Get
                    Set(ByVal value As String)
                        mEntityName = value
                    End Set
                End Property
                ''' <summary>
                ''' Written as its integer value and read back at index 3 with Enum.Parse.
                ''' </summary>
                <XmlIgnore()> Public Property EntityType() As EntityType
                    Get
                        Return mEntityType
                    End Get
                    Set(ByVal value As EntityType)
                        mEntityType = value
                    End Set
                End Property

                ''' <summary>
                ''' Full access short-circuits to ModifyAccess. Otherwise the first non-Nothing
                ''' entry whose GroupName matches case-insensitively decides, so an entry named Lab1
                ''' answers a query for LAB1. With no match, a Nothing list, or an exception, the
                ''' result is NoAccess.
                ''' </summary>
                Public Function GetGroupAccess(ByVal pGroupName As String) As AccessType
                    Try
                        If mFullAccess = True Then Return AccessType.ModifyAccess
                        If mGroupsConsoleCanAccess Is Nothing Then Return AccessType.NoAccess
                        For x As Integer = 0 To mGroupsConsoleCanAccess.Count - 1 Step 1
                            If mGroupsConsoleCanAccess(x) Is Nothing = False Then
                                If String.Compare(mGroupsConsoleCanAccess(x).GroupName, pGroupName, True) = 0 Then
                                    Return mGroupsConsoleCanAccess(x).AccessType
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' Logging has its own Try, so a failure while logging cannot escape, and
                        ' the method still falls through to NoAccess.
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch
                        End Try
                    End Try
                    Return AccessType.NoAccess
                End Function

                Public Function GetGroupAccessInstance(ByVal pGroupName As String) As clsGroupsAccess
                    Try
                        ' With full access, a new object is built and returned; it is not added to
                        ' mGroupsConsoleCanAccess, so it does not change what later lookups
                        ' return.
                        If mFullAccess = True Then Return New clsGroupsAccess(pGroupName, AccessType.ModifyAccess)
                        ' GetGroupCanAccessID gives the list index of the group's entry, or a
                        ' value below zero when there is none, in which case Nothing is returned.
                        Dim i As Int32 = GetGroupCanAccessID(pGroupName)
                        If i > -1 Then Return mGroupsConsoleCanAccess(i)
                        Return Nothing
                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData Is Nothing = False Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        Catch
                        End Try
                    End Try
                    Return Nothing
                End Function


                ''' <summary>
                ''' Grants only when the group's entry has ModifyAccess and its ManageGroupMembers
                ''' answer is Yes. Lesser access, a missing entry, or any exception all give False.
                ''' The three methods that follow use the same steps, each with its own extended
                ''' right.
                ''' </summary>
                Public Function AllowedToManageGroupMembers(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess = True Then Return True
                        Dim i As Int32 = GetGroupCanAccessID(pGroupName)
                        If i > -1 Then
                            If mGroupsConsoleCanAccess(i).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(i).ExtendedAccessRights.ManageGroupMembers = AnswerType.Yes Then
                                    Return True
                                End If
                                Return False
                            End If
                            Return False
                        End If
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function
                ''' <summary>
                ''' Policy management needs ModifyAccess plus ManageGroupPolicies set to Yes; any
                ''' thrown exception is reported as False rather than raised.
                ''' </summary>
                Public Function AllowedToManageGroupPolicies(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess = True Then Return True
                        Dim i As Int32 = GetGroupCanAccessID(pGroupName)
                        If i > -1 Then
                            If mGroupsConsoleCanAccess(i).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(i).ExtendedAccessRights.ManageGroupPolicies = AnswerType.Yes Then
                                    Return True
                                End If
                                Return False
                            End If
                            Return False
                        End If
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function
                ''' <summary>
                ''' Classroom layout rights follow the same rule, reading ManageClassRoomLayout from
                ''' the entry's extended rights.
                ''' </summary>
                Public Function AllowedToManageClassRoomLayout(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess = True Then Return True
                        Dim i As Int32 = GetGroupCanAccessID(pGroupName)
                        If i > -1 Then
                            If mGroupsConsoleCanAccess(i).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(i).ExtendedAccessRights.ManageClassRoomLayout = AnswerType.Yes Then
                                    Return True
                                End If
                                Return False
                            End If
                            Return False
                        End If
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function


                ''' <summary>
                ''' Deleting needs ModifyAccess plus DeleteGroup set to Yes; any other answer denies
                ''' it, even when the group has modify access.
                ''' </summary>
                Public Function AllowedToDeleteGroup(ByVal pGroupName As String) As Boolean
                    Try
                        If mFullAccess = True Then Return True
                        Dim i As Int32 = GetGroupCanAccessID(pGroupName)
                        If i > -1 Then
                            If mGroupsConsoleCanAccess(i).AccessType = AccessType.ModifyAccess Then
                                If mGroupsConsoleCanAccess(i).ExtendedAccessRights.DeleteGroup = AnswerType.Yes Then
                                    Return True
                                End If
                                Return False
                            End If
                            Return False
                        End If
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Function


            End Class

        End Class

    End Class
End Class
