/*
 * Keeps a client-side list of log records, one per date and short user name, and fills it on
 * demand by raising events. Each event handler writes an XML reply into a ref string, and
 * XmlSerializer turns that reply into typed lists. In most methods an empty reply, a missing
 * handler or a failed parse gives an empty list instead of an exception. Records are created by
 * AddLog, often through GetUsers with bAddLog set. PopulateLogWithAllEntries then fills a record's
 * six entry lists, and the Get...Entries filters read those lists, so they depend on it having
 * run. Lookups match date and name strings by plain equality.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Net.Sockets;
using System.IO;
using System.Xml.Serialization;

namespace LogViewerDll
{
    /// <summary>
    /// All state lives in _logFileList and _listDates, with no locking, so calls from several
    /// threads at once are not coordinated. Every remote fetch is synchronous: the result is
    /// whatever the subscribed handler put into the ref string before it returned.
    /// </summary>
    public class LogManager_Client
    {
        /// <summary>
        /// Records are added by AddLog and removed by RemoveLogs or ClearAll. AddLog checks GetLog
        /// first, so it never adds a second record for the same date and short name.
        /// </summary>
        List<LogFile> _logFileList;
        /// <summary>
        /// Hands out the live list instance rather than a copy, so callers see later additions and
        /// can change it. After ClearAll, a reference taken earlier still points at the old list.
        /// </summary>
        public List<LogFile> LogFileList
        {
            get { return _logFileList; }
        }

        /// <summary>
        /// Cache written by GetDates(false) and read by GetDates(true). It starts empty, so asking
        /// for the cache before any fetch returns an empty list. The same instance is returned each
        /// time.
        /// </summary>
        List<string> _listDates = new List<string>();

        public LogManager_Client()
        {
            _logFileList = new List<LogFile>();
        }

        /// <summary>
        /// Only the log records are discarded. The date cache in _listDates is kept, and event
        /// subscriptions stay attached.
        /// </summary>
        public void ClearAll()
        {
            _logFileList = new List<LogFile>();
        }

        /// <summary>
        /// The only place this event is raised is PopulateLogWithAllEntries, when no record matches
        /// the requested user and date.
        /// </summary>
        public delegate void ThrowErrorDelegate(Exception ex);
        public event ThrowErrorDelegate EventThrowError;

        public event AskForLogInformationDelegateOneParam EventGetViolationsForDate;
        /// <summary>
        /// The handler gets an empty ref string plus the date. With no subscriber the string stays
        /// empty and the result is an empty list. A parse failure also yields an empty list, with
        /// no retry that strips NUL references the way Report and Search do.
        /// </summary>
        public List<Entry_Violation> GetViolationsForDate(string strDate)
        {
            List<Entry_Violation> listEntries = new List<Entry_Violation>();

            string strResult = "";

            if (EventGetViolationsForDate != null)
                EventGetViolationsForDate(ref strResult, strDate);
        
            try
            {
                // ]--> Client 
                if (strResult.Length == 0)
                    listEntries = new List<Entry_Violation>();
                else
                {
                    XmlSerializer xs = new XmlSerializer(typeof(List<Entry_Violation>));
                    listEntries = (List<Entry_Violation>)xs.Deserialize(new StringReader(strResult));
                }
            }
            catch
            {
                listEntries = new List<Entry_Violation>();
            }

            return listEntries;
        }

        public event AskForLogInformationDelegateOneParam EventPrintoutsForDate;
        /// <summary>
        /// Works the same way as GetViolationsForDate, but for printed documents. Nothing is
        /// cached: every call raises the event again.
        /// </summary>
        public List<Entry_PrintedDocument> GetPrintoutsForDate(string strDate)
        {
            List<Entry_PrintedDocument> listEntries = new List<Entry_PrintedDocument>();

            string strResult = "";

            if (EventPrintoutsForDate != null)
                EventPrintoutsForDate(ref strResult, strDate);

            try
            {
                // ]--> Client 
                if (strResult.Length == 0)
                    listEntries = new List<Entry_PrintedDocument>();
                else
                {
                    XmlSerializer xs = new XmlSerializer(typeof(List<Entry_PrintedDocument>));
                    listEntries = (List<Entry_PrintedDocument>)xs.Deserialize(new StringReader(strResult));
                }
            }
            catch
            {
                listEntries = new List<Entry_PrintedDocument>();
            }

            return listEntries;
        }


        public delegate void AskForLogInformationDelegateNoParam(ref string strReturn);
        public event AskForLogInformationDelegateNoParam EventGetDates;
        /// <summary>
        /// With bUseCache true the event is not raised and the last fetched list is returned as is.
        /// Otherwise the reply is parsed and its order is reversed in place before it is cached.
        /// For example, a reply of A, B, C is returned and cached as C, B, A.
        /// </summary>
        public List<string> GetDates(bool bUseCache)
        {
            List<string> listReturn = null;

            if (bUseCache)
            {
                listReturn = _listDates;
            }
            else
            {
                string strReturn = "";

                if (EventGetDates != null)
                    EventGetDates(ref strReturn);

                try
                {
                    // ]--> Client 
                    if (strReturn.Length == 0)
                        listReturn = new List<string>();
                    else
                    {
                        XmlSerializer xs = new XmlSerializer(typeof(List<string>));
                        listReturn = (List<string>)xs.Deserialize(new StringReader(strReturn));
                    }
                }
                catch
                {
                    listReturn = new List<string>();
                }

                // The empty fallback list is also reversed, which has no effect on it. Because
                // Reverse works in place, the cached list and the returned list are the same
                // object in the reversed order.
                listReturn.Reverse();

                // The cache is overwritten even when the fetch failed or returned nothing. A
                // failed refresh therefore leaves GetDates(true) returning an empty list.
                _listDates = listReturn;  // Cache.
            }

            return listReturn;
        }


        public delegate void AskForLogInformationDelegateOneParam(ref string strReturn, string strValue);
        /// <summary>
        /// GetUsers raises this event with the date and parses the reply into short user names. It
        /// returns an empty list on an empty reply, a missing handler or bad XML.
        /// </summary>
        public event AskForLogInformationDelegateOneParam EventGetUsersShort;
        /// <param name="strDate">Format: dd-mm-yyyy.</param>
        public List<string> GetUsers(string strDate, bool bAddLog)
        {
            string strReturn = "";

            List<string> listReturn = null;

            if (EventGetUsersShort != null)
                EventGetUsersShort(ref strReturn, strDate);

            try
            {
                // ]--> Client 
                if (strReturn.Length == 0)
                    listReturn = new List<string>();
                else
                {
                    XmlSerializer xs = new XmlSerializer(typeof(List<string>));
                    listReturn = (List<string>)xs.Deserialize(new StringReader(strReturn));
                }
            }
            catch
            {
                listReturn = new List<string>();
            }

            // This is the usual way records enter _logFileList. Every returned short name is
            // paired with the date. AddLog skips pairs that already exist, so calling GetUsers
            // again for the same date adds no duplicates.
            if (bAddLog)
            {
                foreach (string strUser in listReturn)
                {
                    AddLog(strUser, strDate);
                }
            }

            return listReturn;
        }


        public delegate void AskForLogInformationDelegateTwoParam(ref string strReturn, string strValue, string strValue2);
        /// <summary>
        /// GetPCsUsedSpecificDateUser only answers for a record that already exists. With no
        /// matching date and user it returns null without raising the event. The first call fetches
        /// the PC list and stores it on the record, and later calls return that stored list.
        /// </summary>
        public event AskForLogInformationDelegateTwoParam EventGetPCsUsedSpecificDateUser;
        /// <summary>
        /// Fills .ListPCsUsed if not filled.
        /// </summary>
        /// <param name="strDate">Format: dd-mm-yyyy.</param>
        public List<string> GetPCsUsedSpecificDateUser(string strDate, string strUser)
        {
            List<string> listReturn = null;

            foreach (LogFile logFile in _logFileList)
            {
                if (logFile.Date == strDate && logFile.ShortName == strUser)
                {
                    if (logFile.ListPCsUsed == null)
                    {
                        string strReturn = "";
                        if (EventGetPCsUsedSpecificDateUser != null)
                            EventGetPCsUsedSpecificDateUser(ref strReturn, strDate, strUser);

                        try
                        {
                            // ]--> Client 
                            if (strReturn.Length == 0)
                                listReturn = new List<string>();
                            else
                            {
                                XmlSerializer xs = new XmlSerializer(typeof(List<string>));
                                listReturn = (List<string>)xs.Deserialize(new StringReader(strReturn));
                            }
                        }
                        catch
                        {
                            listReturn = new List<string>();
                        }

                        // An empty or unparsable reply is stored as an empty list, not null. From
                        // then on, calls return it without asking again until the record is
                        // removed or recreated.
                        logFile.ListPCsUsed = listReturn;

                        break;
                    }
                    else
                    {
                        listReturn = logFile.ListPCsUsed;
                    }
                }
            }

            return listReturn;
        }


        public delegate void AskForLogInformationDelegateThreeParam(ref string strReturn, string strValue, string strValue2, string strValue3);
        /// <summary>
        /// The handler receives PC, user and date in that order. The method's own parameters are
        /// ordered PC, user, date too.
        /// </summary>
        public event AskForLogInformationDelegateThreeParam EventGetLogonTimes;
        /// <summary>
        /// A matching record for date and user must exist, or the result is null and the event is
        /// not raised. The reply is not stored on the record, so each call fetches again. An empty
        /// or bad reply gives an empty list.
        /// </summary>
        public List<string> GetLogonTimes(string strPC, string strUser, string strDate)
        {
            List<string> listReturn = null;


            foreach (LogFile logFile in _logFileList)
            {
                if (logFile.Date == strDate && logFile.ShortName == strUser)
                {
                    string strReturn = "";
                    if (EventGetLogonTimes != null)
                        EventGetLogonTimes(ref strReturn, strPC, strUser, strDate);

                    try
                    {
                        // ]--> Client 
                        if (strReturn.Length == 0)
                            listReturn = new List<string>();
                        else
                        {
                            XmlSerializer xs = new XmlSerializer(typeof(List<string>));
                            listReturn = (List<string>)xs.Deserialize(new StringReader(strReturn));
                        }
                    }
                    catch
                    {
                        listReturn = new List<string>();
                    }

                    break;
                }
            }

            return listReturn;
        }




        /// <param name="strUser">Short name.</param>
        /// <param name="strDate">Date - dd-mm-yyyy.</param>
        public bool AddLog(string strUser, string strDate)
        {
            // Returns true only when a new record was created, and false when one already existed
            // for the pair. FullPath is LOGS_PATH followed by the date string, so a date of
            // dd-mm-yyyy gives LOGS\TEXT\dd-mm-yyyy. The entry lists, PC list and long name are
            // left null. Those nulls are what PopulateLogWithAllEntries,
            // GetPCsUsedSpecificDateUser and ShortNameToLongName check to decide whether to fetch.
            bool bReturn = false;

            LogFile logFile = GetLog(strUser, strDate);

            if (logFile == null)
            {
                logFile = new LogFile();
                logFile.FullPath = LOGS_PATH + strDate;
                logFile.Date = strDate;
                logFile.ShortName = strUser;

                _logFileList.Add(logFile);

                bReturn = true;
            }

            return bReturn;
        }



        /// <summary>
        /// A relative prefix with Windows backslashes. Only AddLog uses it, to build FullPath.
        /// </summary>
        const string LOGS_PATH = "LOGS\\TEXT\\";



        /// <summary>
        /// Removes every record whose Date equals strDate. The foreach is abandoned after each
        /// removal because changing a List during enumeration throws InvalidOperationException. The
        /// outer loop restarts the scan and stops after a full pass that removes nothing.
        /// </summary>
        public void RemoveLogs(string strDate)
        {
            bool bFound = true;

            while (bFound)
            {
                bFound = false;

                foreach (LogFile logFile in _logFileList)
                {
                    if (logFile.Date == strDate)
                    {
                        _logFileList.Remove(logFile);
                        bFound = true;

                        break;
                    }
                }
            }
        }


        /// <summary>
        /// Each of these six events is raised with the ref XML string, then the date, then the
        /// user. This is the reverse of PopulateLogWithAllEntries' own parameter order of user,
        /// then date.
        /// </summary>
        public event AskForLogInformationDelegateTwoParam EventGetApplicationEntries;
        public event AskForLogInformationDelegateTwoParam EventGetPrintedDocs;
        public event AskForLogInformationDelegateTwoParam EventGetWebsites;
        public event AskForLogInformationDelegateTwoParam EventGetDeletedFiles;
        public event AskForLogInformationDelegateTwoParam EventGetViolations;
        public event AskForLogInformationDelegateTwoParam EventGetWindowCaptions;
        /// <summary>
        /// Fetches only when at least one of the six lists is null. In that case all six are reset
        /// and all six are fetched again, so a partly filled record is reloaded completely.
        /// Afterwards none are null, so later calls do nothing until the record is recreated.
        /// </summary>
        public void PopulateLogWithAllEntries(string strUser, string strDate)
        {
            LogFile logFile = GetLog(strUser, strDate);

            if (logFile != null)
            {
                if (logFile.ListAppEntry == null ||
                    logFile.ListDeletedFileEntry == null ||
                    logFile.ListPrintedDocEntry == null ||
                    logFile.ListURLEntry == null ||
                    logFile.ListViolationEntry == null ||
                    logFile.ListWindowsCaptionEntry == null
                    )
                {
                    // The lists are set to empty first, so a fetch that fails to parse leaves an
                    // empty list rather than null. The Get...Entries filters can then iterate it
                    // without checking.
                    logFile.ListAppEntry = new List<Entry_Application>();
                    logFile.ListDeletedFileEntry = new List<Entry_DeletedFile>();
                    logFile.ListPrintedDocEntry = new List<Entry_PrintedDocument>();
                    logFile.ListURLEntry = new List<Entry_WebsiteURL>();
                    logFile.ListViolationEntry = new List<Entry_Violation>();
                    logFile.ListWindowsCaptionEntry = new List<Entry_WindowCaption>();

                    XmlSerializer xs;

                    // Application Entries.
                    string strApplicationEntries = "";
                    // Unlike the single-list methods, an empty reply is not handled separately
                    // here. An empty string makes Deserialize throw, and the catch keeps the empty
                    // list already assigned.
                    if (EventGetApplicationEntries != null)
                        EventGetApplicationEntries(ref strApplicationEntries, strDate, strUser);
                    try
                    {
                        xs = new XmlSerializer(typeof(List<Entry_Application>));
                        logFile.ListAppEntry = (List<Entry_Application>)xs.Deserialize(new StringReader(strApplicationEntries));
                    }
                    catch  // Retry without null characters.
                    {
                        // &#x0; is the XML character reference for NUL, which XML 1.0 does not
                        // allow, so XmlSerializer rejects a document containing it. The references
                        // are removed and the parse is tried once more; if it fails again the list
                        // stays empty.
                        strApplicationEntries = strApplicationEntries.Replace("&#x0;", "");
                        try
                        {
                            xs = new XmlSerializer(typeof(List<Entry_Application>));
                            logFile.ListAppEntry = (List<Entry_Application>)xs.Deserialize(new StringReader(strApplicationEntries));
                        }
                        catch
                        {}
                    }

                    // Deleted Files.
                    string strDeletedFiles = "";
                    // Deleted files, printouts, websites, violations and captions each get a
                    // single parse attempt, without the NUL-stripping retry used for application
                    // entries.
                    if (EventGetDeletedFiles != null)
                        EventGetDeletedFiles(ref strDeletedFiles, strDate, strUser);
                    try
                    {
                        xs = new XmlSerializer(typeof(List<Entry_DeletedFile>));
                        logFile.ListDeletedFileEntry = (List<Entry_DeletedFile>)xs.Deserialize(new StringReader(strDeletedFiles));
                    }
                    catch
                        { }

                    // Printouts.
                    string strPrintouts = "";
                    if (EventGetPrintedDocs != null)
                        EventGetPrintedDocs(ref strPrintouts, strDate, strUser);
                    try
                    {
                        xs = new XmlSerializer(typeof(List<Entry_PrintedDocument>));
                        logFile.ListPrintedDocEntry = (List<Entry_PrintedDocument>)xs.Deserialize(new StringReader(strPrintouts));
                    }
                    catch
                        { }

                    // Websites.
                    string strWebsites = "";
                    if (EventGetWebsites != null)
                        EventGetWebsites(ref strWebsites, strDate, strUser);
                    try
                    {
                        xs = new XmlSerializer(typeof(List<Entry_WebsiteURL>));
                        logFile.ListURLEntry = (List<Entry_WebsiteURL>)xs.Deserialize(new StringReader(strWebsites));
                    }
                    catch
                        { }

                    // Violations.
                    string strViolations = "";
                    if (EventGetViolations != null)
                        EventGetViolations(ref strViolations, strDate, strUser);
                    try
                    {
                        xs = new XmlSerializer(typeof(List<Entry_Violation>));
                        logFile.ListViolationEntry = (List<Entry_Violation>)xs.Deserialize(new StringReader(strViolations));
                    }
                    catch
                        { }

                    // Window Captions.
                    string strCaptions = "";
                    if (EventGetWindowCaptions != null)
                        EventGetWindowCaptions(ref strCaptions, strDate, strUser);
                    try
                    {
                        xs = new XmlSerializer(typeof(List<Entry_WindowCaption>));
                        logFile.ListWindowsCaptionEntry = (List<Entry_WindowCaption>)xs.Deserialize(new StringReader(strCaptions));
                    }
                    catch
                        { }
                }
            }
            else
            {
                // Raised only when no record exists for the pair, usually because AddLog or
                // GetUsers with bAddLog was not called first. Without a subscriber, the missing
                // record is ignored without notice.
                if (EventThrowError != null)
                    EventThrowError(new Exception("PopulateLogWithEntries - log not found [user=" + strUser + "] [date=" + strDate));
            }
        }


        /// <returns>Null if not found.</returns>
        public LogFile GetLog(string strUser, string strDate)
        {
            // A linear scan that returns the first record matching the exact date string and short
            // name. Long names are not considered here.
            foreach (LogFile logFile in _logFileList)
            {
                if (logFile.Date == strDate && 
                    logFile.ShortName == strUser)
                {
                    return logFile;
                }
            }

            return null;
        }

        /// <param name="strStartDate">Start date of date range. 'dd-mm-yyyy' format.</param>
        /// <param name="strEndDate">End date of date range. 'dd-mm-yyyy' format.</param>
        public List<LogFile> GetLogFiles(string strStartDate, string strEndDate)
        {
            // Keeps records whose date, parsed by LogFile.ParseDate, lies between the two bounds,
            // inclusive at both ends. A record on the end date compares as 0 and is kept, while
            // one a day later compares as 1 and is dropped. An empty log list returns an empty
            // list without parsing the bounds.
            List<LogFile> listToReturn = new List<LogFile>();


            foreach (LogFile logFile in _logFileList)
            {
                // The bounds are parsed again for every record, so a bound that ParseDate rejects
                // only causes trouble when there is at least one record to compare.
                DateTime dtStartDate = LogFile.ParseDate(strStartDate);
                DateTime dtEndDate = LogFile.ParseDate(strEndDate);
                DateTime dtLogFile = LogFile.ParseDate(logFile.Date);

                int iResult1 = dtLogFile.CompareTo(dtStartDate); // LEFT, RESULT, RIGHT.
                if (iResult1 != -1)
                {
                    int iResult2 = dtLogFile.CompareTo(dtEndDate);
                    if (iResult2 != 1)
                    {
                        listToReturn.Add(logFile);
                    }
                }
            }

            return listToReturn;
        }

        /// <param name="strLogonDate">Format: dd-mm-yyyy.</param>
        /// <param name="strLogonTime">Format: hh-mm-ss.</param>
        public List<Entry_Application> GetApplicationsEntries(
            string strUserName,
            string strLogonDate, string strLogonTime,
            string strPCName, bool bShortName)
        {
            // bShortName chooses whether strUserName is compared with ShortName or LongName. Only
            // the first record matching name and date is searched, and within it the entries are
            // kept whose logon time and PC name match exactly. ListAppEntry must already be filled
            // by PopulateLogWithAllEntries. Matching on long name needs LongName to be set, for
            // example by ShortNameToLongName.
            List<Entry_Application> listToReturn =
                new List<Entry_Application>();

            foreach (LogFile logFile in _logFileList)
            {
                string strLogFileUserName = logFile.LongName;
                if (bShortName)
                    strLogFileUserName = logFile.ShortName;

                if (strLogFileUserName == strUserName &&
                    logFile.Date == strLogonDate)
                {
                    foreach (Entry_Application AppEntry in logFile.ListAppEntry)
                    {
                        if (AppEntry.LogonTime == strLogonTime &&
                            AppEntry.PCName == strPCName)
                        {
                            listToReturn.Add(AppEntry);
                        }
                    }

                    // Leaving after the first matching record means that, if several records
                    // matched, only the earliest one in the list contributes entries.
                    break;
                }
            }

            return listToReturn;
        }

        /// <param name="strLogonDate">Format: dd-mm-yyyy.</param>
        /// <param name="strLogonTime">Format: hh-mm-ss.</param>
        public List<Entry_WindowCaption> GetWindowCaptionEntries(
            string strUserName,
            string strLogonDate, string strLogonTime,
            string strPCName, bool bShortName)
        {
            // Uses the same record selection and time and PC filter as GetApplicationsEntries, but
            // reads ListWindowsCaptionEntry. That list is likewise filled by
            // PopulateLogWithAllEntries.
            List<Entry_WindowCaption> listToReturn =
                new List<Entry_WindowCaption>();

            foreach (LogFile logFile in _logFileList)
            {
                string strLogFileUserName = logFile.LongName;
                if (bShortName)
                    strLogFileUserName = logFile.ShortName;

                if (strLogFileUserName == strUserName &&
                    logFile.Date == strLogonDate)
                {
                    foreach (Entry_WindowCaption WindowCaptionEntry in
                        logFile.ListWindowsCaptionEntry)
                    {
                        if (WindowCaptionEntry.LogonTime == strLogonTime &&
                            WindowCaptionEntry.PCName == strPCName)
                        {
                            listToReturn.Add(WindowCaptionEntry);
                        }
                    }

                    break;
                }
            }

            return listToReturn;
        }

        /// <param name="strLogonDate">Format: dd-mm-yyyy.</param>
        /// <param name="strLogonTime">Format: hh-mm-ss.</param>
        public List<Entry_DeletedFile> GetDeletedFileEntries(
            string strUserName,
            string strLogonDate, string strLogonTime,
            string strPCName, bool bShortName)
        {
            // Uses the same record selection and time and PC filter as GetApplicationsEntries,
            // applied to ListDeletedFileEntry.
            List<Entry_DeletedFile> listToReturn =
                new List<Entry_DeletedFile>();

            foreach (LogFile logFile in _logFileList)
            {
                string strLogFileUserName = logFile.LongName;
                if (bShortName)
                    strLogFileUserName = logFile.ShortName;

                if (strLogFileUserName == strUserName &&
                    logFile.Date == strLogonDate)
                {
                    foreach (Entry_DeletedFile DeletedFileEntry in
                        logFile.ListDeletedFileEntry)
                    {
                        if (DeletedFileEntry.LogonTime == strLogonTime &&
                            DeletedFileEntry.PCName == strPCName)
                        {
                            listToReturn.Add(DeletedFileEntry);
                        }
                    }

                    break;
                }
            }

            return listToReturn;
        }

        /// <param name="strLogonDate">Format: dd-mm-yyyy.</param>
        /// <param name="strLogonTime">Format: hh-mm-ss.</param>
        public List<Entry_PrintedDocument> GetPrintedDocEntries(
            string strUserName,
            string strLogonDate, string strLogonTime,
            string strPCName, bool bShortName)
        {
            // Uses the same selection and filter, applied to ListPrintedDocEntry. It reads the
            // per-user record, unlike GetPrintoutsForDate, which fetches for a whole date.
            List<Entry_PrintedDocument> listToReturn =
                new List<Entry_PrintedDocument>();

            foreach (LogFile logFile in _logFileList)
            {
                string strLogFileUserName = logFile.LongName;
                if (bShortName)
                    strLogFileUserName = logFile.ShortName;

                if (strLogFileUserName == strUserName &&
                    logFile.Date == strLogonDate)
                {
                    foreach (Entry_PrintedDocument PrintedDocEntry in
                        logFile.ListPrintedDocEntry)
                    {
                        if (PrintedDocEntry.LogonTime == strLogonTime &&
                            PrintedDocEntry.PCName == strPCName)
                        {
                            listToReturn.Add(PrintedDocEntry);
                        }
                    }

                    break;
                }
            }

            return listToReturn;
        }

        /// <param name="strLogonDate">Format: dd-mm-yyyy.</param>
        /// <param name="strLogonTime">Format: hh-mm-ss.</param>
        public List<Entry_WebsiteURL> GetURLEntries(
            string strUserName,
            string strLogonDate, string strLogonTime,
            string strPCName, bool bShortName)
        {
            // Uses the same selection and filter, applied to ListURLEntry, which
            // PopulateLogWithAllEntries fills from the websites event.
            List<Entry_WebsiteURL> listToReturn =
                new List<Entry_WebsiteURL>();

            foreach (LogFile logFile in _logFileList)
            {
                string strLogFileUserName = logFile.LongName;
                if (bShortName)
                    strLogFileUserName = logFile.ShortName;

                if (strLogFileUserName == strUserName &&
                    logFile.Date == strLogonDate)
                {
                    foreach (Entry_WebsiteURL URLEntry in logFile.ListURLEntry)
                    {
                        if (URLEntry.LogonTime == strLogonTime &&
                            URLEntry.PCName == strPCName)
                        {
                            listToReturn.Add(URLEntry);
                        }
                    }

                    break;
                }
            }

            return listToReturn;
        }
         
        public List<Entry_Violation> GetViolationEntries(
            string strUserName,
            string strLogonDate, string strLogonTime,
            string strPCName, bool bShortName)
        {
            // Uses the same selection and filter, applied to ListViolationEntry. It reads the
            // per-user record, unlike GetViolationsForDate, which fetches for a whole date.
            List<Entry_Violation> listToReturn =
                new List<Entry_Violation>();

            foreach (LogFile logFile in _logFileList)
            {
                string strLogFileUserName = logFile.LongName;
                if (bShortName)
                    strLogFileUserName = logFile.ShortName;

                if (strLogFileUserName == strUserName &&
                    logFile.Date == strLogonDate)
                {
                    foreach (Entry_Violation ViolationEntry in
                        logFile.ListViolationEntry)
                    {
                        if (ViolationEntry.LogonTime == strLogonTime &&
                            ViolationEntry.PCName == strPCName)
                        {
                            listToReturn.Add(ViolationEntry);
                        }
                    }

                    break;
                }
            }

            return listToReturn;
        }

       
        public delegate void CancelReportDelegate(int iReportID);
        public event CancelReportDelegate EventCancelReport;
        /// <summary>
        /// Passes the integer to the handler unchanged. The delegate names it a report ID, while
        /// this method names it a client ID. Nothing is returned or awaited.
        /// </summary>
        public void CancelReport(int iClientId)
        {
            if (EventCancelReport != null)
                EventCancelReport(iClientId);
        }

        public delegate void DoReportDelegate(ref string strReturn, int iClientID, int eWhat, string strStartDate, string strEndDate, string strStartTime, string strEndTime, string strTerm1, string strTerm2, bool bExact1, bool bExact2);
        public event DoReportDelegate EventDoReport;
        /// <summary>
        /// The search option enum goes to the handler as its integer value, and all other arguments
        /// are passed through unchanged. The reply is parsed into report results. An empty reply
        /// gives an empty list, and bad XML gets one retry with NUL references removed before
        /// falling back to an empty list.
        /// </summary>
        public List<ReportResult> Report(
            int iClientID, Enums.SearchOption eWhat,
            string strStartDate, string strEndDate,
            string strStartTime, string strEndTime,
            string strTerm1, string strTerm2, 
            bool bExact1, bool bExact2)
        {
            List<ReportResult> listReportResult = new List<ReportResult>();

            // The handler's signature carries a plain int. Handler and caller must therefore agree
            // on the numeric values of Enums.SearchOption.
            int iEWhat = (int)eWhat;

            string strReportResult = "";

            if (EventDoReport != null)
                EventDoReport(ref strReportResult, iClientID, iEWhat, strStartDate, strEndDate, strStartTime, strEndTime, strTerm1, strTerm2, bExact1, bExact2);

            try
            {
                // ]--> Client 
                if (strReportResult.Length == 0)
                    listReportResult = new List<ReportResult>();
                else
                {
                    XmlSerializer xs = new XmlSerializer(typeof(List<ReportResult>));
                    listReportResult = (List<ReportResult>)xs.Deserialize(new StringReader(strReportResult));
                }
            }
            catch    // Retry without null characters.
            {
                strReportResult = strReportResult.Replace("&#x0;", "");
                try
                {
                    XmlSerializer xs = new XmlSerializer(typeof(List<ReportResult>));
                    listReportResult = (List<ReportResult>)xs.Deserialize(new StringReader(strReportResult));
                }
                catch
                {
                    listReportResult = new List<ReportResult>();
                }
            }

            return listReportResult;
        }





        // Search.
        public delegate void DoSearchDelegate
            (ref string strReturn, string strWhat, int eWhere,
            string strStartDate, string strEndDate,
            string strStartTime, string strEndTime, int searchType);
        public event DoSearchDelegate EventDoSearch;
        /// <summary>
        /// Follows the same pattern as Report. Both enums are cast to int, and the handler receives
        /// the search text first, then location, date range, time range and search type. A failed
        /// parse is retried once without &amp;#x0; references, and the fallback is an empty list.
        /// </summary>
        public List<Entry_SearchResult> Search(
            string strWhat, Enums.SearchOption eWhere,
            string strStartDate, string strEndDate,
            string strStartTime, string strEndTime,
            Enums.SearchType searchType)
        {
            List<Entry_SearchResult> listReturn = new List<Entry_SearchResult>();

            string strResult = "";

            if (EventDoSearch != null)
                EventDoSearch(ref strResult, strWhat, (int)eWhere, strStartDate, strEndDate, strStartTime, strEndTime, (int)searchType);

            try
            {
                // ]--> Client 
                if (strResult.Length == 0)
                    listReturn = new List<Entry_SearchResult>();
                else
                {
                    XmlSerializer xs = new XmlSerializer(typeof(List<Entry_SearchResult>));
                    listReturn = (List<Entry_SearchResult>)xs.Deserialize(new StringReader(strResult));
                }
            }
            catch    // Retry without null characters.
            {
                strResult = strResult.Replace("&#x0;", "");

                try
                {
                    XmlSerializer xs = new XmlSerializer(typeof(List<Entry_SearchResult>));
                    listReturn = (List<Entry_SearchResult>)xs.Deserialize(new StringReader(strResult));
                }
                catch
                {
                    listReturn = new List<Entry_SearchResult>();
                }
            }

            return listReturn;
        }

        // ShortName/LongName.
        public event AskForLogInformationDelegateTwoParam EventGetLongName;
        /// <returns>Empty string if not found.</returns>
        public string ShortNameToLongName(string strDate, string strUser)
        {
            // If no record matches the date and short name, the result is "" and the event is not
            // raised. A long name is fetched only while the record's LongName is null. A non-empty
            // reply is stored on the record, which makes LongName-based matching possible in the
            // Get...Entries filters and LongNameToShortName.
            string strReturn = "";

            foreach (LogFile logFile in _logFileList)
            {
                if (logFile.Date == strDate && logFile.ShortName == strUser)
                {
                    if (logFile.LongName == null)
                    {
                        if (EventGetLongName != null)
                            EventGetLongName(ref strReturn, strDate, strUser);

                        // An empty reply is not stored, so LongName stays null and the next call
                        // asks the handler again.
                        if (strReturn.Length > 0)
                            logFile.LongName = strReturn;
                    }

                    // The ?? covers the case where no long name could be obtained, so callers get
                    // "" rather than null.
                    strReturn = logFile.LongName ?? "";
                    break;
                }
            }

            return strReturn;
        }

        /// <returns>Empty string if not found.</returns>
        public string LongNameToShortName(string strDate, string strUser)
        {
            // Works purely locally and raises no event. It finds only records whose LongName is
            // already set, for example by ShortNameToLongName, and returns "" when none match the
            // date and long name.
            string strReturn = "";

            foreach (LogFile logFile in _logFileList)
            {
                if (logFile.Date == strDate && logFile.LongName == strUser)
                {
                    strReturn = logFile.ShortName;
                    break;
                }
            }

            return strReturn;
        }
    }
}
