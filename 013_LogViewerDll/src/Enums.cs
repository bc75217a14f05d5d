/*
 * Groups the enumerations that steer log searches and classify entries. SearchOption values are
 * distinct powers of two, but LogFile.SearchEntries switches on one exact value. So a combined
 * value, NONE, LONGESTAPP or LONGESTWINCAP yields no results there.
 */
using System.IO;

namespace LogViewerDll
{
    public class Enums
    {
        public enum LogEntryType
        {
            WINDOWSCAPTIONS,
            APPLICATIONS,
            URLS,
            PRINTEDDOCS,
            DELETEDFILES,
            VIOLATIONS,
            NONE
        }

        public enum SearchOption
        {
            NONE = 0,
            WINDOWSCAPTIONS = 1,
            APPLICATIONS = 2,
            URLS = 4,
            PRINTEDDOCS = 8,
            DELETEDFILES = 16,
            USERS = 32,
            COMPUTERSESSIONS = 64,
            LONGESTAPP = 128,
            LONGESTWINCAP = 256
        }

        public enum SearchType
        {
            NONE,
            CONTAINS,
            MATCH
        }

        public enum ViolationType
        {
            Website,
            WrittenWord,
            Application,
            WindowCaption,
            WebsiteContent
        }
    }
}
