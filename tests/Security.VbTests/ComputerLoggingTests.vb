Imports System.Drawing
Imports DevComponents.AdvTree
Imports LogV2 = ApplicationDataDLL.clsComputerLoggingV2.clsComputerLogsV2.clsComputerLogV2
Imports LogV1 = ApplicationDataDLL.clsComputerLogging.clsComputerLogs.clsComputerLog

' Computer logging keeps its client cache beside the running assembly, so these run in the data collection.
<Collection("ApplicationData")>
Public Class ComputerLoggingTests

    Private Shared Function TempFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "computerlogging-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function LineV2(type As clsComputerLoggingV2.ComputerLogTypeV2, pc As String, day As String, time As String, user As String) As String
        Dim log As New LogV2(type, pc, user, "", "S1")
        log.DateStamp = day
        log.TimeStamp = time
        Return log.GetLogAsString
    End Function

    <Fact>
    Public Sub A9_V2_ClientCacheToServerLogsToDailyReport()
        Dim logging As New clsComputerLoggingV2
        Dim client = logging.ClientSide
        client.ClearLogCache(True)
        ' The client caches what its service saw (one day of PC1), saves the cache and loads it back.
        Dim day = "2024-03-05"
        client.AddLogToCache(String.Join(vbNewLine, {
            LineV2(clsComputerLoggingV2.ComputerLogTypeV2.Startup, "PC1", day, "08:00:00", ""),
            LineV2(clsComputerLoggingV2.ComputerLogTypeV2.Logon, "PC1", day, "08:10:00", "alice"),
            LineV2(clsComputerLoggingV2.ComputerLogTypeV2.UserWentIdle, "PC1", day, "09:00:00", "alice"),
            LineV2(clsComputerLoggingV2.ComputerLogTypeV2.UserWentActive, "PC1", day, "09:30:00", "alice"),
            LineV2(clsComputerLoggingV2.ComputerLogTypeV2.Logoff, "PC1", day, "10:10:00", "alice"),
            LineV2(clsComputerLoggingV2.ComputerLogTypeV2.Shutdown, "PC1", day, "10:20:00", "")}))
        client.AddLogToCache(clsComputerLoggingV2.ComputerLogTypeV2.Logon, "bob", "", "S2", "PC2")
        ' The heartbeat logs the seconds of uptime since the client began counting (kernel32 QueryPerformanceCounter).
        Threading.Thread.Sleep(1100)
        Assert.True(client.GenerateEntryForOnlineTimeSinceLastUpdate() >= 1)
        client.SaveLogCache(True, True)
        Assert.Equal("", client.GetAllCachedLogs(False))
        client.LoadLogCache()
        Dim sent = client.GetAllCachedLogs(True)

        ' The server files them per day and PC, then answers a report request for the day.
        Dim server = logging.ServerSide
        server.LogFileLocation = TempFolder()
        server.AddLogs(sent)
        server.SaveLogs()
        Assert.True(File.Exists(Path.Combine(server.LogFileLocation, day, "PC1.txt")))
        Assert.True(File.Exists(Path.Combine(server.LogFileLocation, Now.ToString("yyyy-MM-dd"), "PC2.txt")))

        Dim data As New clsApplicationData(False)
        data.LoadGroups("", False)
        Dim group = clsXMLSerialise.Serialise(data.Groups.GetGroupDetails("Entire Network"))
        Dim report = server.GetDataForReport(day & ChrW(1) & day & ChrW(1) & "" & ChrW(1) & "" & ChrW(1) & group)
        Assert.NotEqual("", report)

        logging.Reports.DayRateCostInPoundPerKW = 0.15
        logging.Reports.TypicalPcPowerWhenOnInWatts = 100
        logging.Reports.AnalyseReportData(report)
        Dim daily = logging.Reports.DailyReports.Single()
        Assert.Equal(day, daily.DateOfReport)
        Dim pc = daily.ComputerReports.Single()
        Assert.Equal("PC1", pc.ComputerName)
        Console.WriteLine("on {0} logons {1} loggedon {2} idle {3} cost {4}", pc.TotalTimeTurnedOnDayRate, pc.UserLogonsCount, pc.TotalUsersLoggedOnTime, pc.UserIdleTime, pc.CostOfBeingOnDayRate)
        Assert.Equal(8400, pc.TotalTimeTurnedOnDayRate)
        Assert.Equal(1, pc.UserLogonsCount)
        Assert.Equal(7200, pc.TotalUsersLoggedOnTime)
        Assert.Equal(1800, pc.UserIdleTime)
        Assert.Equal(8400 / 3600.0 * 0.1 * 0.15, pc.CostOfBeingOnDayRate, 6)

        ' A file that cannot be appended to keeps its entries for the next save.
        server.AddLogs(LineV2(clsComputerLoggingV2.ComputerLogTypeV2.Startup, "PC5", day, "08:00:00", ""))
        Directory.CreateDirectory(Path.Combine(server.LogFileLocation, day, "PC5.txt"))
        server.SaveLogs()
        Directory.Delete(Path.Combine(server.LogFileLocation, day, "PC5.txt"))
        server.SaveLogs()
        Assert.True(File.Exists(Path.Combine(server.LogFileLocation, day, "PC5.txt")))
    End Sub

    Private Shared Function LineV1(type As clsComputerLogging.ComputerLogType, pc As String, data1 As String, Optional user As String = "") As String
        Return New LogV1(type, pc, data1, user, "").GetLogAsString
    End Function

    <Fact>
    Public Sub A10_V1_ServerLogsAndClientTimesToReportTree()
        Dim logging As New clsComputerLogging
        Dim server = logging.ServerSide
        server.LogFileLocation = TempFolder()
        server.TodaysDate = "2024-03-05"
        ' Packets as clients send them: events with their time in Data1, totals of idle and online seconds.
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.Logon, "PC1", "2024-03-05 08:00:00", "alice"))
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.WentIdle, "PC1", "2024-03-05 08:30:00", "alice"))
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.WentIdle, "PC1", "2024-03-05 08:40:00", "alice"))
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.WentActive, "PC1", "2024-03-05 08:45:00", "alice"))
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.LogOff, "PC1", "2024-03-05 09:00:00", "alice"))
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.TimeOnline, "PC1", "7200"))
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.IdleTime, "PC1", "900"))
        server.AddLog(LineV1(clsComputerLogging.ComputerLogType.TimeOnline, "PC2", "3600"))
        server.SaveTodaysLogs(True)
        Assert.True(File.Exists(Path.Combine(server.LogFileLocation, "2024-03-05", "PC1.txt")))

        ' The client's timer hands idle and online seconds to its caller (uptime: kernel32 QueryPerformanceCounter).
        Dim times As New List(Of Long)
        AddHandler logging.IdleTimeAndOnlineTime, Sub(idle, online) times.AddRange({idle, online})
        Assert.True(logging.ClientSide.SetIsIdle(True))
        Assert.False(logging.ClientSide.SetIsIdle(True))
        logging.InvokeOnlineTimeAndIdleTimeNow()
        Assert.Equal(2, times.Count)
        Assert.True(times(0) > 0)
        Assert.True(logging.ClientSide.IsIdle)

        ' The console asks the server through ReportDataNeeded and fills its tree.
        AddHandler logging.ReportDataNeeded, Sub(request As String, ByRef answer As String) answer = server.GetDataForReport(request)
        Dim tree As New AdvTree
        Dim wasted As Long = 0
        logging.Reports.DoReport(tree, wasted, clsComputerLogging.ComputerReportType.Report_ComputerLogons, "2024-03-01", "2024-03-31", "", "", 15, 100)
        Dim rows = tree.Nodes.ToDictionary(Function(n) n.Text)
        Assert.Equal(2, rows.Count)
        Assert.Equal({"PC1", "1", "01:00:00", "00:15:00", "02:00:00"}, rows("PC1").Cells.Cast(Of Cell).Take(5).Select(Function(c) c.Text))
        Assert.Equal("alice", rows("PC1").Nodes(0).Text)
        ' A second WentIdle in a row adds the first idle span and starts a new one.
        Assert.Equal("00:15:00", rows("PC1").Nodes(0).Cells(3).Text)
        Assert.Equal(900 + 3600, wasted)
    End Sub
End Class
