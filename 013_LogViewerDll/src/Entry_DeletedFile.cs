/*
 * Adds a file name to the base Entry; LogFile's deleted-file search matches against this name and
 * copies it into the result caption.
 */
using System;

namespace LogViewerDll
{
    /// <summary>
    /// Specialised Entry class for Deleted Files
    /// </summary>
    public class Entry_DeletedFile : Entry
    {
        #region Private Data Members
        private String _strFileName;
        #endregion  //  Private Data Members

        #region Properties
        public String FileName
        {
            get { return _strFileName; }
            set { _strFileName = value; }
        }
        #endregion  //  Properties
    }
}
