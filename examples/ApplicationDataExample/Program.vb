' Example for 006 ApplicationDataDLL. With no job name it loads (or makes) the groups and policies in
' the data folder beside this program, adds a group with members and a policy with blocked words,
' saves, reloads into a new clsApplicationData and prints what came back. A first argument A6, A9-A19
' runs that job instead (see the usage line) and prints what the library answered.
Imports DriveData = ApplicationDataDLL.clsUSBStickTracking.clsKnownUSBstick.DriveData
Imports Reservation = ApplicationDataDLL.clsRoomBooking.clsReservation

Module Program
    ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory
    ' A first argument that names a job (A6, A9...A19) runs it; anything else is the groups-and-policies run.
    Sub Main(args As String())
        Dim job = If(args.Length > 0 AndAlso args(0) Like "[Aa]#*", GetType(Program).GetMethod(args(0).ToUpper), Nothing)
        If job Is Nothing Then GroupsAndPolicies(args) Else job.Invoke(Nothing, {args})
    End Sub
    Function Loaded() As clsApplicationData
        Dim data As New clsApplicationData(True)
        data.LoadGroups("", False) : data.LoadPolicies("", False)
        Return data
    End Function
    Function Parse(Of T)(text As String) As T
        Return DirectCast([Enum].Parse(GetType(T), text, True), T)
    End Function
    ' Shows the Chr(1) / Chr(2) separators of the library's replies.
    Function Show(reply As String) As String
        Return reply.Replace(Chr(1), "|").Replace(Chr(2), "/")
    End Function
    Sub GroupsAndPolicies(args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: ApplicationDataExample GROUP POLICY [MEMBER,MEMBER...] [WORD,WORD...]" & vbNewLine &
                              "   or: ApplicationDataExample A6|A9|A10|...|A19 ARGUMENTS (see README, 006)")
            Environment.Exit(1)
        End If
        Dim groupName = args(0), policyName = args(1)
        Dim members = If(args.Length > 2, args(2).Split(","c), New String() {})
        Dim words = If(args.Length > 3, args(3).Split(","c), New String() {})
        Dim data = Loaded()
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
        Dim reloaded = Loaded()
        Console.WriteLine("saved to " & IO.Path.GetDirectoryName(reloaded.TaltetraGroupsFilename.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Console.WriteLine(reloaded.Groups.GroupsList.Count & " groups, " & reloaded.Policies.PolicyList.Count & " policies")
        Dim g = reloaded.Groups.GetGroupDetails(groupName)
        Console.WriteLine("group " & groupName & ": members " & String.Join(", ", g.GroupMembers.Select(Function(m) m.MemberName)) &
                          "; policies " & String.Join(", ", g.GroupPolicies.Select(Function(gp) gp.PolicyName & "=" & gp.PolicyStatus.ToString)))
        Dim p = reloaded.Policies.GetPolicyDetails(policyName)
        Console.WriteLine("policy " & policyName & " (" & p.PolicyType.ToString & "): blocks " & String.Join(", ", p.BlockList.Select(Function(b) b.ItemName)))
        Console.WriteLine("groups MD5 " & reloaded.Groups.GroupsMD5Hash & ", policies MD5 " & reloaded.Policies.PoliciesMD5Hash)
    End Sub
    ' Gives GROUP an enabled policy NAME holding one action or setting item (in memory, not saved).
    Sub GivePolicy(data As clsApplicationData, group As String, name As String, item As Object)
        Dim isAction = TypeOf item Is clsApplicationData.clsPolicies.clsPolicy.clsActionListItem
        data.Policies.AddNewPolicy(name, If(isAction, PolicyType.Action, PolicyType.Setting))
        If isAction Then data.Policies.GetPolicyDetails(name).AddActionItem(clsXMLSerialise.Serialise(item)) Else data.Policies.GetPolicyDetails(name).AddSettingItem(clsXMLSerialise.Serialise(item))
        data.Groups.GetGroupDetails(group).AddGroupPolicy(name, PolicyState.Enabled)
    End Sub
    ' A6 MACHINE USER [GROUP ACTION-OR-SETTING...]: each item becomes a policy of GROUP, then the resultant set.
    Sub A6(a As String())
        Dim data = Loaded(), action As PolicyActionType, none As New List(Of String), applied = data.AppliedPolicies
        For Each item In a.Skip(4)
            GivePolicy(data, a(3), item, If([Enum].TryParse(item, action), New clsApplicationData.clsPolicies.clsPolicy.clsActionListItem(data, action, -1, -1, "", "example"),
                                            CObj(New clsApplicationData.clsPolicies.clsPolicy.clsSettingListItem(data, Parse(Of GroupSettingType)(item), "", "example"))))
        Next
        applied.CalculateResultantSetOfPolicies(a(1), a(2), none, none, none, "", "", "", "", "", "", "")
        Console.WriteLine("groups: " & String.Join(", ", applied.AppliedGroups) & "; internet disabled: " & applied.DisableInternet)
        Console.WriteLine("settings on: " & String.Join(", ", applied.GroupSettings.GetType.GetProperties.Where(Function(p) p.PropertyType Is GetType(Boolean) AndAlso CBool(p.GetValue(applied.GroupSettings))).Select(Function(p) p.Name)))
    End Sub
    ' A9 PC USER DAY TYPE=HH:MM:SS...: the client caches the events, the server files them (fresh folder) and the day is analysed.
    Sub A9(a As String())
        Dim logging As New clsComputerLoggingV2, client = logging.ClientSide, server = logging.ServerSide
        client.ClearLogCache(True)
        client.AddLogToCache(String.Join(vbNewLine, a.Skip(4).Select(Function(e) e.Split("="c)).Select(Function(ev) (New clsComputerLoggingV2.clsComputerLogsV2.clsComputerLogV2(
            Parse(Of clsComputerLoggingV2.ComputerLogTypeV2)(ev(0)), a(1), a(2), "", "S1") With {.DateStamp = a(3), .TimeStamp = ev(1)}).GetLogAsString)))
        Threading.Thread.Sleep(1000)
        Console.WriteLine("uptime heartbeat: " & client.GenerateEntryForOnlineTimeSinceLastUpdate() & " s")
        client.SaveLogCache(True, True) : client.LoadLogCache()
        server.LogFileLocation = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        server.AddLogs(client.GetAllCachedLogs(True)) : server.SaveLogs()
        Console.WriteLine("server logs: " & String.Join(", ", IO.Directory.GetFiles(server.LogFileLocation, "*", IO.SearchOption.AllDirectories)))
        logging.Reports.DayRateCostInPoundPerKW = 0.15 : logging.Reports.TypicalPcPowerWhenOnInWatts = 100
        logging.Reports.AnalyseReportData(server.GetDataForReport(String.Join(ChrW(1), a(3), a(3), "", "", clsXMLSerialise.Serialise(Loaded().Groups.GetGroupDetails("Entire Network")))))
        logging.Reports.DailyReports.ForEach(Sub(report) report.ComputerReports.ForEach(Sub(pc) Console.WriteLine("{0} {1}: on {2} s, {3} logons, logged on {4} s, idle {5} s, cost {6:0.0000}", report.DateOfReport, pc.ComputerName, pc.TotalTimeTurnedOnDayRate, pc.UserLogonsCount, pc.TotalUsersLoggedOnTime, pc.UserIdleTime, pc.CostOfBeingOnDayRate)))
    End Sub
    ' A10 PC USER DAY TYPE=HH:MM:SS|SECONDS...: server logs of the day, the client's idle/online times, the report tree.
    Sub A10(a As String())
        Dim logging As New clsComputerLogging, server = logging.ServerSide
        server.LogFileLocation = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        server.TodaysDate = a(3)
        a.Skip(4).Select(Function(e) e.Split("="c)).ToList().ForEach(Sub(ev) server.AddLog(New clsComputerLogging.clsComputerLogs.clsComputerLog(Parse(Of clsComputerLogging.ComputerLogType)(ev(0)), a(1), If(IsNumeric(ev(1)), ev(1), a(3) & " " & ev(1)), a(2), "").GetLogAsString))
        server.SaveTodaysLogs(True)
        AddHandler logging.IdleTimeAndOnlineTime, Sub(idle, online) Console.WriteLine("client: idle " & idle & " s, online " & online & " s")
        logging.ClientSide.SetIsIdle(True) : logging.InvokeOnlineTimeAndIdleTimeNow()
        AddHandler logging.ReportDataNeeded, Sub(request As String, ByRef answer As String) answer = server.GetDataForReport(request)
        Dim tree As New DevComponents.AdvTree.AdvTree, wasted As Long
        logging.Reports.DoReport(tree, wasted, clsComputerLogging.ComputerReportType.Report_ComputerLogons, a(3), a(3), "", "", 15, 100)
        tree.Nodes.Cast(Of DevComponents.AdvTree.Node).ToList().ForEach(Sub(node) Console.WriteLine(String.Join(" | ", node.Cells.Cast(Of DevComponents.AdvTree.Cell).Select(Function(c) c.Text)) & "; users: " & String.Join(", ", node.Nodes.Cast(Of DevComponents.AdvTree.Node).Select(Function(n) n.Text))))
        Console.WriteLine("money wasted: " & wasted)
    End Sub
    ' A11 USER PRINTER PAGES COPIES MONO|COLOR [CREDITS]: credits given, then the print charged; kept in Data.
    Sub A11(a As String())
        Dim credit As New clsPCredit(Here, Loaded())
        credit.LoadUsers("") : credit.LoadPrinters("")
        Console.WriteLine(a(1) & " has " & credit.GetMyCredits(a(1), "") & " credits")
        If a.Length > 6 Then Console.WriteLine("given " & a(6) & ": " & credit.Users.GiveCreditsToUser(a(1), CInt(a(6)), True))
        Console.WriteLine("print: " & Show(credit.PrintDocument(a(1), Environment.MachineName, a(2), a(2), CInt(a(4)), CInt(a(3)), "example", "ApplicationDataExample", a(5), False)))
        credit.SaveChanges()
    End Sub
    ' A12 USER PC START END TIMEOUT [DROPIN] (seconds from now): the booking at the logon screen and in a session, a drop-in
    ' session of DROPIN seconds; the messages are printed as they are sent until all are due.
    Sub A12(a As String())
        Dim t = a.Skip(3).Select(Function(x) CInt(x)).ToList(), at = Function(i As Integer) Now.TimeOfDay.Add(TimeSpan.FromSeconds(t(i)))
        Dim xml = clsXMLSerialise.Serialise(New List(Of Reservation) From {New Reservation(at(0), at(1), Now.Date, t(2) * 1000, "pw",
                                            clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Single_PC, "", a(1), "override", 10, a(2))})
        Dim clients = {"logon screen", "session", "drop-in"}.Take(t.Count).Select(Function(place) New clsRoomBooking(Sub(m) Console.WriteLine(Now.ToString("HH:mm:ss") & " " & place & ": " & Show(m)), place = "logon screen")).ToList()
        clients(0).UpdateReservations(xml, False) : clients(1).UpdateReservations(xml, False)
        If t.Count > 3 Then clients(2).SetUpDropInUserSession("True" & Chr(2) & t(3) * 1000)
        Threading.Thread.Sleep(1000 + 1000 * Math.Max(t(1), If(t.Count > 3, t(3), 0)))
        clients.ForEach(Sub(c) c.ClearAndStop())
    End Sub
    ' A13 SERIAL USER PC [allow|remove]: the stick is logged, allowed or removed, saved in Data and read back.
    Sub A13(a As String())
        Dim tracking As New clsUSBStickTracking, reloaded As New clsUSBStickTracking
        tracking.LoadConfiguration("")
        tracking.Server.LogUSBSerial(clsXMLSerialise.Serialise(New List(Of DriveData) From {New DriveData With {.serialNumber = a(1), .driveLetter = "E:", .volumeName = "STICK", .size = ""}}), a(2), a(3))
        If a.Length > 4 Then If a(4) = "allow" Then tracking.Server.AddAllowedStick(a(1)) Else tracking.Server.RemoveAllowedStick(a(1))
        tracking.SaveConfiguration() : reloaded.LoadConfiguration("")
        reloaded.Server.KnownUSBSticks.ForEach(Sub(stick) Console.WriteLine("stick " & stick.UsbDriveInfo.serialNumber & ": " & String.Join(", ", stick.Users.Select(Function(u) u.Username & "@" & u.ComputerName & " " & u.LastInserted))))
        Console.WriteLine("allowed: " & String.Join(", ", reloaded.Server.AllowedUSBSticks))
    End Sub
    ' A14 USER PC: the user signs the acceptable-use policy now; signatures saved in Data and read back.
    Sub A14(a As String())
        Dim aup As New clsAcceptableUsePolicies, reloaded As New clsAcceptableUsePolicies
        aup.LoadSignatures(Here & "Data", "")
        Console.WriteLine(a(1) & " had signed: " & aup.SignatureExists(a(1)))
        aup.AddSignature(a(1), a(2), Now.ToString("yyyy-MM-dd HH:mm:ss"))
        aup.SaveSignaturesToDisk() : reloaded.LoadSignatures(Here & "Data", "")
        reloaded.SignaturesList.ForEach(Sub(sig) Console.WriteLine("signed: " & sig.Username & " on " & sig.ComputerName & " at " & sig.TimeStamp))
    End Sub
    ' A15 NAME TYPE Daily|Weekly|Monthly [PARAM...]: the report is added to those in Data, saved and read back.
    Sub A15(a As String())
        Dim reports As New clsScheduledReports(Here & "Data", Here & "Data"), reloaded As New clsScheduledReports(Here & "Data", Here & "Data")
        reports.LoadCurrentScheduledReports()
        reports.ScheduledReports.Add(New StuScheduledQuery With {.reportName = a(1), .reportType = Parse(Of LogViewerReportType)(a(2)), .exportInterval = 1,
                                     .exportIntervalType = Parse(Of clsScheduledReports.IntervalType)(a(3)), .reportParams = a.Skip(4).ToList()})
        reports.SaveCurrentScheduledReports() : reloaded.LoadCurrentScheduledReports()
        reloaded.ScheduledReports.ForEach(Sub(r) Console.WriteLine("report " & r.reportName & ": " & r.reportType.ToString & ", " & r.exportIntervalType.ToString & ", params " & String.Join(", ", r.reportParams)))
    End Sub
    ' A16 SERVICE [start|stop|restart...]: whether the service runs, then each action's answer and whether it runs after.
    Sub A16(a As String())
        Dim service As New clsApplicationData.clsServiceControl(a(1))
        Console.WriteLine("started: " & service.Started())
        For Each action In a.Skip(2)
            Console.WriteLine(action & ": " & If(action = "start", service.StartService(True), If(action = "stop", service.StopService(True), service.RestartService())))
            Console.WriteLine("started: " & service.Started())
        Next
    End Sub
    ' A17 DATE Hirji|Gregorian: the date converted into that calendar.
    Sub A17(a As String())
        Console.WriteLine(DateConverter.ParseDate(a(1), Parse(Of DateConverter.CalendarType)(a(2))))
    End Sub
    ' A18 GROUP MINUTE PORT: an action policy wakes GROUP's machines at MINUTE of the week.
    Sub A18(a As String())
        Dim data = Loaded()
        GivePolicy(data, a(1), "Wake " & a(2), New clsApplicationData.clsPolicies.clsPolicy.clsActionListItem(data, PolicyActionType.Wake_On_Lan, CInt(a(2)), CInt(a(2)), a(3), "example"))
        data.WakeOnLanTimes.RefreshWakeOnLanTimes()
        data.WakeOnLanTimes.WakeOnLanTimesList.ForEach(Sub(w) Console.WriteLine("wake at " & w.TimeToWakeUp & ": " & String.Join(", ", w.GroupsToWakeUp) & " (port " & data.WakeOnLanTimes.WakeOnLanPort & ")"))
    End Sub
    ' A19 [THEME DISABLERESYNCS ENABLEDEBUGMENU ALLOWLICENCERESYNCS]: saved to the registry, then read back.
    Sub A19(a As String())
        Dim data As New clsApplicationData(False), reloaded As New clsApplicationData(False)
        If a.Length > 4 Then
            data.Theme = Parse(Of ThemeColour)(a(1)) : data.Debugging_DisableResyncs = Parse(Of AnswerType)(a(2))
            data.Debugging_EnableDebuggingMenu = Parse(Of AnswerType)(a(3)) : data.Debugging_AllowLicenceResyncsWhenResyncsDisabled = Parse(Of AnswerType)(a(4))
            data.SaveTheme() : data.SaveDebuggingSettings()
        End If
        reloaded.LoadTheme() : reloaded.LoadDebuggingSettings()
        Console.WriteLine("theme " & reloaded.Theme.ToString & "; disable resyncs " & reloaded.Debugging_DisableResyncs.ToString & ", debugging menu " &
                          reloaded.Debugging_EnableDebuggingMenu.ToString & ", licence resyncs when disabled " & reloaded.Debugging_AllowLicenceResyncsWhenResyncsDisabled.ToString)
    End Sub
End Module
