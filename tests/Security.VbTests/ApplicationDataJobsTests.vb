Imports System.Globalization
Imports System.Threading
Imports Reservation = ApplicationDataDLL.clsRoomBooking.clsReservation
Imports BookingType = ApplicationDataDLL.clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes
Imports DriveData = ApplicationDataDLL.clsUSBStickTracking.clsKnownUSBstick.DriveData

' Jobs A6 and A11-A19 of 006; several keep files in Data beside the running assembly, so they run in the data collection.
<Collection("ApplicationData")>
Public Class ApplicationDataJobsTests

    Private Shared Function TempFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "applicationdata-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function LoadedData() As clsApplicationData
        Dim data As New clsApplicationData(False)
        data.LoadGroups("", False)
        data.LoadPolicies("", False)
        Return data
    End Function

    <Fact>
    Public Sub A6_AppliedPolicies_ResultantSetForAMachineAndUser()
        Dim data = LoadedData()
        data.Policies.AddNewPolicy("No web", PolicyType.Action)
        data.Policies.GetPolicyDetails("No web").AddActionItem(clsXMLSerialise.Serialise(New clsApplicationData.clsPolicies.clsPolicy.clsActionListItem(data, PolicyActionType.Disable_Internet, -1, -1, "", "test")))
        data.Policies.AddNewPolicy("Quiet desktop", PolicyType.Setting)
        data.Policies.GetPolicyDetails("Quiet desktop").AddSettingItem(clsXMLSerialise.Serialise(New clsApplicationData.clsPolicies.clsPolicy.clsSettingListItem(data, GroupSettingType.HideWorkstationIcon, "", "test")))
        ' A wake-on-LAN action without a port doesn't stop the actions of the policies after it.
        data.Policies.AddNewPolicy("A wake", PolicyType.Action)
        data.Policies.GetPolicyDetails("A wake").AddActionItem(clsXMLSerialise.Serialise(New clsApplicationData.clsPolicies.clsPolicy.clsActionListItem(data, PolicyActionType.Wake_On_Lan, -1, -1, "", "test")))
        Dim group As New clsApplicationData.clsGroups.clsGroup
        group.SetReferenceToApplicationData(data)
        group.GroupNameAndType.GroupName = "Science"
        group.GroupNameAndType.GroupType = GroupType.UserGroup
        data.Groups.AddNewGroup(group)
        group.AddGroupMember("alice", FilterType.Username)
        group.AddGroupPolicy("A wake", PolicyState.Enabled)
        group.AddGroupPolicy("No web", PolicyState.Enabled)
        group.AddGroupPolicy("Quiet desktop", PolicyState.Enabled)

        Dim none As New List(Of String)
        Dim applied = data.AppliedPolicies
        applied.CalculateResultantSetOfPolicies("PC1", "alice", none, none, none, "", "", "", "", "", "", "")
        Assert.Contains("Science", applied.AppliedGroups)
        Assert.True(applied.DisableInternet)
        Assert.True(applied.GroupSettings.HideWorkstationIcon)

        applied.CalculateResultantSetOfPolicies("PC1", "bob", none, none, none, "", "", "", "", "", "", "")
        Assert.DoesNotContain("Science", applied.AppliedGroups)
        Assert.False(applied.DisableInternet)
        Assert.False(applied.GroupSettings.HideWorkstationIcon)
    End Sub

    <Fact>
    Public Sub A11_PrintCredits_ChargeGiveSaveLoadRemove()
        Dim data = LoadedData()
        data.Groups.GetGroupDetails("Entire Network").pCreditDefaultCredits = 20
        Dim folder = TempFolder() & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder & "Data")
        Dim credit As New clsPCredit(folder, data)
        Assert.Equal(20, credit.GetMyCredits("alice", ""))
        credit.Printers.Add("Laser", "\\srv\laser", 2, 5, 0)
        ' 3 pages x 2 copies at 2 a page; colour at 5 a page is more than is left.
        Assert.Equal("T" & Chr(1) & "8" & Chr(1) & "12" & Chr(1), credit.PrintDocument("alice", "PC1", "Laser", "\\srv\laser", 2, 3, "doc", "word", "MONO", False))
        Assert.StartsWith("F" & Chr(1) & "8" & Chr(1) & "30" & Chr(1), credit.PrintDocument("alice", "PC1", "Laser", "\\srv\laser", 2, 3, "doc", "word", "COLOR", False))
        Assert.Equal(18, credit.Users.GiveCreditsToUser("alice", 10, True))
        credit.SaveChanges()

        Dim reloaded As New clsPCredit(folder, data)
        reloaded.LoadUsers("")
        reloaded.LoadPrinters("")
        Assert.Equal(18, reloaded.Users.GetUser("alice").Credits)
        Assert.Equal(5, reloaded.Printers.GetPrinter("\\srv\laser").ColourCost)
        Assert.True(reloaded.Users.Remove("alice"))
        Assert.Null(reloaded.Users.GetUser("alice"))

        ' A users file that cannot be written leaves the change pending for the next save.
        Dim blocked = TempFolder() & Path.DirectorySeparatorChar
        Directory.CreateDirectory(blocked & "Data" & Path.DirectorySeparatorChar & "PCreditUsers.xml")
        Dim stuck As New clsPCredit(blocked, data)
        stuck.GetMyCredits("bob", "")
        stuck.SaveChanges()
        Assert.True(stuck.Users.UsersNeedSaving)
    End Sub

    <Fact>
    Public Sub A12_RoomBooking_MessagesGoThroughTheCallersDelegate()
        Dim messages As New List(Of String)
        Dim send As clsRoomBooking.SendClientMessage = Sub(m)
                                                           SyncLock messages
                                                               messages.Add(m)
                                                           End SyncLock
                                                       End Sub
        Dim now = DateTime.Now
        ' At the logon screen a booking under way with its timeout still to run reserves the PC at once.
        Dim started As New Reservation(now.TimeOfDay.Subtract(TimeSpan.FromMinutes(1)), now.TimeOfDay.Add(TimeSpan.FromHours(1)), now.Date, 1800000, "pw", BookingType.Single_PC, "a@b", "alice", "ov", 10, "PC1")
        Dim logon As New clsRoomBooking(send, True)
        logon.UpdateReservations(clsXMLSerialise.Serialise(New List(Of Reservation) From {started}), False)
        Assert.StartsWith("RESERVE" & Chr(1) & "alice" & Chr(2) & "pw" & Chr(2) & "ov" & Chr(2), messages.Single())
        logon.ClearAndStop()

        ' In a session, a booking ending inside its warning time warns at once.
        messages.Clear()
        Dim ending As New Reservation(now.TimeOfDay.Subtract(TimeSpan.FromMinutes(30)), now.TimeOfDay.Add(TimeSpan.FromMinutes(3)), now.Date, -1, "pw", BookingType.Single_PC, "a@b", "alice", "ov", 10, "PC1")
        Dim client As New clsRoomBooking(send)
        client.UpdateReservations(clsXMLSerialise.Serialise(New List(Of Reservation) From {ending}), False)
        Assert.StartsWith("WARNLOGOFF" & Chr(1), messages.Single())
        client.ClearAndStop()

        ' One ending within the minute logs off now, saying how many milliseconds are left.
        messages.Clear()
        Dim last As New Reservation(now.TimeOfDay.Subtract(TimeSpan.FromMinutes(30)), now.TimeOfDay.Add(TimeSpan.FromSeconds(30)), now.Date, -1, "pw", BookingType.Single_PC, "a@b", "alice", "ov", 10, "PC1")
        client = New clsRoomBooking(send)
        client.UpdateReservations(clsXMLSerialise.Serialise(New List(Of Reservation) From {last}), False)
        Dim left = CDbl(messages.Single().Split(Chr(1), Chr(2))(1))
        Assert.InRange(left, 1, 30000)

        ' On the timer, a queued warning says how many milliseconds are left, and a booking more
        ' than 5 minutes away is taken up when it comes within them.
        messages.Clear()
        now = DateTime.Now
        Dim warned As New Reservation(now.TimeOfDay.Subtract(TimeSpan.FromMinutes(30)), now.TimeOfDay.Add(TimeSpan.FromSeconds(603)), now.Date, -1, "pw", BookingType.Single_PC, "a@b", "alice", "ov", 10, "PC1")
        Dim warning As New clsRoomBooking(send)
        warning.UpdateReservations(clsXMLSerialise.Serialise(New List(Of Reservation) From {warned}), False)
        Dim upcoming As New Reservation(now.TimeOfDay.Add(TimeSpan.FromSeconds(303)), now.TimeOfDay.Add(TimeSpan.FromHours(1)), now.Date, -1, "pw", BookingType.Single_PC, "a@b", "bob", "ov", 10, "PC1")
        Dim waiting As New clsRoomBooking(send)
        waiting.UpdateReservations(clsXMLSerialise.Serialise(New List(Of Reservation) From {upcoming}), False)
        Dim due = DateTime.Now.AddSeconds(10)
        While messages.Count < 2 AndAlso DateTime.Now < due
            Thread.Sleep(100)
        End While
        Assert.InRange(CDbl(messages.Single(Function(m) m.StartsWith("WARNLOGOFF")).Split(Chr(1), Chr(2))(1)), 1, 600000)
        Assert.Contains(messages, Function(m) m.StartsWith("WARNUPCOMINGBOOKING"))
        warning.ClearAndStop()
        waiting.ClearAndStop()

        ' A drop-in session granted by the server logs off on the timer when its time is up.
        messages.Clear()
        client.SetUpDropInUserSession("True" & Chr(2) & "1500")
        Dim deadline = DateTime.Now.AddSeconds(10)
        While messages.Count < 2 AndAlso DateTime.Now < deadline
            Thread.Sleep(100)
        End While
        Assert.Equal({"DROPIN" & Chr(1) & "1500" & Chr(2), "LOGOFFNOW" & Chr(1) & Chr(2)}, messages)
        client.ClearAndStop()
    End Sub

    <Fact>
    Public Sub A13_USBSticks_LogAllowSaveLoad()
        Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory & "Data")
        Dim file = AppDomain.CurrentDomain.BaseDirectory & "Data" & Path.DirectorySeparatorChar & "USBStickTracking.xml"
        Dim tracking As New clsUSBStickTracking
        Dim drive As New DriveData With {.serialNumber = "SN42", .driveLetter = "E:", .volumeName = "STICK", .size = "8GB"}
        tracking.Server.LogUSBSerial(clsXMLSerialise.Serialise(New List(Of DriveData) From {drive}), "alice", "PC1")
        tracking.Server.LogUSBSerial(clsXMLSerialise.Serialise(New List(Of DriveData) From {drive}), "bob", "PC2")
        tracking.Server.AddAllowedStick("SN42")
        tracking.SaveConfiguration()

        Dim reloaded As New clsUSBStickTracking
        reloaded.LoadConfiguration("")
        Dim stick = reloaded.Server.KnownUSBSticks.Single()
        Assert.Equal("SN42", stick.UsbDriveInfo.serialNumber)
        Assert.Equal({"alice", "bob"}, stick.Users.Select(Function(u) u.Username))
        Assert.Equal({"SN42"}, reloaded.Server.AllowedUSBSticks)

        ' Saved once, the tracking has nothing left to write until something changes.
        IO.File.Delete(file)
        tracking.SaveConfiguration()
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub A14_AUPSignatures_AddCheckSaveLoad()
        Dim folder = TempFolder()
        Dim aup As New clsAcceptableUsePolicies
        aup.LoadSignatures(folder, "")
        aup.AddSignature("alice", "PC1", "2024-03-05 08:00")
        aup.SaveSignaturesToDisk()
        Dim reloaded As New clsAcceptableUsePolicies
        reloaded.LoadSignatures(folder, "")
        Assert.True(reloaded.SignatureExists("ALICE"))
        Assert.False(reloaded.SignatureExists("bob"))

        ' Signing again updates the signature, and the update is saved.
        reloaded.AddSignature("alice", "PC2", "2024-03-06 09:00")
        reloaded.SaveSignaturesToDisk()
        Dim again As New clsAcceptableUsePolicies
        again.LoadSignatures(folder, "")
        Assert.Equal("PC2", again.SignaturesList.Single().ComputerName)
    End Sub

    <Fact>
    Public Sub A15_ScheduledReports_SaveLoad()
        Dim folder = TempFolder()
        Dim reports As New clsScheduledReports(folder, folder)
        reports.ScheduledReports.Add(New StuScheduledQuery With {.reportName = "Weekly sites", .reportType = LogViewerReportType.TopWebsites, .exportInterval = 1,
                                                                   .exportIntervalType = clsScheduledReports.IntervalType.Weekly, .reportParams = New List(Of String) From {"Science"}})
        reports.SaveCurrentScheduledReports()
        Dim reloaded As New clsScheduledReports(folder, folder)
        reloaded.LoadCurrentScheduledReports()
        Dim report = reloaded.ScheduledReports.Single()
        Assert.Equal("Weekly sites", report.reportName)
        Assert.Equal(clsScheduledReports.IntervalType.Weekly, report.exportIntervalType)
        Assert.Equal({"Science"}, report.reportParams)
    End Sub

    <Fact>
    Public Sub A16_ServiceControl_StartRestartStopARegisteredService()
        Dim table = Path.Combine(TempFolder(), "services")
        File.WriteAllText(table, "sleeper" & vbTab & "sleep 60" & vbLf)
        Environment.SetEnvironmentVariable("SERVICE_TABLE", table)
        Try
            Dim service As New clsApplicationData.clsServiceControl("sleeper")
            Assert.False(service.Started())
            Assert.True(service.StartService(True))
            Assert.True(service.Started())
            Assert.False(service.StartService(True))   ' already running
            Assert.True(service.RestartService())
            Assert.True(service.Started())
            Assert.True(service.StopService(True))
            Assert.False(service.Started())
            Assert.True(service.StopService(True))     ' already stopped
            Assert.False(New clsApplicationData.clsServiceControl("nosuchservice").Started())
            Assert.False(New clsApplicationData.clsServiceControl("nosuchservice").StopService(True))
        Finally
            Environment.SetEnvironmentVariable("SERVICE_TABLE", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub A17_DateConverter_GregorianAndHijri()
        Dim hijri = DateConverter.ParseDate("2024-03-05", DateConverter.CalendarType.Hirji)
        Dim h As New HijriCalendar
        Dim expected = New DateTime(2024, 3, 5)
        Assert.Equal(String.Format("{0:0000}-{1:00}-{2:00} 00:00:00", h.GetYear(expected), h.GetMonth(expected), h.GetDayOfMonth(expected)), hijri)
        Assert.Equal("2024-03-05 00:00:00", DateConverter.ParseDate(hijri, DateConverter.CalendarType.Gregorian))
        ' A date already in the target calendar comes back as typed.
        Assert.Equal("2024-03-05", DateConverter.ParseDate("2024-03-05", DateConverter.CalendarType.Gregorian))
    End Sub

    <Fact>
    Public Sub A18_WakeOnLanTimes_FromActionPoliciesOfActiveGroups()
        Dim data = LoadedData()
        Assert.True(data.Policies.AddNewPolicy("Morning wake", PolicyType.Action))
        Dim item As New clsApplicationData.clsPolicies.clsPolicy.clsActionListItem(data, PolicyActionType.Wake_On_Lan, 480, 480, "9", "test")
        Assert.True(data.Policies.GetPolicyDetails("Morning wake").AddActionItem(clsXMLSerialise.Serialise(item)))
        data.Groups.GetGroupDetails("Entire Network").AddGroupPolicy("Morning wake", PolicyState.Enabled)

        data.WakeOnLanTimes.RefreshWakeOnLanTimes()
        Dim wake = data.WakeOnLanTimes.WakeOnLanTimesList.Single()
        Assert.Equal(480, wake.TimeToWakeUp)
        Assert.Equal({"Entire Network"}, wake.GroupsToWakeUp)
        Assert.Equal(9, data.WakeOnLanTimes.WakeOnLanPort)

        ' An action without a port adds its time and the refresh goes on to the next policy.
        Assert.True(data.Policies.AddNewPolicy("Early wake", PolicyType.Action))
        item = New clsApplicationData.clsPolicies.clsPolicy.clsActionListItem(data, PolicyActionType.Wake_On_Lan, 420, 420, "", "test")
        Assert.True(data.Policies.GetPolicyDetails("Early wake").AddActionItem(clsXMLSerialise.Serialise(item)))
        data.Groups.GetGroupDetails("Entire Network").AddGroupPolicy("Early wake", PolicyState.Enabled)
        data.WakeOnLanTimes.RefreshWakeOnLanTimes()
        Assert.Equal({420, 480}, data.WakeOnLanTimes.WakeOnLanTimesList.Select(Function(w) w.TimeToWakeUp))
        Assert.Equal(9, data.WakeOnLanTimes.WakeOnLanPort)
    End Sub

    <Fact>
    Public Sub A19_ThemeAndDebuggingSettings_InTheRegistry()
        Dim data As New clsApplicationData(False)
        data.Theme = ThemeColour.Silver
        data.Debugging_DisableResyncs = AnswerType.Yes
        data.Debugging_EnableDebuggingMenu = AnswerType.No
        data.Debugging_AllowLicenceResyncsWhenResyncsDisabled = AnswerType.Yes
        data.SaveTheme()
        data.SaveDebuggingSettings()

        Dim reloaded As New clsApplicationData(False)
        reloaded.Theme = ThemeColour.Blue
        reloaded.LoadTheme()
        reloaded.LoadDebuggingSettings()
        Assert.Equal(ThemeColour.Silver, reloaded.Theme)
        Assert.Equal(AnswerType.Yes, reloaded.Debugging_DisableResyncs)
        Assert.Equal(AnswerType.No, reloaded.Debugging_EnableDebuggingMenu)
        Assert.Equal(AnswerType.Yes, reloaded.Debugging_AllowLicenceResyncsWhenResyncsDisabled)
        Using key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Taltetra Solutions Ltd\TaltetraV3", True)
            key.DeleteValue("Theme")
            key.DeleteValue("Debugging")
        End Using
    End Sub
End Class
