using System;

namespace LogViewerDll
{
    /// <summary>
    /// Results of a report 
    /// </summary>
    public class ReportResult
    {
        public int Count;
        /// <summary>
        /// Starts as an empty string rather than null, so it can be displayed without a check.
        /// </summary>
        public String Caption = "";
    }
}
