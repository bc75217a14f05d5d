' Example for 006 ApplicationDataDLL: loads (or makes) the groups and policies in the data folder
' beside this program, adds a group with members and a policy with blocked words, saves, reloads
' into a new clsApplicationData and prints what came back.
' Usage: ApplicationDataExample.exe GROUP POLICY [MEMBER,MEMBER...] [WORD,WORD...]
Module Program
    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: ApplicationDataExample GROUP POLICY [MEMBER,MEMBER...] [WORD,WORD...]")
            Environment.Exit(1)
        End If
        Dim groupName = args(0), policyName = args(1)
        Dim members = If(args.Length > 2, args(2).Split(","c), New String() {})
        Dim words = If(args.Length > 3, args(3).Split(","c), New String() {})

        Dim data As New clsApplicationData(True)
        data.LoadGroups("", False)
        data.LoadPolicies("", False)

        data.Policies.AddNewPolicy(policyName, PolicyType.Block)
        Dim policy = data.Policies.GetPolicyDetails(policyName)
        For Each word In words
            Dim item As New clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem(data, word, AnswerType.Yes, AnswerType.Yes, AnswerType.Yes, AnswerType.No, AnswerType.Yes, AnswerType.No, AnswerType.No, SeverityLevel.Severe, AnswerType.No, AnswerType.No, AnswerType.No, "", "example", "")
            policy.AddBlockedItem(clsXMLSerialise.Serialise(item))
        Next

        Dim group = data.Groups.GetGroupDetails(groupName)
        If group Is Nothing Then
            group = New clsApplicationData.clsGroups.clsGroup
            group.SetReferenceToApplicationData(data)
            group.GroupNameAndType.GroupName = groupName
            group.GroupNameAndType.GroupType = GroupType.UserGroup
            data.Groups.AddNewGroup(group)
        End If
        For Each member In members
            group.AddGroupMember(member, FilterType.Username)
        Next
        group.AddGroupPolicy(policyName, PolicyState.Enabled)
        data.Groups.ChangesNeedSaving = True
        data.Groups.SaveChanges()
        data.Policies.SaveChanges()

        Dim reloaded As New clsApplicationData(True)
        reloaded.LoadGroups("", False)
        reloaded.LoadPolicies("", False)
        Console.WriteLine("saved to " & IO.Path.GetDirectoryName(reloaded.TaltetraGroupsFilename.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Console.WriteLine(reloaded.Groups.GroupsList.Count & " groups, " & reloaded.Policies.PolicyList.Count & " policies")
        Dim g = reloaded.Groups.GetGroupDetails(groupName)
        Console.WriteLine("group " & groupName & ": members " & String.Join(", ", g.GroupMembers.Select(Function(m) m.MemberName)) &
                          "; policies " & String.Join(", ", g.GroupPolicies.Select(Function(gp) gp.PolicyName & "=" & gp.PolicyStatus.ToString)))
        Dim p = reloaded.Policies.GetPolicyDetails(policyName)
        Console.WriteLine("policy " & policyName & " (" & p.PolicyType.ToString & "): blocks " & String.Join(", ", p.BlockList.Select(Function(b) b.ItemName)))
        Console.WriteLine("groups MD5 " & reloaded.Groups.GroupsMD5Hash & ", policies MD5 " & reloaded.Policies.PoliciesMD5Hash)
    End Sub
End Module
