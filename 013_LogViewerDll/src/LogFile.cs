/*
 * Holds one log's date, two names and one typed list per entry kind, and answers searches over
 * them. SearchEntries is the only public search path. It returns nothing if the log's dd-mm-yyyy
 * date lies outside the requested range; otherwise it hands off to one private search chosen by
 * the SearchOption, then drops results outside the time range. The text searches each walk one
 * list and turn every hit into an Entry_SearchResult stamped with the log's date and short name.
 * The user and PC searches instead merge entries into distinct PC-and-logon-time sessions, read
 * through GetAllEntries, which needs every entry list set.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Globalization;

namespace LogViewerDll
{
    public class LogFile
    {
        private String _strFullPath;
        /// <summary>
        /// Kept as text in dd-mm-yyyy form. SearchEntries parses it with ParseDate and copies it
        /// unchanged into every result's Date.
        /// </summary>
        private String _date;
        /// <summary>
        /// Copied into every result's User, and it is the text SearchUsers tests the search string
        /// against.
        /// </summary>
        private String _strShortName;
        private String _strLongName;
        private List<String> _listPCsUsed;
        private List<String> _listLogonTimes;
        /// <summary>
        /// One list per entry kind. GetAllEntries and the text searches enumerate these directly,
        /// so each must be non-null, even if empty, before searching.
        /// </summary>
        private List<Entry_Application> _listAppEntry;
        private List<Entry_DeletedFile> _listDeletedFileEntry;
        private List<Entry_PrintedDocument> _listPrintedDocEntry;
        private List<Entry_WebsiteURL> _listURLEntry;
        private List<Entry_WindowCaption> _listWindowsCaptionEntry;
        private List<Entry_Violation> _listViolationEntry;
        /// <summary>
        /// May stay null; SearchUsers then derives sessions from GetAllEntries instead. This list
        /// is not part of GetAllEntries.
        /// </summary>
        private List<Entry_LogontimeComputerAndEntryTime> _listLogonAndComputerEntry;

        #region Properties

        public String FullPath
        {
            get { return _strFullPath; }
            set { _strFullPath = value; }
        }
        
        /// <summary>
        /// Must be in dd-mm-yyyy form, the only form ParseDate accepts, or SearchEntries throws.
        /// </summary>
        public String Date
        {
            get { return _date; }
            set { _date = value; }
        }
        
        public String LongName
        {
            get { return _strLongName; }
            set { _strLongName = value; }
        }

        public String ShortName
        {
            get { return _strShortName; }
            set { _strShortName = value; }
        }

        public List<String> ListPCsUsed
        {
            get { return _listPCsUsed; }
            set { _listPCsUsed = value; }
        }

        public List<String> ListLogonTimes
        {
            get { return _listLogonTimes; }
            set { _listLogonTimes = value; }
        }

        /// <summary>
        /// These setters store the given list itself, not a copy, so later changes the caller makes
        /// to it show up in searches.
        /// </summary>
        public List<Entry_Application> ListAppEntry
        {
            get { return _listAppEntry; }
            set { _listAppEntry = value; }
        }

        public List<Entry_DeletedFile> ListDeletedFileEntry
        {
            get { return _listDeletedFileEntry; }
            set { _listDeletedFileEntry = value; }
        }

        public List<Entry_PrintedDocument> ListPrintedDocEntry
        {
            get { return _listPrintedDocEntry; }
            set { _listPrintedDocEntry = value; }
        }

        public List<Entry_WebsiteURL> ListURLEntry
        {
            get { return _listURLEntry; }
            set { _listURLEntry = value; }
        }

        public List<Entry_WindowCaption> ListWindowsCaptionEntry
        {
            get { return _listWindowsCaptionEntry; }
            set { _listWindowsCaptionEntry = value; }
        }

        public List<Entry_Violation> ListViolationEntry
        {
            get { return _listViolationEntry; }
            set { _listViolationEntry = value; }
        }

        /// <summary>
        /// The property name differs from its field's, but this exposes the session list that
        /// SearchUsers prefers over GetAllEntries.
        /// </summary>
        public List<Entry_LogontimeComputerAndEntryTime> ListLogonAndComputerList
        {
            get { return _listLogonAndComputerEntry; }
            set { _listLogonAndComputerEntry = value; }
        }


        #endregion  //  Properties


        /// <summary>
        /// Concatenates six lists in fixed order: applications, deleted files, printed documents,
        /// URLs, window captions, then violations; the session list is left out. Each list must be
        /// non-null, since foreach over null throws NullReferenceException. The returned list is
        /// new, but it holds the same entry objects.
        /// </summary>
        public List<Entry> GetAllEntries()
        {
            List<Entry> List = new List<Entry>();

            foreach (Entry_Application item in _listAppEntry)
                List.Add(item);

            foreach (Entry_DeletedFile item in _listDeletedFileEntry)
                List.Add(item);

            foreach (Entry_PrintedDocument item in _listPrintedDocEntry)
                List.Add(item);

            foreach (Entry_WebsiteURL item in _listURLEntry)
                List.Add(item);

            foreach (Entry_WindowCaption item in _listWindowsCaptionEntry)
                List.Add(item);

            foreach (Entry_Violation item in _listViolationEntry)
                List.Add(item);

            return List;
        }

        /// <summary>
        /// Searches log entries
        /// </summary>
        /// <param name="strWhat">Text to search for</param>
        /// <param name="eWhere">Where to search</param>
        /// <param name="strStartDate">Start date</param>
        /// <param name="strEndDate">End date</param>
        /// <param name="strStartTime">Start time</param>
        /// <param name="strEndTime">End time</param>
        /// <returns>List of matching entries</returns>
        public List<Entry_SearchResult> SearchEntries(String strWhat, Enums.SearchOption eWhere, String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            // A file dated outside the date range (dd-mm-yyyy) gives nothing; of the rest, results whose
            // entry time (for sessions, logon time; hh-mm-ss) is outside the time range are dropped below.
            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();
            // The log's own date is parsed first, so a malformed value throws FormatException
            // before the bounds are read. Both bounds are inclusive: a log dated on the end date
            // itself passes.
            DateTime dtDate = ParseDate(_date);
            if (dtDate < ParseDate(strStartDate) || dtDate > ParseDate(strEndDate))
                return listSearchResult;

            #region Decide which type of info we're searching
            // Exactly one branch runs. NONE, LONGESTAPP, LONGESTWINCAP, or several flags ORed
            // together match no case and leave the list empty. Date and time filtering both happen
            // in this method, not in the branches.
            switch (eWhere)
            {
                case Enums.SearchOption.APPLICATIONS:
                    listSearchResult.AddRange(SearchApplicationEntries(strWhat, strStartDate, strEndDate, strStartTime, strEndTime, searchType));
                    break;
                case Enums.SearchOption.WINDOWSCAPTIONS:
                    listSearchResult.AddRange(SearchWindowCaptionEntries(strWhat, strStartDate, strEndDate, strStartTime, strEndTime, searchType));
                    break;
                case Enums.SearchOption.URLS:
                    listSearchResult.AddRange(SearchWebsiteEntries(strWhat, strStartDate, strEndDate, strStartTime, strEndTime, searchType));
                    break;
                case Enums.SearchOption.DELETEDFILES:
                    listSearchResult.AddRange(SearchDeletedFileEntries(strWhat, strStartDate, strEndDate, strStartTime, strEndTime, searchType));
                    break;
                case Enums.SearchOption.PRINTEDDOCS:
                    listSearchResult.AddRange(SearchPrintedDocEntries(strWhat, strStartDate, strEndDate, strStartTime, strEndTime, searchType));
                    break;
                case Enums.SearchOption.USERS:
                    listSearchResult.AddRange(SearchUsers(strWhat, strStartDate, strEndDate, strStartTime, strEndTime, searchType));
                    break;
                case Enums.SearchOption.COMPUTERSESSIONS:
                    listSearchResult.AddRange(SearchPCs(strWhat, strStartDate, strEndDate, strStartTime, strEndTime, searchType));
                    break;
            }
            #endregion

            // Ordinal comparison of hh-mm-ss text works only because the values are zero-padded
            // and fixed-width. With bounds 09-00-00 and 17-00-00, 08-59-59 is dropped and 17-00-00
            // is kept, since the bounds are inclusive. An unpadded 9-00-00 would sort after
            // 17-00-00. Session results carry no EntryTime, so LogonTime stands in; if both are
            // null, CompareOrdinal ranks null lowest and the result is dropped.
            listSearchResult.RemoveAll(r => String.CompareOrdinal(r.EntryTime ?? r.LogonTime, strStartTime) < 0 ||
                String.CompareOrdinal(r.EntryTime ?? r.LogonTime, strEndTime) > 0);
            return listSearchResult;
        }

        /// <param name="strDate">Format: dd-mm-yyyy.</param>
        internal static DateTime ParseDate(String strDate)
        {
            // The pattern uses MM for month, not mm for minute. The invariant culture keeps the
            // result independent of the machine's locale. Input must match exactly, with two-digit
            // day and month and a four-digit year, or ParseExact throws FormatException; null
            // throws ArgumentNullException.
            return DateTime.ParseExact(strDate, "dd-MM-yyyy", CultureInfo.InvariantCulture);
        }

        #region Private - Search Functions
        /// <summary>
        /// Searches Application Entries contained within this file
        /// </summary>
        /// <param name="strWhat"></param>
        /// <param name="strStartDate"></param>
        /// <param name="strEndDate"></param>
        /// <param name="strStartTime"></param>
        /// <param name="strEndTime"></param>
        /// <returns>List of matching Search Entry records</returns>
        private List<Entry_SearchResult> SearchApplicationEntries(String strWhat, String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            #region Build a list of matching application entries

            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();

            Boolean bAdd = false;

            // Each entry is tested on its own against PathToExe, and every hit becomes a separate
            // result, so repeated programs are not merged.
            foreach (Entry_Application item in _listAppEntry)
            {
                // Reset per entry so one hit does not carry over to the next. SearchType.NONE
                // reaches neither case, so with it nothing is ever added.
                bAdd = false;

                switch (searchType)
                {
                    case Enums.SearchType.MATCH:
                        // MATCH compares the whole string, case-insensitively and with the current
                        // culture, while CONTAINS below is ordinal. For example, notepad.exe
                        // matches NOTEPAD.EXE under MATCH, but not a full path that ends in it.
                        if (String.Compare(item.PathToExe, strWhat, true) == 0)
                            bAdd = true;
                        break;
                    case Enums.SearchType.CONTAINS:
                        // An empty search string is found at index 0, so CONTAINS with empty text
                        // returns every entry. A null PathToExe throws NullReferenceException
                        // here, and a null search string throws ArgumentNullException.
                        if (item.PathToExe.IndexOf(strWhat, StringComparison.OrdinalIgnoreCase) > -1)
                            bAdd = true;
                        break;
                }

                if (bAdd)
                {
                    Entry_SearchResult entry = new Entry_SearchResult();
                    // Date and User come from the log, not from the entry, so every result of one
                    // call shares them.
                    entry.Date = _date;
                    entry.User = _strShortName;
                    // Both times are copied so that SearchEntries can filter on EntryTime and fall
                    // back to LogonTime.
                    entry.EntryTime = item.EntryTime;
                    entry.LogonTime = item.LogonTime;
                    entry.PCName = item.PCName;
                    entry.Caption = item.PathToExe;
                    listSearchResult.Add(entry);
                }
            }

            #endregion

            return listSearchResult;
        }

        /// <summary>
        /// Searches Window Caption Entries contained within this file
        /// </summary>
        /// <param name="strWhat"></param>
        /// <param name="strStartDate"></param>
        /// <param name="strEndDate"></param>
        /// <param name="strStartTime"></param>
        /// <param name="strEndTime"></param>
        /// <returns>List of matching Search Entry records</returns>
        private List<Entry_SearchResult> SearchWindowCaptionEntries(String strWhat, String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            #region Build a list of matching Window Caption entries

            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();

            Boolean bAdd = false;

            // Same scheme as the application search, tested against WindowName, with the same
            // MATCH, CONTAINS, empty-text and null rules.
            foreach (Entry_WindowCaption item in _listWindowsCaptionEntry)
            {
                bAdd = false;

                switch (searchType)
                {
                    case Enums.SearchType.MATCH:
                        if (String.Compare(item.WindowName, strWhat, true) == 0)
                            bAdd = true;
                        break;
                    case Enums.SearchType.CONTAINS:
                        if (item.WindowName.IndexOf(strWhat, StringComparison.OrdinalIgnoreCase) > -1)
                            bAdd = true;
                        break;
                }

                if (bAdd)
                {
                    Entry_SearchResult entry = new Entry_SearchResult();
                    entry.Date = _date;
                    entry.User = _strShortName;
                    entry.EntryTime = item.EntryTime;
                    entry.LogonTime = item.LogonTime;
                    entry.PCName = item.PCName;
                    // The caption is the window name itself, so MATCH results all share one
                    // caption, differing at most in letter case.
                    entry.Caption = item.WindowName;
                    listSearchResult.Add(entry);
                }
            }

            #endregion

            return listSearchResult;
        }

        /// <summary>
        /// Searches Website Entries contained within this file
        /// </summary>
        /// <param name="strWhat"></param>
        /// <param name="strStartDate"></param>
        /// <param name="strEndDate"></param>
        /// <param name="strStartTime"></param>
        /// <param name="strEndTime"></param>
        /// <returns>List of matching Search Entry records</returns>
        private List<Entry_SearchResult> SearchWebsiteEntries(String strWhat, String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            #region Build a list of matching website entries

            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();

            Boolean bAdd = false;

            // Tests URL only; IpAddress plays no part, so an address is found only if it appears
            // inside the URL text.
            foreach (Entry_WebsiteURL item in _listURLEntry)
            {
                bAdd = false;

                switch (searchType)
                {
                    case Enums.SearchType.MATCH:
                        if (String.Compare(item.URL, strWhat, true) == 0)
                            bAdd = true;
                        break;
                    case Enums.SearchType.CONTAINS:
                        if (item.URL.IndexOf(strWhat, StringComparison.OrdinalIgnoreCase) > -1)
                            bAdd = true;
                        break;
                }

                if (bAdd)
                {
                    Entry_SearchResult entry = new Entry_SearchResult();
                    entry.Date = _date;
                    entry.User = _strShortName;
                    entry.EntryTime = item.EntryTime;
                    entry.LogonTime = item.LogonTime;
                    entry.PCName = item.PCName;
                    entry.Caption = item.URL;
                    listSearchResult.Add(entry);
                }
            }

            #endregion

            return listSearchResult;
        }

        /// <summary>
        /// Searches Deleted File Entries contained within this file
        /// </summary>
        /// <param name="strWhat"></param>
        /// <param name="strStartDate"></param>
        /// <param name="strEndDate"></param>
        /// <param name="strStartTime"></param>
        /// <param name="strEndTime"></param>
        /// <returns>List of matching Search Entry records</returns>
        private List<Entry_SearchResult> SearchDeletedFileEntries(String strWhat, String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            #region Build a list of matching deleted file entries

            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();

            Boolean bAdd = false;

            // Tests FileName with the same MATCH and CONTAINS rules as the other text searches.
            foreach (Entry_DeletedFile item in _listDeletedFileEntry)
            {
                bAdd = false;

                switch (searchType)
                {
                    case Enums.SearchType.MATCH:
                        if (String.Compare(item.FileName, strWhat, true) == 0)
                            bAdd = true;
                        break;
                    case Enums.SearchType.CONTAINS:
                        if (item.FileName.IndexOf(strWhat, StringComparison.OrdinalIgnoreCase) > -1)
                            bAdd = true;
                        break;
                }

                if (bAdd)
                {
                    Entry_SearchResult entry = new Entry_SearchResult();
                    entry.Date = _date;
                    entry.User = _strShortName;
                    entry.EntryTime = item.EntryTime;
                    entry.LogonTime = item.LogonTime;
                    entry.PCName = item.PCName;
                    entry.Caption = item.FileName;
                    listSearchResult.Add(entry);
                }
            }

            #endregion

            return listSearchResult;
        }

        /// <summary>
        /// Searches Printed Document Entries contained within this file
        /// </summary>
        /// <param name="strWhat"></param>
        /// <param name="strStartDate"></param>
        /// <param name="strEndDate"></param>
        /// <param name="strStartTime"></param>
        /// <param name="strEndTime"></param>
        /// <returns>List of matching Search Entry records</returns>
        private List<Entry_SearchResult> SearchPrintedDocEntries(String strWhat, String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            #region Build a list of matching printed document entries

            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();

            Boolean bAdd = false;

            foreach (Entry_PrintedDocument item in _listPrintedDocEntry)
            {
                bAdd = false;

                switch (searchType)
                {
                    case Enums.SearchType.MATCH:
                        // Either field can set bAdd and neither clears it, so an entry is added
                        // once whether Title, PrinterName or both match.
                        if (String.Compare(item.Title, strWhat, true) == 0)
                            bAdd = true;
                        if (String.Compare(item.PrinterName, strWhat, true) == 0)
                            bAdd = true;
                        break;
                    case Enums.SearchType.CONTAINS:
                        // Both IndexOf calls always run, so CONTAINS needs Title and PrinterName
                        // to be non-null, even when Title already matched.
                        if (item.Title.IndexOf(strWhat, StringComparison.OrdinalIgnoreCase) > -1)
                            bAdd = true;
                        if (item.PrinterName.IndexOf(strWhat, StringComparison.OrdinalIgnoreCase) > -1)
                            bAdd = true;
                        break;
                }

                if (bAdd)
                {
                    Entry_SearchResult entry = new Entry_SearchResult();
                    entry.Date = _date;
                    entry.User = _strShortName;
                    entry.EntryTime = item.EntryTime;
                    entry.LogonTime = item.LogonTime;
                    entry.PCName = item.PCName;
                    // The caption is composed rather than copied: Title Report, printer P1 and PC
                    // PC7 give "Report to P1 from PC7". A null part becomes empty text in the
                    // concatenation.
                    entry.Caption = item.Title + " to " + item.PrinterName + " from " + item.PCName;
                    listSearchResult.Add(entry);
                }
            }

            #endregion

            return listSearchResult;
        }

        /// <summary>
        /// Unlike the other searches, the name test is made once, against the log's short name
        /// rather than per entry. So one log yields either all its sessions or none.
        /// </summary>
        private List<Entry_SearchResult> SearchUsers(String strWho, String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();


            // With SearchType.NONE neither case runs and the gate is passed, so every session of
            // the log is returned.
            switch (searchType)
            {
                case Enums.SearchType.MATCH:
                    // Case-insensitive and culture-aware: a search for user1 matches a short name
                    // of USER1.
                    if (String.Compare(this._strShortName, strWho, true) != 0)
                        return listSearchResult;
                    break;
                case Enums.SearchType.CONTAINS:
                    // A null short name throws here; with empty search text, every log passes.
                    if (this._strShortName.IndexOf(strWho, StringComparison.OrdinalIgnoreCase) == -1)
                        return listSearchResult;
                    break;
            }

            // Holds one record per distinct session, in first-seen order. On the loop source, the
            // cast gives both operands of ?? the common type IEnumerable<Entry>; a
            // List<Entry_LogontimeComputerAndEntryTime> and a List<Entry> otherwise have no common
            // type to join.
            List<Entry_LogontimeComputerAndEntryTime> uniquesFound = new List<Entry_LogontimeComputerAndEntryTime>();
            // Groups the entries by the pair of PCName and LogonTime. Count records how many times
            // each pair repeats, but that count is not copied into the results. The inner scan
            // makes this quadratic in the number of entries.
            // Where no session list was filled in, the sessions come from the file's entries.
            foreach (Entry item in (IEnumerable<Entry>)_listLogonAndComputerEntry ?? GetAllEntries())
            {
                bool bAdd = true;
                foreach (Entry_LogontimeComputerAndEntryTime look in uniquesFound)
                {
                    // == on strings is ordinal and case-sensitive, so PC names that differ only in
                    // case count as separate sessions; two nulls are equal.
                    if ((look.PCName == item.PCName) && (look.LogonTime == item.LogonTime))
                    {
                        look.Count++;
                        bAdd = false;
                        break;
                    }
                }
                if (bAdd)
                {
                    Entry_LogontimeComputerAndEntryTime newLoc = new Entry_LogontimeComputerAndEntryTime();
                    newLoc.LogonTime = item.LogonTime;
                    newLoc.PCName = item.PCName;
                    newLoc.Count = 1;
                    uniquesFound.Add(newLoc);
                }
            }


            if (uniquesFound.Count > 0)
            {
                foreach (Entry_LogontimeComputerAndEntryTime loc in uniquesFound)
                {
                    // Results carry only Date, User, LogonTime and PCName. EntryTime stays null,
                    // so the time filter in SearchEntries uses LogonTime, and Caption stays null.
                    Entry_SearchResult item = new Entry_SearchResult();
                    item.Date = _date;
                    item.User = _strShortName;
                    item.LogonTime = loc.LogonTime;
                    item.PCName = loc.PCName;
                    listSearchResult.Add(item);
                }
            }
            return listSearchResult;

        }


        /// <summary>
        /// Tests every entry's PCName, never the session list. It returns one result per distinct
        /// LogonTime and PCName pair among the hits, in first-seen order. For example, three hits
        /// on PC LAB1 with one logon time and one hit with another logon time give two results.
        /// </summary>
        private List<Entry_SearchResult> SearchPCs(String strWhich,  String strStartDate, String strEndDate, String strStartTime, String strEndTime, Enums.SearchType searchType)
        {
            List<Entry_SearchResult> listSearchResult = new List<Entry_SearchResult>();

            // GetAllEntries needs all six entry lists to be set.
            List<Entry> MasterList = GetAllEntries();

            foreach (Entry item in MasterList)
            {
                // Under SearchType.NONE this stays false, so the PC search returns nothing.
                Boolean bResult = false;

                switch (searchType)
                {
                    case Enums.SearchType.MATCH:
                        if (String.Compare(item.PCName, strWhich, true) == 0)
                            bResult = true;
                        break;
                    case Enums.SearchType.CONTAINS:
                        // A null PCName on any entry throws here, whether or not that entry would
                        // have matched.
                        if (item.PCName.IndexOf(strWhich, StringComparison.OrdinalIgnoreCase) > -1)
                            bResult = true;
                        break;
                }

                if (bResult)
                {
                    // Check to see if we've already found a result for this PC
                    Boolean bFoundPC = false;
                    // Linear scan of the results collected so far, using ordinal, case-sensitive
                    // ==; the cost grows with hits times sessions found.
                    foreach (Entry_SearchResult result in listSearchResult)
                    {
                        if ((result.LogonTime == item.LogonTime) && (result.PCName == item.PCName))
                            bFoundPC = true;
                    }

                    // If not found, log result
                    if (!bFoundPC)
                    {
                        Entry_SearchResult entry = new Entry_SearchResult();
                        entry.Date = _date;
                        entry.User = _strShortName;
                        // As in SearchUsers, neither EntryTime nor Caption is set, so time
                        // filtering falls back to LogonTime.
                        entry.LogonTime = item.LogonTime;
                        entry.PCName = item.PCName;
                        listSearchResult.Add(entry);
                    }
                }
            }

            return listSearchResult;
        }

        #endregion  //  Private - Search Functions

    }
}
