/*
 * Carries one hit from a LogFile search. Date and User come from the log itself, not from the
 * matched entry. Caption holds the matched text, or a composed sentence for printed documents. The
 * user and PC session searches leave Caption null.
 */
using System;

namespace LogViewerDll
{
    /// <summary>
    /// Search result entry class
    /// </summary>
    public class Entry_SearchResult : Entry
    {
        #region Private Data Members
        private String _strCaption;
        private String _strDate;
        private String _strUser;
        #endregion  //  Private Data Members

        public String Caption
        {
            get { return _strCaption; }
            set { _strCaption = value; }
        }

        public String Date
        {
            get { return _strDate; }
            set { _strDate = value; }
        }

        public String User
        {
            get { return _strUser; }
            set { _strUser = value; }
        }
    }
}
