/*
 * Groups a SearchOption, date and time bounds, user and PC text with exact-match flags, and a
 * ReportResult list in public fields.
 */
using System;
using System.Collections.Generic;

namespace LogViewerDll
{
    class ReportParams
    {
        public Enums.SearchOption eWhere;
        public String strStartDate;
        public String strEndDate;
        public String strStartTime;
        public String strEndTime;
        public String strUser;
        public String strPC;
        public Boolean bExactUser;
        public Boolean bExactPC;
        public List<ReportResult> result;
    }
}
