/*
 * Adds violation details to the base Entry: a ViolationType subtype, a false-positive value, and
 * text fields for Reason, ScreenShot, RecordingLocation, Notes, Severity, AlertConsoles and
 * EmailUsers. LogFile.GetAllEntries includes these entries, so the PC and user session searches
 * see their PC name and logon time. No text search in LogFile reads the fields declared here.
 */
using System;
using LogViewerDll.Properties;

namespace LogViewerDll
{
    public class Entry_Violation : Entry
    {
        #region Private Data Members
        /// <summary>
        /// Defaults to Website, the first ViolationType member, until it is assigned.
        /// </summary>
        private Enums.ViolationType _SubType;
        private String _strReason;
        private String _strScreenShot;
        private String _strUsername;
        private String _strNotes;
        /// <summary>
        /// Stored as an int, so any integer is accepted; nothing here interprets its values.
        /// </summary>
        private int _iFalsePositive;
        private String _strRecordingLocation;
        private String _strAlertConsoles;
        private String _strEmailUsers;
        private String _Severity;
        #endregion

        #region Properties

        public Enums.ViolationType SubType
        {
            get { return _SubType; }
            set { _SubType = value; }
        }

        public String RecordingLocation
        {
            get { return _strRecordingLocation; }
            set { _strRecordingLocation = value; }
        }

        public String Severity
        {
            get { return _Severity; }
            set { _Severity = value; }
        }

        public String AlertConsoles
        {
            get { return _strAlertConsoles; }
            set { _strAlertConsoles = value; }
        }

        public String EmailUsers
        {
            get { return _strEmailUsers; }
            set { _strEmailUsers = value; }
        }

        public String Reason
        {
            get { return _strReason; }
            set { _strReason = value; }
        }

        public String ScreenShot
        {
            get { return _strScreenShot; }
            set { _strScreenShot = value; }
        }

        public String Username
        {
            get { return _strUsername; }
            set { _strUsername = value; }
        }

        public String Notes
        {
            get { return _strNotes; }
            set { _strNotes = value; }
        }

        public int FalsePositive
        {
            get { return _iFalsePositive; }
            set { _iFalsePositive = value; }
        }

        #endregion  //  Properties
    }
}
