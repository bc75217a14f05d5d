' Keeps the named policies for the application data in one list and handles adding, removing,
' renaming, looking up and saving them. Each edit updates the list, sets the pending-changes flag
' and passes renames and removals on to console access rights and groups. GeneratePoliciesMD5Hash
' turns the whole object into a cached string and an MD5 hash, but only while changes are pending.
' SaveChanges writes that string to the policies file under a timed lock. Option Compare Text
' makes the plain "=" name checks below case-insensitive, which matches the case-insensitive
' String.Compare lookups.
Option Compare Text

Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.ServiceProcess
Imports System.Net.Sockets
Imports System.Net.Mail
Imports Microsoft.Win32

Partial Public Class clsApplicationData

  Partial Public Class clsPolicies

    ''' <summary>
    ''' Pending-changes flag. The edit methods set it to True. GeneratePoliciesMD5Hash clears it
    ''' when it rebuilds the cache, and SaveChanges sets it back to True if the write throws.
    ''' </summary>
    Private m_ChangesNeedSaving As Boolean = False

    ''' <summary>
    ''' Holds the policies. Add and rename re-sort it with SortPolicies. Lookups scan it in order
    ''' and give back positions, so an index from GetPolicyIDFromName only holds until the next add,
    ''' remove or sort.
    ''' </summary>
    Private m_policies As New List(Of clsPolicy)

    ''' <summary>
    ''' A list of any policies that cannot be changed / modified or removed
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SystemPolices() As String = {"DRUGS", "GAMBLING", "HACKING", "PORN", "RACISM", "VIOLENCE"}

    ''' <summary>
    ''' Is this application the Taltetra Client application that needs to load / save to the  DB and registry
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ApplicationIsTaltetraClientApplication As Boolean = False

    ''' <summary>
    ''' SaveChanges locks on this object with TimedLock, so only one save builds and writes the file
    ''' at a time.
    ''' </summary>
    Private m_LockObject As New Object

    ''' <summary>
    ''' Matches names case-insensitively because of Option Compare Text. It is True only if a policy
    ''' with this name has its federation flag set to Yes, and any exception while scanning gives
    ''' False.
    ''' </summary>
    Private Function IsFederationPolicy(ByVal p_PolicyName As String) As Boolean
      Try
        For i As Integer = 0 To m_policies.Count - 1
          If m_policies.Item(i).PolicyName = p_PolicyName AndAlso m_policies(i).IsFederationPolicy = AnswerType.Yes Then
            Return True
          End If
        Next i

        Return False
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
      ' Keeps going if any single policy throws, so every other policy still gets the reference.
      On Error Resume Next
      m_ReferenceToApplicationData = p_Ref
      ' Passes the reference on to every policy already in the list. Policies added later get it
      ' from their constructor or from AddNewPolicy.
      For Each pPolicy As clsPolicy In m_policies
        pPolicy.SetRefToApplicationData(p_Ref)
      Next
    End Sub

    Public Property PolicyList() As List(Of clsPolicy)
      Get
        Return m_policies
      End Get
      Set(ByVal value As List(Of clsPolicy))
        ' Replaces the list as it is. It is not re-sorted here and the pending-changes flag is not
        ' set.
        m_policies = value
      End Set
    End Property

    Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
      Get
        Return m_ReferenceToApplicationData
      End Get
    End Property

    Public ReadOnly Property PoliciesMD5Hash() As String
      Get
        Return m_PoliciesMD5Hash
      End Get
    End Property

    Public Property ChangesNeedSaving() As Boolean
      Get
        Return m_ChangesNeedSaving
      End Get
      Set(ByVal value As Boolean)
        m_ChangesNeedSaving = value
      End Set
    End Property

    ''' <summary>
    ''' This needs to be called manually, very first time only if there is no policies config file. Saves the changes to disk
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateDefaultPoliciesAndSave()
      ' Adds the six system policies and then six groups of five lists each (Block, Action,
      ' Settings, White, Allow), 36 policies in all. Existing names are not checked first.
      Try
        'only create the default system policies if we need to
        For i As Integer = 0 To m_SystemPolices.Length - 1
          m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, m_SystemPolices(i), PolicyType.Block))
        Next

        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Entire Network Block List>", PolicyType.Block))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Entire Network Action List>", PolicyType.Action))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Entire Network Settings List>", PolicyType.Setting))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Entire Network White List>", PolicyType.Whitelist))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Entire Network Allow List>", PolicyType.Allow))
        'set up some default settings for this group
        Dim pPolicy As clsPolicy = GetPolicyDetails("<Entire Network Settings List>")
        If pPolicy IsNot Nothing Then
          Dim pSettingItem As New clsPolicy.clsSettingListItem
          pSettingItem.SettingType = GroupSettingType.OnlyFilterIEWebTraffic
          pSettingItem.SettingParamaters = ""
          ' Each default setting is added as the string form of a setting item whose parameters
          ' are empty.
          pPolicy.AddSettingItem(pSettingItem.GetPolicySettingsAsString)
          pSettingItem = Nothing

          pSettingItem = New clsPolicy.clsSettingListItem
          pSettingItem.SettingType = GroupSettingType.DisablePCredit
          pSettingItem.SettingParamaters = ""
          pPolicy.AddSettingItem(pSettingItem.GetPolicySettingsAsString)
          pSettingItem = Nothing

          pSettingItem = New clsPolicy.clsSettingListItem
          pSettingItem.SettingType = GroupSettingType.HideWinlogonApp
          pSettingItem.SettingParamaters = ""
          pPolicy.AddSettingItem(pSettingItem.GetPolicySettingsAsString)
          pSettingItem = Nothing

          pSettingItem = New clsPolicy.clsSettingListItem
          pSettingItem.SettingType = GroupSettingType.DoNotShowBatteryLevelWarning
          pSettingItem.SettingParamaters = ""
          pPolicy.AddSettingItem(pSettingItem.GetPolicySettingsAsString)
          pSettingItem = Nothing
        End If

        pPolicy = Nothing
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Internet Banned Block List>", PolicyType.Block))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Internet Banned Action List>", PolicyType.Action))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Internet Banned Settings List>", PolicyType.Setting))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Internet Banned White List>", PolicyType.Whitelist))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Internet Banned Allow List>", PolicyType.Allow))
        'set up some default settings for this group
        pPolicy = Nothing
        ' Lookup is by name, so it finds the new entry even though the list is only sorted at the
        ' end.
        pPolicy = GetPolicyDetails("<Internet Banned Action List>")
        If pPolicy IsNot Nothing Then
          Dim pActionItem As New clsPolicy.clsActionListItem
          pActionItem.ActionType = PolicyActionType.Disable_Internet
          ' Every default action in this method sets both PerformActionAt and PerformActionUntil
          ' to -1.
          pActionItem.PerformActionAt = -1
          pActionItem.PerformActionUntil = -1
          pPolicy.AddActionItem(pActionItem.GetPolicyActionAsString)
          pActionItem = Nothing
        End If

        pPolicy = Nothing
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Screens Locked Block List>", PolicyType.Block))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Screens Locked Action List>", PolicyType.Action))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Screens Locked Settings List>", PolicyType.Setting))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Screens Locked White List>", PolicyType.Whitelist))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Screens Locked Allow List>", PolicyType.Allow))
        'set up some default settings for this group
        pPolicy = GetPolicyDetails("<Screens Locked Action List>")
        If pPolicy IsNot Nothing Then
          Dim pActionItem As New clsPolicy.clsActionListItem
          pActionItem.ActionType = PolicyActionType.Lock_Screen
          pActionItem.PerformActionAt = -1
          pActionItem.PerformActionUntil = -1
          pPolicy.AddActionItem(pActionItem.GetPolicyActionAsString)
          pActionItem = Nothing
        End If

        pPolicy = Nothing
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Printing Disabled Block List>", PolicyType.Block))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Printing Disabled Action List>", PolicyType.Action))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Printing Disabled Settings List>", PolicyType.Setting))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Printing Disabled White List>", PolicyType.Whitelist))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Printing Disabled Allow List>", PolicyType.Allow))
        'set up some default settings for this group
        pPolicy = GetPolicyDetails("<Printing Disabled Action List>")
        If pPolicy IsNot Nothing Then
          Dim pActionItem As New clsPolicy.clsActionListItem
          pActionItem.ActionType = PolicyActionType.Disable_Printing
          pActionItem.PerformActionAt = -1
          pActionItem.PerformActionUntil = -1
          pPolicy.AddActionItem(pActionItem.GetPolicyActionAsString)
          pActionItem = Nothing
        End If

        pPolicy = Nothing
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Removable Media Disabled Block List>", PolicyType.Block))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Removable Media Disabled Action List>", PolicyType.Action))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Removable Media Disabled Settings List>", PolicyType.Setting))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Removable Media Disabled White List>", PolicyType.Whitelist))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Removable Media Disabled Allow List>", PolicyType.Allow))
        'set up some default settings for this group
        pPolicy = GetPolicyDetails("<Removable Media Disabled Action List>")
        If pPolicy IsNot Nothing Then
          Dim pActionItem As New clsPolicy.clsActionListItem
          pActionItem.ActionType = PolicyActionType.Disable_Removable_Media
          pActionItem.PerformActionAt = -1
          pActionItem.PerformActionUntil = -1
          pPolicy.AddActionItem(pActionItem.GetPolicyActionAsString)
          pActionItem = Nothing
        End If

        pPolicy = Nothing
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Sound Muted Block List>", PolicyType.Block))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Sound Muted Action List>", PolicyType.Action))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Sound Muted Settings List>", PolicyType.Setting))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Sound Muted White List>", PolicyType.Whitelist))
        m_policies.Add(New clsPolicy(m_ReferenceToApplicationData, "<Sound Muted Allow List>", PolicyType.Allow))
        'set up some default settings for this group
        pPolicy = GetPolicyDetails("<Sound Muted Action List>")
        If pPolicy IsNot Nothing Then
          Dim pActionItem As New clsPolicy.clsActionListItem
          pActionItem.ActionType = PolicyActionType.Mute_Sound
          pActionItem.PerformActionAt = -1
          pActionItem.PerformActionUntil = -1
          pPolicy.AddActionItem(pActionItem.GetPolicyActionAsString)
          pActionItem = Nothing
        End If
        pPolicy = Nothing

        Dim pSort As Comparison(Of clsPolicy) = AddressOf SortPolicies
        ' A single sort after all 36 additions puts the "<Entire Network" lists first and orders
        ' the rest by name.
        m_policies.Sort(pSort)
        pSort = Nothing

        ' Setting the flag makes SaveChanges rebuild the cache and write the file straight away.
        m_ChangesNeedSaving = True

        SaveChanges()

      Catch ex As Exception
        Try
          ' Failures are only logged. Policies added before the failure stay in the list, and
          ' nothing is saved.
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
      End Try
    End Sub

    ''' <summary>
    ''' Returns False when saving is not allowed or the write fails. A failed write is logged and
    ''' the changes stay marked for saving.
    ''' </summary>
    Public Function SaveChanges() As Boolean
      Try
        ' Everything from here to End Using runs while the lock on m_LockObject is held.
        Using LockMe As TimedLock = TimedLock.Lock(m_LockObject, 10)
          ' When saving is not allowed but changes are pending, this only refreshes the cached
          ' string and hash so PoliciesMD5Hash matches the list in memory, and then reports False.
          If Not m_ReferenceToApplicationData.AllowedToSaveChange AndAlso m_ChangesNeedSaving Then
            GeneratePoliciesMD5Hash()
            Return False
          End If

          Try
            ' With no pending changes nothing is written and the result is True.
            If m_ChangesNeedSaving Then
              Try
                ' GetAllPoliciesInformationAsString clears m_ChangesNeedSaving by regenerating
                ' the cache, so each change set is written once unless the write fails. WriteNew
                ' replaces the whole file.
                ReadToOrWriteToTextFile(m_ReferenceToApplicationData.TaltetraPoliciesFilename, GetAllPoliciesInformationAsString(False), ReadOrWrite.WriteNew, False)
              Catch ex As Exception
                ' Sets the flag back, because GetAllPoliciesInformationAsString had already
                ' cleared it before the write threw.
                m_ChangesNeedSaving = True
                Try
                  m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                Catch ex2 As Exception
                End Try
                Return False
              End Try
            End If
          Catch ex As Exception
            Try
              ' Any other failure inside the lock is logged and the method still ends with True.
              If m_ReferenceToApplicationData IsNot Nothing Then
                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
              End If
            Catch ex2 As Exception

            End Try
          End Try
        End Using
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            ' Failures outside the inner handlers, including while taking the lock, are logged and
            ' also end in True.
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
      End Try

      Return True
    End Function


    Public Function AddNewPolicy(ByVal p_Serialised As String, Optional ByVal p_ForPersonalGroup As Boolean = False) As Boolean
      ' Builds a policy from its XML form and links it to this application data. It then goes
      ' through the same duplicate checks as the other overloads, and a parse failure returns
      ' False.
      Try
        Dim pPolicy As New clsApplicationData.clsPolicies.clsPolicy
        pPolicy = DirectCast(clsXMLSerialise.DeSerialise(p_Serialised, pPolicy.GetType), clsApplicationData.clsPolicies.clsPolicy)
        pPolicy.SetRefToApplicationData(m_ReferenceToApplicationData)
        Return AddNewPolicy(pPolicy, p_ForPersonalGroup)
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function AddNewPolicy(ByVal pPolicyName As String, ByVal pPolicyType As PolicyType, Optional ByVal p_ForPersonalGroup As Boolean = False) As Boolean
      Try
        ' Creates an empty policy of the given type and adds it through the main overload.
        Dim pPolicy As New clsApplicationData.clsPolicies.clsPolicy(m_ReferenceToApplicationData, pPolicyName, pPolicyType)
        Return AddNewPolicy(pPolicy, p_ForPersonalGroup)
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function AddNewPolicy(ByVal p_Policy As clsApplicationData.clsPolicies.clsPolicy, Optional ByVal p_ForPersonalGroup As Boolean = False) As Boolean
      Try
        'first check if it exists
        Dim lngID As Integer = GetPolicyIDFromName(p_Policy.PolicyName)
        If lngID = -1 Then
          'add it
          m_policies.Add(p_Policy)
          'ensure that the policies are sorted correctly
          Dim pSort As Comparison(Of clsPolicy) = AddressOf SortPolicies
          ' The list is re-sorted after every addition, which can change the index of policies
          ' already in it.
          m_policies.Sort(pSort)
          pSort = Nothing

          ' Every console access-rights set is given modify access to the new policy, unless it
          ' was added for a personal group.
          Dim p_ConsolePolicyAccessRights As New clsTaltetraSettings.clsConsoleAccessRights.clsPolicyAccess
          p_ConsolePolicyAccessRights.PolicyName = p_Policy.PolicyName
          p_ConsolePolicyAccessRights.AccessType = AccessType.ModifyAccess
          If Not p_ForPersonalGroup Then
            m_ReferenceToApplicationData.m_TaltetraSettings.ConsoleAccessRights.AddPolicyToAllAccessRights(p_ConsolePolicyAccessRights)
          End If
          p_ConsolePolicyAccessRights = Nothing

          'SaveCahanges
          m_ChangesNeedSaving = True
          Return True
        Else
          'exists (so only overwrite if its a system policy)
          If p_Policy.IsSystemPolicy Then
            ' Replaces the entry at the matched index. The list is not re-sorted and access rights
            ' are left as they are, because the name already exists.
            m_policies(lngID) = p_Policy
            m_ChangesNeedSaving = True
            Return True
          End If

          'can't overwrite an existing policy
          Return False
        End If
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
      End Try

      Return False
    End Function

    Public Function RemovePolicy(ByVal pPolicyName As String) As Boolean
      Try
        ' A federation policy skips the system-policy check, so it can be removed even when its
        ' name is a system one. Every other system policy is refused.
        If IsFederationPolicy(pPolicyName) Then

        Else
          If IsSystemPolicy(pPolicyName) Then
            Return False
          End If
        End If

        Dim lngID As Integer = GetPolicyIDFromName(pPolicyName)
        ' An unknown name falls through to the final False.
        If lngID > -1 Then
          m_policies.RemoveAt(lngID)
          ' Removes the policy everywhere else it is used: first from every console access-rights
          ' set, then from each group's policy links.
          m_ReferenceToApplicationData.m_TaltetraSettings.ConsoleAccessRights.RemovePolicyFromAllAccessRights(pPolicyName)
          'remove the policy from any associated groups
          For Each pGroup As ApplicationDataDLL.clsApplicationData.clsGroups.clsGroup In m_ReferenceToApplicationData.Groups.GroupsList
            pGroup.RemoveGroupPolicy(pPolicyName)
          Next

          'to force a save of the policies
          m_ChangesNeedSaving = True

          Return True
        End If
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
        Return False
      End Try

      ' Reached only when no policy has the name.
      Return False
    End Function

    Public Function RenamePolicy(ByVal pOldPolicyName As String, ByVal pNewPolicyName As String) As Boolean
      Try
        ' Returns False if the old name is not found.
        Dim lngID As Integer = GetPolicyIDFromName(pOldPolicyName)
        If lngID > -1 Then
          Dim lngNewID As Integer = GetPolicyIDFromName(pNewPolicyName)
          ' The check ignores case, so changing only the case of a name (for example "Games" to
          ' "GAMES") finds the policy itself here and is refused.
          If lngNewID > -1 Then
            'a policy with the new name already exists, we cant change to this
            Return False
          End If

          ' Renames the stored object in place. Sorting afterwards can move it to a different
          ' index.
          m_policies(lngID).PolicyName = pNewPolicyName
          'and re-sort the policies
          Dim pSort As Comparison(Of clsPolicy) = AddressOf SortPolicies
          m_policies.Sort(pSort)
          pSort = Nothing

          'we assume we can, so now rename the policy if it is used in any of the Admin level access lists
          m_ReferenceToApplicationData.m_TaltetraSettings.ConsoleAccessRights.EditPolicyNameForAllAccessRights(pOldPolicyName, pNewPolicyName)
          'we can also rename policies from associated groups
          For Each pGroup As ApplicationDataDLL.clsApplicationData.clsGroups.clsGroup In m_ReferenceToApplicationData.Groups.GroupsList
            pGroup.RenameGroupPolicy(pOldPolicyName, pNewPolicyName)
          Next

          'to force a save of the policies
          m_ChangesNeedSaving = True

          Return True
        Else
          Return False
        End If
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
      End Try

      Return False
    End Function

    ''' <summary>
    ''' Orders names case-insensitively. Names starting with "&lt;Entire Network" sort ahead of
    ''' all others, so those policies end up at the top. The Left checks are also
    ''' case-insensitive under Option Compare Text.
    ''' </summary>
    Private Function SortPolicies(ByVal x As clsPolicy, ByVal y As clsPolicy) As Integer
      ' Nothing sorts before any policy, and two Nothing entries are equal.
      If x Is Nothing Then
        If y Is Nothing Then
          ' If x is null and y is null, they're
          ' equal. 
          Return 0
        Else
          ' If x is null and y is not null, y
          ' is greater. 
          Return -1
        End If
      Else
        ' If x is not null...
        If y Is Nothing Then
          ' ...and y is null, x is greater.
          Return 1
        Else
          'If we reach this point we can compare the two policiy names
          'we ALWAYS want the entire network policiy names to be at the top
          Dim lngResult As Integer = String.Compare(x.PolicyName, y.PolicyName, True)
          ' "<Entire Network" is exactly 15 characters long, so Left reads the whole prefix. A
          ' shorter name is returned whole and simply fails the match.
          Dim blnXIsEntireNetwork As Boolean = (Left(x.PolicyName, 15) = "<Entire Network")
          Dim blnYIsEntireNetwork As Boolean = (Left(y.PolicyName, 15) = "<Entire Network")
          ' An "<Entire Network" name always comes before any other name, whatever the plain
          ' comparison said.
          If blnXIsEntireNetwork AndAlso Not blnYIsEntireNetwork Then
            lngResult = -1
          ElseIf blnYIsEntireNetwork AndAlso Not blnXIsEntireNetwork Then
            lngResult = 1
          End If

          Return lngResult
        End If
      End If
    End Function

    Public Function GetAllPoliciesInformationAsString(ByVal p_Compress As Boolean) As String
      ' Refreshes the cache first. If nothing changed since the last refresh, the earlier cached
      ' string is returned.
      GeneratePoliciesMD5Hash()
      If p_Compress Then
        ' Compresses the cached string, which was built with or without compression depending on
        ' CompressApplicationData.
        Return clsUtils.CompressStringToBase64String(m_PoliciesCacheAsString)
      Else
        Return m_PoliciesCacheAsString
      End If
    End Function

    Public Sub GeneratePoliciesMD5Hash()
      Try
        ' Without pending changes, the cache and hash keep their last values. This is also how
        ' repeated calls skip the serialisation work.
        If Not m_ChangesNeedSaving Then Exit Sub
        ' The flag is cleared before serialising, so a failure below leaves it False, with the old
        ' cache and hash.
        m_ChangesNeedSaving = False

        If m_ReferenceToApplicationData.CompressApplicationData Then
          ' Serialises the whole collection, list included, as XML. It is stored as a compressed
          ' Base64 string when the application data asks for compression.
          m_PoliciesCacheAsString = clsUtils.CompressStringToBase64String(clsXMLSerialise.Serialise(Me))
        Else
          m_PoliciesCacheAsString = clsXMLSerialise.Serialise(Me)
        End If
        ' The hash is taken over the stored string, so it changes with the compression setting as
        ' well as with the policies.
        m_PoliciesMD5Hash = clsUtils.GetMD5(m_PoliciesCacheAsString)

        If m_ApplicationIsTaltetraClientApplication Then
          ' In the client application the cached string is dropped after hashing, and only the
          ' hash is kept.
          m_PoliciesCacheAsString = ""
        End If

      Catch ex As Exception
        If m_ReferenceToApplicationData IsNot Nothing Then
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        End If
      End Try
    End Sub

    Public Function GetPolicyTypeFromName(ByVal pPolicyName As String) As PolicyType
      'lets you determine what type of popup policy this is?
      Try
        ' Returns the type of the first policy whose name matches without regard to case.
        For lngCount As Integer = 0 To m_policies.Count - 1
          If String.Compare(m_policies.Item(lngCount).PolicyName, pPolicyName, True) = 0 Then
            Return m_policies.Item(lngCount).PolicyType
          End If
        Next
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
        Return PolicyType.NotSet
      End Try

      ' PolicyType.NotSet means either the name was not found or the scan failed.
      Return PolicyType.NotSet
    End Function

    Public Function GetPolicyIDFromName(ByVal pPolicyName As String) As Integer
      Try
        ' Gives the position of the first case-insensitive match, or -1 when there is none. The
        ' other methods use -1 as "not found".
        For lngCount As Integer = 0 To m_policies.Count - 1
          If String.Compare(m_policies.Item(lngCount).PolicyName, pPolicyName, True) = 0 Then
            'found
            Return lngCount
          End If
        Next
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
        Return -1
      End Try

      Return -1
    End Function

    Public Function GetListOfPolicyNames() As String()
      Try
        Dim lngCount As Integer
        Dim pListOfPolicyNames() As String
        pListOfPolicyNames = New String(0) {}

        ' ReDim replaces the one-element array above with Count + 1 slots. The last slot stays
        ' Nothing, so an empty list gives an array holding a single Nothing.
        ReDim pListOfPolicyNames(m_policies.Count) '0 based array now with one added space
        For lngCount = 0 To m_policies.Count - 1
          ' Each entry is the policy name followed by the Chr(2) separator and the policy type.
          pListOfPolicyNames(lngCount) = m_policies(lngCount).PolicyName & Chr(2) & m_policies(lngCount).PolicyType
        Next

        Return pListOfPolicyNames
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
        Return Nothing
      End Try

      Return Nothing
    End Function

    Public Function GetPolicyDetails(ByVal pPolicyName As String, Optional ByVal pPolicyID As Integer = -1) As clsPolicy
      Try
        ' A caller-supplied index skips the name lookup, and in that case the name is ignored.
        If pPolicyID = -1 Then pPolicyID = GetPolicyIDFromName(pPolicyName)
        If pPolicyID > -1 Then
          ' An index past the end gives Nothing instead of throwing. So does any index below -1,
          ' which fails the test above.
          If pPolicyID > m_policies.Count - 1 Then
            Return Nothing
          Else
            ' Returns the stored object itself, so changes the caller makes to it change the
            ' collection.
            Return m_policies(pPolicyID)
          End If
        Else
          Return Nothing
        End If
      Catch ex As Exception
        Try
          If m_ReferenceToApplicationData IsNot Nothing Then
            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
          End If
        Catch ex2 As Exception

        End Try
      End Try

      Return Nothing
    End Function

    ''' <summary>
    ''' Leaves the application data reference unset until SetReferenceToApplicationData is called.
    ''' Methods that use it, such as the add and save methods, rely on that call.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
      ' Stores the reference that new policies and the save and log calls use. The list starts
      ' empty.
      m_ReferenceToApplicationData = pReferenceToApplicationData
      m_policies.Clear()
    End Sub
  End Class
End Class
