/*
 * Adds a URL and an IP address to the base Entry. LogFile's website search matches and captions on
 * URL only. IpAddress is stored but never tested there.
 */
using System;

namespace LogViewerDll
{
    /// <summary>
    /// Specialised Entry class for Website URL entries
    /// </summary>
    public class Entry_WebsiteURL : Entry
    {
        #region Private Data Members
        private String _strURL;
        private String _strIpAddress;
        #endregion  //  Private Data Members

        #region Properties

        public String URL
        {
            get { return _strURL; }
            set { _strURL = value; }
        }

        public String IpAddress
        {
            get { return _strIpAddress; }
            set { _strIpAddress = value; }
        }

        #endregion  //  Properties
    }
}
