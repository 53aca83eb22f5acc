/*
 * Builds an XML event query for the Windows Security log from a date-range label, a list of event
 * IDs and, for a custom range, start and end date strings. SecurityEventLogQueryAsync turns the
 * label into either a millisecond window or a pair of UTC timestamps. It then asks
 * BuildEventIdFilterAsync for an OR-joined EventID clause and pastes both into one of three
 * QueryList templates. A failure inside the main body is written through WriteLog and leaves the
 * query empty.
 */
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.Threading.Tasks;

namespace EventLogCollector
{
    class ConstructEventLogQuery
    {
        /// <summary>
        /// Logger created in the constructor; the catch in SecurityEventLogQueryAsync reports
        /// through it, tagged with _moduleName and _className.
        /// </summary>
        private IWriteLog _writeLog;
        public string _moduleName = "EventLogCollector";
        public string _className = "ConstructEventLogQuery";
        string _query = string.Empty;
        public ConstructEventLogQuery()
        {
            _writeLog = new WriteLog();
        }

        /// <summary>
        /// Returns an already completed task holding the query text. strDateRange must match one of
        /// the six labels exactly, including case; any other label falls through both switches and
        /// the result is an empty string. strStartDate and strEndDate only shape the query for
        /// "Custom range", yet both are parsed on every call.
        /// </summary>
        internal async Task<string> SecurityEventLogQueryAsync(string strDateRange, List<string> lstEventId, string strStartDate, string strEndDate)
        {
            string strDateTime = string.Empty;
            string strStartDateValue = string.Empty, strEndDateValue = string.Empty, strStartTimeValue = string.Empty, strEndTimeValue = string.Empty, strTimePeriodValue = string.Empty, strTimePeriodFinalValue = string.Empty, strDateTimeRange = string.Empty, strEventIdRange = string.Empty, strEventIdFinalRange = string.Empty;
            string strTimeRange = string.Empty, InputPath = "Security", XMLQuery = string.Empty;
            DateTime dtStartDateValue = DateTime.Now;
            DateTime dtEndDateValue = DateTime.Now;
            double dTotalMiliSecondsTimePeriod = 0;
            List<string> lstInputEventId = new List<string>();

            string strEventIdQuery = string.Empty; 

            strStartDateValue = strStartDate;
            strEndDateValue = strEndDate;
            // Both strings must parse with Convert.ToDateTime, or the method fails here, before
            // the try block.
            strStartTimeValue = Convert.ToDateTime(strStartDate).ToString("HH:mm:ss");
            strEndTimeValue = Convert.ToDateTime(strEndDate).ToString("HH:mm:ss");

            lstInputEventId = lstEventId;
            try
            {
                switch (strDateRange)
                {
                    case "All available dates":
                        break;
                    case "Last hour":
                        // Relative windows are measured in milliseconds, the unit
                        // timediff(@SystemTime) is compared against: one hour is 1000 * 60 * 60 =
                        // 3,600,000.
                        dTotalMiliSecondsTimePeriod = (1000 * 60 * 60) * 1;
                        break;
                    case "Last 12 hours":
                        dTotalMiliSecondsTimePeriod = (1000 * 60 * 60) * 12;
                        break;
                    case "Last 24 hours":
                        dTotalMiliSecondsTimePeriod = (1000 * 60 * 60) * 24;
                        break;
                    case "Last 7 days":
                        dTotalMiliSecondsTimePeriod = (1000 * 60 * 60) * 24 * 7;
                        break;
                    case "Last 30 days":
                        // The 1000.0 literal forces double arithmetic. Thirty days is
                        // 2,592,000,000 ms, above int.MaxValue (2,147,483,647), so the int
                        // expressions used above would overflow here; seven days (604,800,000)
                        // still fits.
                        dTotalMiliSecondsTimePeriod = (1000.0 * 60 * 60) * 24 * 30;
                        break;
                    case "Custom range":
                        // The full date and time are converted to UTC together, so the date and
                        // time always refer to the same day.
                        dtStartDateValue = Convert.ToDateTime(strStartDateValue).ToUniversalTime();
                        strDateTimeRange = dtStartDateValue.ToString("yyyy-MM-dd");
                        // Yields the form yyyy-MM-ddTHH:mm:ss.000Z, the UTC text that the
                        // @SystemTime comparison in the custom template works on.
                        strDateTimeRange = strDateTimeRange + "T" + dtStartDateValue.ToString("HH:mm:ss") + ".000Z";
                        dtEndDateValue = Convert.ToDateTime(strEndDateValue).ToUniversalTime();
                        strTimeRange = dtEndDateValue.ToString("yyyy-MM-dd");
                        // The end stamp ends in .999Z so that events anywhere in the final second
                        // still satisfy the inclusive upper bound.
                        strTimeRange = strTimeRange + "T" + dtEndDateValue.ToString("HH:mm:ss") + ".999Z";
                        break;
                }
                // For IDs 4624 and 4625 this returns "EventID=4624 or EventID=4625", which the
                // templates wrap in parentheses so the ORs group before the following "and".
                strEventIdQuery = await BuildEventIdFilterAsync(lstInputEventId);
                strEventIdFinalRange = strEventIdQuery;
                switch (strDateRange)
                {
                    case "Last hour":
                    case "Last 12 hours":
                    case "Last 24 hours":
                    case "Last 7 days":
                    case "Last 30 days":
                        // The comparison operators are written as &lt; and &gt; because the XPath
                        // sits inside XML text; the window value is the millisecond count from the
                        // first switch, e.g. 3600000 for "Last hour".
                        XMLQuery = string.Format("<QueryList><Query Id=\"0\" Path=\"Security\"><Select Path=\"{0}\">*[System[({1}) and TimeCreated[timediff(@SystemTime) &lt;= {2}]]]</Select></Query></QueryList>", InputPath, strEventIdFinalRange, Convert.ToString(dTotalMiliSecondsTimePeriod));
                        break;
                    case "Custom range":
                        XMLQuery = string.Format("<QueryList><Query Id=\"0\" Path=\"Security\"><Select Path=\"{0}\">*[System[({1}) and TimeCreated[@SystemTime&gt;='{2}' and @SystemTime&lt;='{3}']]]</Select></Query></QueryList>", InputPath, strEventIdFinalRange, strDateTimeRange, strTimeRange);
                        break;
                    case "All available dates":
                        // No time condition: only the EventID clause restricts the selection.
                        XMLQuery = string.Format("<QueryList><Query Id=\"0\" Path=\"Security\"><Select Path=\"{0}\">*[System[({1})]]</Select></Query></QueryList>", InputPath, strEventIdFinalRange);
                        break;
                }

            }
            catch (Exception e)
            {
                // After logging, execution continues to the return, which hands back whatever
                // XMLQuery held, empty if the failure came before a template was filled.
                _writeLog.WriteToLog(this._moduleName, string.Format("{0}{1}", _className, "  SecurityEventLogQueryAsync"), e.Message);
            }
            return await Task.FromResult(XMLQuery);
        }
        /// <summary>
        /// Joins the IDs with " or ", adding the separator after every element except the last, so
        /// one ID gives "EventID=4624" and an empty list gives an empty string. Entries are
        /// inserted as given, without parsing.
        /// </summary>
        private async Task<string> BuildEventIdFilterAsync(List<string> lstEventId)
        {
            string strEventId = string.Empty;
            for (int i = 0; i < lstEventId.Count; i++)
            {
                if (i == lstEventId.Count - 1)
                {
                    strEventId = strEventId + "EventID=" + lstEventId[i].ToString();
                }
                else
                {
                    strEventId = strEventId + "EventID=" + lstEventId[i] + " or ";
                }
            }

            return await Task.FromResult(strEventId);
        }
    }
}
