/*
 * Adds print-job details to the base Entry, all held as strings. Title and PrinterName are the
 * only two fields that LogFile's printed-document search tests. They also form its result caption;
 * the other fields are stored but not searched. Username starts as an empty string, while the
 * other fields start null.
 */
using System;

namespace LogViewerDll
{
    /// <summary>
    /// Printed Document entry class
    /// </summary>
    public class Entry_PrintedDocument : Entry
    {
        #region Private Data Members
        private String _Username = "";
        private String _strTitle;
        private String _strPrinterName;
        private String _strColourMono;
        /// <summary>
        /// Copies and Pages are text, so a count must be parsed before any arithmetic.
        /// </summary>
        private String _strCopies;
        private String _strPages;
        #endregion

        #region Properties

        public String Username
        {
            get { return _Username; }
            set { _Username = value; }
        }

        public String Title
        {
            get { return _strTitle; }
            set { _strTitle = value; }
        }
        
        public String PrinterName
        {
            get { return _strPrinterName; }
            set { _strPrinterName = value; }
        }

        public String ColourMono
        {
            get { return _strColourMono; }
            set { _strColourMono = value; }
        }

        public String Copies
        {
            get { return _strCopies; }
            set { _strCopies = value; }
        }

        public String Pages
        {
            get { return _strPages; }
            set { _strPages = value; }
        }

        #endregion  //  Properties

    }
}
