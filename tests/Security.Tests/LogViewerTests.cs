using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Serialization;
using LogViewerDll;
using Xunit;

// The handlers stand in for the log server: they answer LogManager_Client's events with XML of test lists.
public class LogViewerTests
{
    static string Xml<T>(T value)
    {
        var writer = new StringWriter();
        new XmlSerializer(typeof(T)).Serialize(writer, value);
        return writer.ToString();
    }

    static Entry_Application App(string logon, string pc, string exe, string time = "09-00-00")
    {
        return new Entry_Application { LogonTime = logon, PCName = pc, PathToExe = exe, EntryTime = time };
    }

    [Fact]
    public void G1_DatesUsersPCsUsedAndLogonTimes()
    {
        var lm = new LogManager_Client();
        var asked = new List<string>();
        lm.EventGetDates += (ref string r) => r = Xml(new List<string> { "05-03-2012", "06-03-2012" });
        lm.EventGetUsersShort += (ref string r, string date) => r = Xml(new List<string> { "jsmith", "akhan" });
        lm.EventGetPCsUsedSpecificDateUser += (ref string r, string date, string user) => { asked.Add(date + " " + user); r = Xml(new List<string> { "PC1", "PC2" }); };
        lm.EventGetLogonTimes += (ref string r, string pc, string user, string date) => r = Xml(new List<string> { pc + "/" + user + "/" + date });

        Assert.Equal(new[] { "06-03-2012", "05-03-2012" }, lm.GetDates(false));
        Assert.Equal(new[] { "06-03-2012", "05-03-2012" }, lm.GetDates(true));
        Assert.Equal(new[] { "jsmith", "akhan" }, lm.GetUsers("05-03-2012", true));
        Assert.Equal(2, lm.LogFileList.Count);
        Assert.Equal(new[] { "PC1", "PC2" }, lm.GetPCsUsedSpecificDateUser("05-03-2012", "akhan"));
        Assert.Equal(new[] { "PC1", "PC2" }, lm.GetPCsUsedSpecificDateUser("05-03-2012", "akhan"));
        Assert.Equal(new[] { "05-03-2012 akhan" }, asked); // the second call is answered from the cache
        Assert.Equal(new[] { "PC2/jsmith/05-03-2012" }, lm.GetLogonTimes("PC2", "jsmith", "05-03-2012"));
        Assert.Null(lm.GetLogonTimes("PC2", "nobody", "05-03-2012"));
    }

    [Fact]
    public void G2_AllEntriesOfAUserAndDate_AndEntriesOfOneLogonSession()
    {
        var lm = new LogManager_Client();
        int fetches = 0;
        lm.EventGetApplicationEntries += (ref string r, string date, string user) =>
        {
            fetches++;
            r = Xml(new List<Entry_Application> { App("08-00-00", "PC1", "word.exe"), App("08-00-00", "PC2", "calc.exe"), App("12-00-00", "PC1", "paint.exe") });
        };
        lm.EventGetWebsites += (ref string r, string date, string user) =>
            r = Xml(new List<Entry_WebsiteURL> { new Entry_WebsiteURL { LogonTime = "08-00-00", PCName = "PC1", URL = "http://a.example/" } });
        lm.AddLog("jsmith", "05-03-2012");

        lm.PopulateLogWithAllEntries("jsmith", "05-03-2012");
        lm.PopulateLogWithAllEntries("jsmith", "05-03-2012");

        Assert.Equal(1, fetches);
        Assert.Equal(4, lm.GetLog("jsmith", "05-03-2012").GetAllEntries().Count);
        Assert.Equal(new[] { "word.exe" }, lm.GetApplicationsEntries("jsmith", "05-03-2012", "08-00-00", "PC1", true).Select(e => e.PathToExe));
        Assert.Single(lm.GetURLEntries("jsmith", "05-03-2012", "08-00-00", "PC1", true));
        Assert.Empty(lm.GetPrintedDocEntries("jsmith", "05-03-2012", "08-00-00", "PC1", true));
    }

    [Fact]
    public void G3_ViolationsAndPrintoutsOfADate()
    {
        var lm = new LogManager_Client();
        lm.EventGetViolationsForDate += (ref string r, string date) =>
            r = Xml(new List<Entry_Violation> { new Entry_Violation { SubType = Enums.ViolationType.Application, Reason = "game.exe on " + date, PCName = "PC1" } });
        lm.EventPrintoutsForDate += (ref string r, string date) =>
            r = Xml(new List<Entry_PrintedDocument> { new Entry_PrintedDocument { Title = "Essay", PrinterName = "Library", Pages = "3", EntryTime = date } });

        Entry_Violation v = Assert.Single(lm.GetViolationsForDate("05-03-2012"));
        Assert.Equal(Enums.ViolationType.Application, v.SubType);
        Assert.Equal("game.exe on 05-03-2012", v.Reason);
        Entry_PrintedDocument p = Assert.Single(lm.GetPrintoutsForDate("06-03-2012"));
        Assert.Equal("Library", p.PrinterName);
        Assert.Equal("06-03-2012", p.EntryTime);
    }

    [Fact]
    public void G4_SearchReportAndCancelReport()
    {
        var lm = new LogManager_Client();
        string searchArgs = null, reportArgs = null;
        int cancelled = -1;
        lm.EventDoSearch += (ref string r, string what, int where, string sd, string ed, string st, string et, int type) =>
        {
            searchArgs = string.Join(" ", what, where, sd, ed, st, et, type);
            r = Xml(new List<Entry_SearchResult> { new Entry_SearchResult { Caption = "word.exe", User = "jsmith", Date = sd } });
        };
        lm.EventDoReport += (ref string r, int id, int what, string sd, string ed, string st, string et, string t1, string t2, bool x1, bool x2) =>
        {
            reportArgs = string.Join(" ", id, what, sd, ed, st, et, t1, t2, x1, x2);
            r = Xml(new List<ReportResult> { new ReportResult { Caption = "word.exe", Count = 3 } });
        };
        lm.EventCancelReport += id => cancelled = id;

        Entry_SearchResult found = Assert.Single(lm.Search("word", Enums.SearchOption.APPLICATIONS, "05-03-2012", "06-03-2012", "08-00-00", "17-00-00", Enums.SearchType.CONTAINS));
        Assert.Equal("word 2 05-03-2012 06-03-2012 08-00-00 17-00-00 1", searchArgs);
        Assert.Equal("jsmith", found.User);
        ReportResult result = Assert.Single(lm.Report(7, Enums.SearchOption.URLS, "05-03-2012", "06-03-2012", "08-00-00", "17-00-00", "jsmith", "PC1", true, false));
        Assert.Equal("7 4 05-03-2012 06-03-2012 08-00-00 17-00-00 jsmith PC1 True False", reportArgs);
        Assert.Equal(3, result.Count);
        lm.CancelReport(7);
        Assert.Equal(7, cancelled);
    }

    [Fact]
    public void G5_ShortAndLongNames_LogsInADateRange_CacheClearing()
    {
        var lm = new LogManager_Client();
        var longNames = new Dictionary<string, string> { { "jsmith", "John Smith" }, { "akhan", "Amir Khan" } };
        lm.EventGetLongName += (ref string r, string date, string user) => r = longNames.ContainsKey(user) ? longNames[user] : "";
        foreach (string date in new[] { "05-03-2012", "15-03-2012", "02-04-2012" })
            foreach (string user in new[] { "jsmith", "akhan", "guest" })
                lm.AddLog(user, date);

        Assert.Equal("John Smith", lm.ShortNameToLongName("05-03-2012", "jsmith"));
        Assert.Equal("Amir Khan", lm.ShortNameToLongName("05-03-2012", "akhan"));
        Assert.Equal("", lm.ShortNameToLongName("05-03-2012", "guest"));
        Assert.Equal("akhan", lm.LongNameToShortName("05-03-2012", "Amir Khan"));
        Assert.Equal("", lm.LongNameToShortName("15-03-2012", "Amir Khan"));

        CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        try
        {
            foreach (string name in new[] { "en-US", "" })
            {
                Thread.CurrentThread.CurrentCulture = new CultureInfo(name);
                Assert.Equal(new[] { "05-03-2012", "15-03-2012" }, lm.GetLogFiles("01-03-2012", "31-03-2012").Select(l => l.Date).Distinct());
            }
        }
        finally { Thread.CurrentThread.CurrentCulture = culture; }

        lm.RemoveLogs("05-03-2012");
        Assert.Equal(6, lm.LogFileList.Count);
        lm.ClearAll();
        Assert.Empty(lm.LogFileList);
    }

    [Fact]
    public void SearchEntries_KeepsToTheDateAndTimeRange_AndFindsUserSessions()
    {
        var log = new LogFile
        {
            Date = "05-03-2012", ShortName = "jsmith",
            ListAppEntry = new List<Entry_Application> { App("08-00-00", "PC1", "word.exe", "08-30-00"), App("08-00-00", "PC1", "word.exe", "18-30-00"), App("13-00-00", "PC2", "calc.exe", "13-10-00") },
            ListDeletedFileEntry = new List<Entry_DeletedFile>(), ListPrintedDocEntry = new List<Entry_PrintedDocument>(),
            ListURLEntry = new List<Entry_WebsiteURL>(), ListViolationEntry = new List<Entry_Violation>(), ListWindowsCaptionEntry = new List<Entry_WindowCaption>()
        };

        Assert.Equal(new[] { "08-30-00" }, log.SearchEntries("word", Enums.SearchOption.APPLICATIONS, "01-03-2012", "31-03-2012", "08-00-00", "17-00-00", Enums.SearchType.CONTAINS).Select(r => r.EntryTime));
        Assert.Empty(log.SearchEntries("word", Enums.SearchOption.APPLICATIONS, "06-03-2012", "31-03-2012", "00-00-00", "23-59-59", Enums.SearchType.CONTAINS));
        Assert.Equal(new[] { "PC1 08-00-00", "PC2 13-00-00" },
            log.SearchEntries("jsmith", Enums.SearchOption.USERS, "05-03-2012", "05-03-2012", "00-00-00", "23-59-59", Enums.SearchType.MATCH).Select(r => r.PCName + " " + r.LogonTime));
    }
}
