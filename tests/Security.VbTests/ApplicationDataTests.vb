Imports AccessRight2 = ApplicationDataDLL.clsApplicationData.clsTaltetraSettings.clsConsoleAccessRights.clsAccessRight2
Imports BlockListItem = ApplicationDataDLL.clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem

' clsApplicationData keeps its files in Data beside the running assembly, so these tests run one after another.
<Collection("ApplicationData")>
Public Class ApplicationDataTests

    Private Shared Function FreshData(saveToFile As Boolean) As clsApplicationData
        ' Joined as the library joins it (the test host's base folder may lack its last separator).
        Dim folder = AppDomain.CurrentDomain.BaseDirectory & "Data"
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim data As New clsApplicationData(saveToFile)
        data.LoadGroups("", False)
        data.LoadPolicies("", False)
        Return data
    End Function

    Private Shared Function BlockItem(data As clsApplicationData, word As String, Optional actions As String = "") As BlockListItem
        Return New BlockListItem(data, word, AnswerType.Yes, AnswerType.Yes, AnswerType.Yes, AnswerType.No, AnswerType.Yes, AnswerType.No, AnswerType.No,
                                 SeverityLevel.Severe, AnswerType.No, AnswerType.No, AnswerType.No, actions, "test", "")
    End Function

    <Fact>
    Public Sub A1_NewDataMakesDefaults_SavesAndReloads()
        Dim data = FreshData(True)
        Assert.True(File.Exists(data.TaltetraGroupsFilename.Replace("\"c, "/"c)))
        Assert.NotNull(data.Groups.GetGroupDetails("Entire Network"))
        Assert.NotNull(data.Policies.GetPolicyDetails("DRUGS"))

        Assert.True(data.Policies.AddNewPolicy("Maths Block", PolicyType.Block))
        data.Policies.GetPolicyDetails("Maths Block").AddBlockedItem(clsXMLSerialise.Serialise(BlockItem(data, "poker")))
        data.Policies.SaveChanges()
        data.Groups.GetGroupDetails("Entire Network").AddGroupMember("alice", FilterType.Username)
        data.Groups.SaveChanges()

        Dim reloaded As New clsApplicationData(True)
        reloaded.LoadGroups("", False)
        reloaded.LoadPolicies("", False)
        Assert.Equal("poker", reloaded.Policies.GetPolicyDetails("Maths Block").BlockList.Single().ItemName)
        Assert.Equal(data.Groups.GroupsMD5Hash, reloaded.Groups.GroupsMD5Hash)

        ' Files another program holds open can't be read, and no defaults are saved over them.
        Dim blocked As New clsApplicationData(True)
        Using groups As New FileStream(data.TaltetraGroupsFilename.Replace("\"c, "/"c), FileMode.Open, FileAccess.ReadWrite, FileShare.None),
              policies As New FileStream(data.TaltetraPoliciesFilename.Replace("\"c, "/"c), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            blocked.LoadGroups("", False)
            blocked.LoadPolicies("", False)
        End Using
        blocked.Groups.SaveChanges()
        blocked.Policies.SaveChanges()
        reloaded.LoadGroups("", False)
        reloaded.LoadPolicies("", False)
        Assert.Equal("poker", reloaded.Policies.GetPolicyDetails("Maths Block").BlockList.Single().ItemName)
        Assert.Equal(data.Groups.GroupsMD5Hash, reloaded.Groups.GroupsMD5Hash)

        ' Downloaded data that does not parse leaves the loaded groups and policies, and their files.
        reloaded.LoadGroups("not groups", False)
        reloaded.LoadPolicies("not policies", False)
        Assert.NotNull(reloaded.Policies.GetPolicyDetails("Maths Block"))
        Dim fromDisk As New clsApplicationData(True)
        fromDisk.LoadGroups("", False)
        fromDisk.LoadPolicies("", False)
        Assert.NotNull(fromDisk.Policies.GetPolicyDetails("Maths Block"))
        Assert.Equal(data.Groups.GroupsMD5Hash, fromDisk.Groups.GroupsMD5Hash)
    End Sub

    <Fact>
    Public Sub A2_Groups_AddMemberRenameRemove()
        Dim data = FreshData(False)
        Dim group As New clsApplicationData.clsGroups.clsGroup
        group.GroupNameAndType.GroupName = "Science"
        group.GroupNameAndType.GroupType = GroupType.UserGroup
        group.SetReferenceToApplicationData(data)
        Assert.Same(group, data.Groups.AddNewGroup(group))
        Assert.Null(data.Groups.AddNewGroup(group))
        ' Entire Network stays first when a group sorting before it is added.
        Dim art As New clsApplicationData.clsGroups.clsGroup
        art.GroupNameAndType.GroupName = "Art"
        art.SetReferenceToApplicationData(data)
        data.Groups.AddNewGroup(art)
        Assert.Equal("Entire Network", data.Groups.GroupsList(0).GroupNameAndType.GroupName)
        Dim hashBefore = data.Groups.GroupsMD5Hash
        Assert.True(group.AddGroupMember("alice", FilterType.Username))
        data.Groups.GenerateGroupMD5Hash()
        Assert.NotEqual(hashBefore, data.Groups.GroupsMD5Hash)

        Dim none As New List(Of String)
        Assert.True(group.isUserInGroup("PC1", "alice", none, none, none, "", "", "", "", "", "", ""))
        Assert.False(group.isUserInGroup("PC1", "bob", none, none, none, "", "", "", "", "", "", ""))

        Assert.True(data.Groups.RenameGroup("Science", "Physics"))
        Assert.Null(data.Groups.GetGroupDetails("Science"))
        Assert.Equal("alice", data.Groups.GetGroupDetails("Physics").GroupMembers.Single().MemberName)
        ' A host-name member is matched on the client's host name. An empty member and an exempt
        ' user ("!" in front) leave the others in the group.
        Assert.True(group.AddGroupMember("HOST1", FilterType.Host_Name))
        Assert.True(group.isUserInGroup("PC1", "zed", none, none, none, "", "", "", "HOST1", "", "", ""))
        group.AddGroupMember("bob", FilterType.Username)
        group.AddGroupMember("!alice", FilterType.Username)
        group.AddGroupMember("", FilterType.Username)
        Assert.False(group.isUserInGroup("PC1", "alice", none, none, none, "", "", "", "", "", "", ""))
        Assert.True(group.isUserInGroup("PC1", "bob", none, none, none, "", "", "", "", "", "", ""))
        Assert.True(data.Groups.RemoveGroup("Physics"))
        Assert.Null(data.Groups.GetGroupDetails("Physics"))
    End Sub

    <Fact>
    Public Sub A3_Policies_AddItemsRenameRemove()
        Dim data = FreshData(False)
        Assert.True(data.Policies.AddNewPolicy("Art Block", PolicyType.Block))
        Assert.False(data.Policies.AddNewPolicy("Art Block", PolicyType.Block))
        Dim policy = data.Policies.GetPolicyDetails("Art Block")
        Assert.True(policy.AddBlockedItem(clsXMLSerialise.Serialise(BlockItem(data, "dice"))))
        Assert.False(policy.AddBlockedItem(clsXMLSerialise.Serialise(BlockItem(data, "dice"))))
        Assert.True(policy.RemoveBlockedItem(clsXMLSerialise.Serialise(BlockItem(data, "dice"))))
        Assert.Empty(policy.BlockList)

        data.Groups.GetGroupDetails("Entire Network").AddGroupPolicy("Art Block", PolicyState.Enabled)
        Assert.True(data.Policies.RenamePolicy("Art Block", "Craft Block"))
        Assert.Equal(PolicyType.Block, data.Policies.GetPolicyTypeFromName("Craft Block"))
        Assert.True(data.Policies.RemovePolicy("Craft Block"))
        Assert.Null(data.Policies.GetPolicyDetails("Craft Block"))
    End Sub

    <Fact>
    Public Sub A4_Settings_AsStringCompressedHashAndAccessRightsString()
        Dim data = FreshData(False)
        Dim settings = data.TaltetraSettings
        Dim plain = settings.AllTaltetraSettingsAsString(False, True)
        Assert.Contains("<clsTaltetraSettings", plain)
        Assert.Equal(plain, clsUtils.DecompressStringToUTF8String(settings.AllTaltetraSettingsAsString(True, False)))
        Assert.Equal(clsUtils.GetMD5(plain), settings.SettingsMD5Hash)

        Dim right As New AccessRight2(data, True)
        right.CanLockGroup = True
        right.CanUseExam = ExamType.OldExam
        right.EntityName = "Smith, John"
        Dim copy As New AccessRight2(data, True)
        copy.SerializeAsString = right.SerializeAsString
        Assert.Equal("Smith, John", copy.EntityName)
        Assert.True(copy.CanLockGroup)
        Assert.Equal(ExamType.OldExam, copy.CanUseExam)
        Assert.False(copy.CanBroadcast)
        Assert.DoesNotContain("CanLockGroup", clsXMLSerialise.Serialise(right))
    End Sub

    Private Const LicenceJson As String =
        "{{""Status"":""OK"",""Licence"":{{""LicenceKey"":""TEST-KEY"",""ExpirationDate"":""{0}"",""Properties"":{{""MaximumConsoles"":""2"",""MaximumWorkstations"":""30"",""LatestServerVersionAllowed"":""9999"",""LatestClientVersionAllowed"":""9999""}}," &
        """Products"":[{{""Name"":""Classroom"",""InternalKey"":""ClassroomManager"",""LicenceType"":""Full"",""Modules"":[{{""Name"":""Control"",""InternalKey"":""Control"",""Features"":[{{""InternalKey"":""LockGroup"",""Name"":""Lock group""}}]}}]}}]}}}}"

    <Fact>
    Public Sub A5_Licence_NoLicenceOrAnExpiredOneGatesRights()
        Dim data = FreshData(False)
        Dim rights As New AccessRight2(data)
        Assert.False(rights.CanLockGroup)
        Assert.False(rights.ViewThumbnails)
        Assert.Equal(ExamType.NoAccess, rights.CanUseExam)

        ' An expired reply is recorded as it stands, as a valid licence, and its date refuses every feature.
        Dim expired = clsLicenceGen.DeserializeLicence(String.Format(LicenceJson, Date.UtcNow.AddDays(-1).ToString("s")))
        Assert.Equal(UpdateLicenceType.OKChanged, clsLicenceGen.UpdateLicenceInformation(data, expired.Licence))
        Assert.Equal("TEST-KEY", data.Licence.ActivationCode)
        Assert.Equal(30, data.Licence.MaxWorkstations)
        Assert.True(data.Licence.ValidLicence)
        Assert.False(data.Licence.hasLicenceToUse(clsLicenceGen.featureType.LockGroup))
        Assert.False(New AccessRight2(data).CanLockGroup)

        data.Licence.PauseLicence(LicencePauseType.NoLicence)
        Assert.False(data.Licence.ValidLicence)
        Assert.Equal("", data.Licence.ActivationCode)
    End Sub

    <Fact>
    Public Sub A7_DebugLog_AddAndSaveToFile()
        Dim data = FreshData(False)
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        data.ApplicationPath = folder & Path.DirectorySeparatorChar
        data.DebugLog.AddDebugLog(New InvalidOperationException("disk on fire"), "while testing")
        Assert.Equal(1, data.DebugLog.Count)
        data.DebugLog.SaveDebugLogsToFile()
        Dim text = File.ReadAllText(Path.Combine(folder, "ClientErrors.txt"))
        Assert.Contains("disk on fire", text)
        Assert.Contains("Extra Information = while testing", text)
        Directory.Delete(folder, True)
    End Sub

    ' A new clsApplicationData hands itself to its settings and licence, so the console rights reach the licence.
    <Fact>
    Public Sub NewData_ConsoleAccessRightsReachTheLicence()
        Dim data = FreshData(False)
        Assert.True(data.TaltetraSettings.ConsoleAccessRights.SetMyAccessRights("PC1", "alice", New String() {}))
        Assert.NotNull(data.TaltetraSettings.ConsoleAccessRights.MyAppliedConsoleAccessRights)
        Assert.Equal(0, data.DebugLog.Count)
    End Sub

    <Fact>
    Public Sub Settings_ReportingContactsAndPrintCostsSurviveSaveAndLoad()
        Dim data = FreshData(False)
        data.TaltetraSettings.Sharpcontacts.Add(New clsApplicationData.clsTaltetraSettings.clsSharpContact With {.name = "Head", .email = "head@school"})
        data.TaltetraSettings.PCreditDefaultColourCost = 0.5
        data.TaltetraSettings.PCreditDefaultMonoCost = 0.05
        Dim loaded = CType(clsXMLSerialise.DeSerialise(data.TaltetraSettings.AllTaltetraSettingsAsString(False, True), GetType(clsApplicationData.clsTaltetraSettings)), clsApplicationData.clsTaltetraSettings)
        Assert.Equal("Head", loaded.Sharpcontacts.Single().name)
        Assert.Equal(0.5, loaded.PCreditDefaultColourCost)
        Assert.Equal(0.05, loaded.PCreditDefaultMonoCost)
    End Sub

    <Fact>
    Public Sub BlockListItem_LogsBadActions()
        Dim data = FreshData(False)
        BlockItem(data, "poker", "x|Notify")
        Assert.Equal(1, data.DebugLog.Count)
    End Sub
End Class
