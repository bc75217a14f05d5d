/*
 * Adds window details to the base Entry. WindowName is what LogFile's window-caption search
 * matches and copies into the result caption. Handle, OpenClosed and TimeOpen are kept as text and
 * are not searched.
 */
using System;

namespace LogViewerDll
{
    /// <summary>
    /// Specialised Entry class for Window Caption entries
    /// </summary>
    public class Entry_WindowCaption : Entry
    {
        #region Private Data Members
        private String _strWindowName;
        private String _strHandle;
        private String _strOpenClosed;
        /// <summary>
        /// Starts as an empty string, unlike the other fields here, which start null.
        /// </summary>
        private string _strTimeOpen = "";
        #endregion  //  Private Data Members

        #region Properties

        public String WindowName
        {
            get { return _strWindowName; }
            set { _strWindowName = value; }
        }

        public String Handle
        {
            get { return _strHandle; }
            set { _strHandle = value; }
        }

        public String OpenClosed
        {
            get { return _strOpenClosed; }
            set { _strOpenClosed = value; }
        }

        public String TimeOpen
        {
            get { return _strTimeOpen; }
            set { _strTimeOpen = value; }
        }

        #endregion  //  Properties
    }
}
