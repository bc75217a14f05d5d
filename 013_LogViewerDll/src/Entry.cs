/*
 * Plain data holders for log records, storing every value as an unparsed, unvalidated string.
 * Entry carries a logon time, an entry time and a PC name, and Entry_Application adds an
 * executable path, a process id, an open/closed value and a time open.
 */
namespace LogViewerDll
{
    public class Entry
    {
        /// <summary>
        /// Each backing field starts null and is returned unchanged by its property.
        /// </summary>
        private string _strLogonTime;
        private string _strEntryTime;
        private string _strPCName;

        public string LogonTime
        {
            get { return (_strLogonTime); }
            set { _strLogonTime = value; }
        }

        public string EntryTime
        {
            get { return (_strEntryTime); }
            set { _strEntryTime = value; }
        }

        public string PCName
        {
            get { return (_strPCName); }
            set { _strPCName = value; }
        }

    }

    public class Entry_Application : Entry
    {
        private string _strPathToExe;
        private string _strProcId;
        private string _strOpenClosed;
        /// <summary>
        /// Only this field starts as an empty string, so TimeOpen reads "" rather than null until
        /// it is assigned.
        /// </summary>
        private string _strTimeOpen = "";

        public string PathToExe
        {
            get { return (_strPathToExe); }
            set { _strPathToExe = value; }
        }

        public string ProcId
        {
            get { return (_strProcId); }
            set { _strProcId = value; }
        }

        public string OpenClosed
        {
            get { return (_strOpenClosed); }
            set { _strOpenClosed = value; }
        }

        public string TimeOpen
        {
            get { return (_strTimeOpen); }
            set { _strTimeOpen = value; }
        }

    }
}
