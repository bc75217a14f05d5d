using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using LogViewerDll;

// 013 LogViewerDll example: runs G1-G5 through LogManager_Client and answers its events, as the log
// server would, from a folder of logs: FOLDER/dd-mm-yyyy/USER/ holds applications.xml, deletedfiles.xml,
// printeddocs.xml, websites.xml, violations.xml, windowcaptions.xml (each an XML List<Entry_...>)
// and longname.txt.   usage: LogViewerExample FOLDER [SEARCHTEXT]
class Program
{
    static string _root;

    static string Xml<T>(T value)
    {
        var writer = new StringWriter();
        new XmlSerializer(typeof(T)).Serialize(writer, value);
        return writer.ToString();
    }

    static List<T> Read<T>(string date, string user, string file)
    {
        string path = Path.Combine(_root, date, user, file);
        if (!File.Exists(path)) return new List<T>();
        using (var reader = new StreamReader(path)) return (List<T>)new XmlSerializer(typeof(List<T>)).Deserialize(reader);
    }

    static string Text(string date, string user, string file)
    {
        string path = Path.Combine(_root, date, user, file);
        return File.Exists(path) ? File.ReadAllText(path).Trim() : "";
    }

    static List<string> Dates()
    {
        return Directory.GetDirectories(_root).Select(Path.GetFileName)
            .OrderBy(d => DateTime.ParseExact(d, "dd-MM-yyyy", CultureInfo.InvariantCulture)).ToList();
    }

    static List<string> Users(string date)
    {
        string dir = Path.Combine(_root, date);
        return Directory.Exists(dir) ? Directory.GetDirectories(dir).Select(Path.GetFileName).OrderBy(u => u).ToList() : new List<string>();
    }

    static LogFile Load(string date, string user)
    {
        var log = new LogFile { Date = date, ShortName = user, LongName = Text(date, user, "longname.txt") };
        log.ListAppEntry = Read<Entry_Application>(date, user, "applications.xml");
        log.ListDeletedFileEntry = Read<Entry_DeletedFile>(date, user, "deletedfiles.xml");
        log.ListPrintedDocEntry = Read<Entry_PrintedDocument>(date, user, "printeddocs.xml");
        log.ListURLEntry = Read<Entry_WebsiteURL>(date, user, "websites.xml");
        log.ListViolationEntry = Read<Entry_Violation>(date, user, "violations.xml");
        log.ListWindowsCaptionEntry = Read<Entry_WindowCaption>(date, user, "windowcaptions.xml");
        return log;
    }

    static List<LogFile> AllLogs() { return Dates().SelectMany(d => Users(d).Select(u => Load(d, u))).ToList(); }

    static void Serve(LogManager_Client lm)
    {
        lm.EventGetDates += (ref string r) => r = Xml(Dates());
        lm.EventGetUsersShort += (ref string r, string date) => r = Xml(Users(date));
        lm.EventGetPCsUsedSpecificDateUser += (ref string r, string date, string user) =>
            r = Xml(Load(date, user).GetAllEntries().Select(e => e.PCName).Distinct().ToList());
        lm.EventGetLogonTimes += (ref string r, string pc, string user, string date) =>
            r = Xml(Load(date, user).GetAllEntries().Where(e => e.PCName == pc).Select(e => e.LogonTime).Distinct().ToList());
        lm.EventGetApplicationEntries += (ref string r, string date, string user) => r = Text(date, user, "applications.xml");
        lm.EventGetDeletedFiles += (ref string r, string date, string user) => r = Text(date, user, "deletedfiles.xml");
        lm.EventGetPrintedDocs += (ref string r, string date, string user) => r = Text(date, user, "printeddocs.xml");
        lm.EventGetWebsites += (ref string r, string date, string user) => r = Text(date, user, "websites.xml");
        lm.EventGetViolations += (ref string r, string date, string user) => r = Text(date, user, "violations.xml");
        lm.EventGetWindowCaptions += (ref string r, string date, string user) => r = Text(date, user, "windowcaptions.xml");
        lm.EventGetViolationsForDate += (ref string r, string date) =>
            r = Xml(Users(date).SelectMany(u => Read<Entry_Violation>(date, u, "violations.xml")).ToList());
        lm.EventPrintoutsForDate += (ref string r, string date) =>
            r = Xml(Users(date).SelectMany(u => Read<Entry_PrintedDocument>(date, u, "printeddocs.xml")).ToList());
        lm.EventGetLongName += (ref string r, string date, string user) => r = Text(date, user, "longname.txt");
        lm.EventDoSearch += (ref string r, string what, int where, string sd, string ed, string st, string et, int type) =>
            r = Xml(AllLogs().SelectMany(l => l.SearchEntries(what, (Enums.SearchOption)where, sd, ed, st, et, (Enums.SearchType)type)).ToList());
        // A report counts the entries of one kind by caption, for the user (term 1) and PC (term 2) given.
        lm.EventDoReport += (ref string r, int id, int what, string sd, string ed, string st, string et, string user, string pc, bool exactUser, bool exactPC) =>
            r = Xml(AllLogs().Where(l => exactUser ? l.ShortName == user : l.ShortName.Contains(user))
                .SelectMany(l => l.SearchEntries("", (Enums.SearchOption)what, sd, ed, st, et, Enums.SearchType.CONTAINS))
                .Where(e => exactPC ? e.PCName == pc : e.PCName.Contains(pc))
                .GroupBy(e => e.Caption).Select(g => new ReportResult { Caption = g.Key, Count = g.Count() }).ToList());
        lm.EventCancelReport += id => Console.WriteLine("  report " + id + " cancelled");
        lm.EventThrowError += ex => Console.WriteLine("  error: " + ex.Message);
    }

    static int Main(string[] args)
    {
        if (args.Length < 1 || !Directory.Exists(args[0])) { Console.WriteLine("usage: LogViewerExample FOLDER [SEARCHTEXT]"); return 2; }
        _root = args[0];
        string text = args.Length > 1 ? args[1] : "";
        var lm = new LogManager_Client();
        Serve(lm);

        Console.WriteLine("G1 dates, users, PCs used, logon times");
        List<string> dates = lm.GetDates(false);
        foreach (string date in dates)
            foreach (string user in lm.GetUsers(date, true))
                foreach (string pc in lm.GetPCsUsedSpecificDateUser(date, user))
                    Console.WriteLine("  " + date + " " + user + " on " + pc + " logged on " + string.Join(", ", lm.GetLogonTimes(pc, user, date)));

        Console.WriteLine("G2 entries of each user and date, and of each logon session");
        foreach (LogFile log in lm.LogFileList)
        {
            lm.PopulateLogWithAllEntries(log.ShortName, log.Date);
            Console.WriteLine("  " + log.Date + " " + log.ShortName + ": " + log.GetAllEntries().Count + " entries");
            foreach (Entry session in log.GetAllEntries().GroupBy(e => e.PCName + " " + e.LogonTime).Select(g => g.First()))
                Console.WriteLine("    session " + session.PCName + " " + session.LogonTime + ": " +
                    lm.GetApplicationsEntries(log.ShortName, log.Date, session.LogonTime, session.PCName, true).Count + " applications, " +
                    lm.GetWindowCaptionEntries(log.ShortName, log.Date, session.LogonTime, session.PCName, true).Count + " captions, " +
                    lm.GetURLEntries(log.ShortName, log.Date, session.LogonTime, session.PCName, true).Count + " websites, " +
                    lm.GetPrintedDocEntries(log.ShortName, log.Date, session.LogonTime, session.PCName, true).Count + " printouts, " +
                    lm.GetDeletedFileEntries(log.ShortName, log.Date, session.LogonTime, session.PCName, true).Count + " deleted files, " +
                    lm.GetViolationEntries(log.ShortName, log.Date, session.LogonTime, session.PCName, true).Count + " violations");
        }

        Console.WriteLine("G3 violations and printouts of each date");
        foreach (string date in dates)
        {
            foreach (Entry_Violation v in lm.GetViolationsForDate(date))
                Console.WriteLine("  " + date + " violation " + v.SubType + " " + v.Reason + " by " + v.Username + " on " + v.PCName + " at " + v.EntryTime);
            foreach (Entry_PrintedDocument p in lm.GetPrintoutsForDate(date))
                Console.WriteLine("  " + date + " printout " + p.Title + " to " + p.PrinterName + " by " + p.Username + " at " + p.EntryTime);
        }

        if (dates.Count == 0) return 0;
        string first = dates[dates.Count - 1], last = dates[0]; // GetDates lists the newest first
        Console.WriteLine("G4 search \"" + text + "\" from " + first + " to " + last + ", report, cancel report");
        foreach (Enums.SearchOption where in new[] { Enums.SearchOption.APPLICATIONS, Enums.SearchOption.WINDOWSCAPTIONS, Enums.SearchOption.URLS,
            Enums.SearchOption.PRINTEDDOCS, Enums.SearchOption.DELETEDFILES, Enums.SearchOption.USERS, Enums.SearchOption.COMPUTERSESSIONS })
            foreach (Entry_SearchResult r in lm.Search(text, where, first, last, "00-00-00", "23-59-59", Enums.SearchType.CONTAINS))
                Console.WriteLine("  " + where + ": " + r.Date + " " + r.User + " " + r.PCName + " " + r.LogonTime + " " + r.EntryTime + " " + r.Caption);
        foreach (ReportResult r in lm.Report(1, Enums.SearchOption.APPLICATIONS, first, last, "00-00-00", "23-59-59", "", "", false, false))
            Console.WriteLine("  report applications: " + r.Count + " x " + r.Caption);
        lm.CancelReport(1);

        Console.WriteLine("G5 short and long names, logs in a date range, cache clearing");
        foreach (LogFile log in lm.LogFileList.ToList())
        {
            string longName = lm.ShortNameToLongName(log.Date, log.ShortName);
            Console.WriteLine("  " + log.Date + " " + log.ShortName + " -> \"" + longName + "\" -> " + lm.LongNameToShortName(log.Date, longName));
        }
        Console.WriteLine("  logs from " + first + " to " + first + ": " + lm.GetLogFiles(first, first).Count + " of " + lm.LogFileList.Count);
        lm.RemoveLogs(first);
        Console.WriteLine("  after RemoveLogs(" + first + "): " + lm.LogFileList.Count);
        lm.ClearAll();
        Console.WriteLine("  after ClearAll: " + lm.LogFileList.Count);
        return 0;
    }
}
