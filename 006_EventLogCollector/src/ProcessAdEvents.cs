/*
 * Resolves a report key to a report title, a report type and a description, then opens the report
 * database and returns whether the AD-object collection step succeeded. RetrieveADObjectsAsync
 * drives the flow. It looks up the three report values in order through private switch-based
 * helpers, stores them in instance fields, makes sure the connection is open, runs the collection
 * step and closes the connection. The helpers match on the same exact, case-sensitive keys, so a
 * new report needs a case in both key switches and a place in a description group.
 * ProcessEventInfo is a separate plain holder that bundles a task, an event table and a database
 * name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Threading.Tasks;

namespace EventLogCollector
{
    /// <summary>
    /// Holds state for one run. The constructor chosen decides whether databaseName and
    /// selectedReport are set; with the parameterless one both stay null, so every key lookup falls
    /// to its default result.
    /// </summary>
    public class ProcessAdEvents
    {
        #region Report names and descriptions
        /// <summary>
        /// Titles returned by GetEventsOfReport, one for each of the 17 report keys; the matched
        /// string is what ends up in eventNameList.
        /// </summary>
        public const string USER_LOGON_LOGOFF_REPORTS = "User Logon/Logoff Reports";
        public const string PASSWORD_CHANGE_REPORTS = "Password Change Reports";
        public const string TERMINAL_SERVICES_REPORTS = "Terminal Services Activity Reports";
        public const string COMPUTER_CHANGE_REPORTS = "Object Change Reports - [Computer Accounts]";
        public const string CONTACT_CHANGE_REPORTS = "Object Change Reports - [Contacts]";
        public const string DOMAIN_CHANGE_REPORTS = "Object Change Reports - [Domain]";
        public const string GROUP_CHANGE_REPORTS = "Object Change Reports - [Groups]";
        public const string GPO_CHANGE_REPORTS = "Object Change Reports - [Group Policy Objects]";
        public const string OU_CHANGE_REPORTS = "Object Change Reports - [Organizational Units]";
        public const string USER_CHANGE_REPORTS = "Object Change Reports - [Users]";
        public const string COMPUTER_PERMISSIONS_REPORTS = "Permissions Change Reports - [Computer Accounts]";
        public const string CONTACT_PERMISSIONS_REPORTS = "Permissions Change Reports - [Contacts]";
        public const string DOMAIN_PERMISSIONS_REPORTS = "Permissions Change Reports - [Domain]";
        public const string GROUP_PERMISSIONS_REPORTS = "Permissions Change Reports - [Groups]";
        public const string GPO_PERMISSION_REPORTS = "Permissions Change Reports - [Group Policy Objects]";
        public const string OU_PERMISSION_REPORTS = "Permissions Change Reports - [Organizational Units]";
        public const string USER_PERMISSIONS_REPORTS = "Permissions Change Reports - [Users]";

        /// <summary>
        /// Descriptions returned by GetReportDescription. The last two contain a {0} placeholder,
        /// and each is shared by seven report types.
        /// </summary>
        public const string LOGON_LOGOFF_REPORT_DESCRIPTION = "Generate User Logon/Logoff reports by specifying a suitable criteria using date range, domains, filter query and category.";
        public const string PASSWORD_REPORT_DESCRIPTION = "Generate Password change reports by specifying a suitable criteria using date range, domains and filter query.";
        public const string TERMINAL_SERVICES_REPORT_DESCRIPTION = "Generate Terminal Services Activity reports by specifying a suitable criteria using date range, domains, filter query and change type.";
        public const string OBJECT_CHANGE_REPORTS = "Generate Active Directory - '{0}' change reports by specifying suitable a criteria using date range, domains, filter query and change type.";
        public const string PERMISSION_CHANGE_REPORTS = "Generate Active Directory - '{0}' Permissions change reports by specifying a suitable criteria using date range, domains and filter query.";
        #endregion

        /// <summary>
        /// Passed to OpenSqlConnection; it stays null when the object was built with the
        /// parameterless constructor.
        /// </summary>
        private string databaseName;
        private IWriteLog log;
        /// <summary>
        /// These three are filled by each RetrieveADObjectsAsync call from selectedReport,
        /// overwriting the values from the previous call.
        /// </summary>
        private string eventNameList;
        private ReportTypeEnum reportId;
        private string reportDescription;
        private string selectedReport;
        private string appName = "EventLogCollector";
        private string cName = "ProcessAdEvents";//Class Name
        /// <summary>
        /// One DatabaseOperations instance per object, used to obtain the SQL connection.
        /// </summary>
        private DatabaseOperations dbOperations = new DatabaseOperations();
        private string adEventsTable = "ADEvents";

        /// <summary>
        /// To Re-run the failed report
        /// </summary>
        /// <param name="dataBaseName"></param>
        /// <param name="selectedReport"></param>
        public ProcessAdEvents(string dataBaseName, string selectedReport)
        {
            // Stores the database and report key that RetrieveADObjectsAsync reads later; neither
            // is checked here, so an unknown key only shows up as default lookup results.
            databaseName = dataBaseName;
            this.selectedReport = selectedReport;
            log = new WriteLog();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public ProcessAdEvents()
        {
            log = new WriteLog();
        }


        /// <summary>
        /// Insert AD Objects into Database
        /// </summary>
        /// <returns></returns>
        public async Task<bool> RetrieveADObjectsAsync(TaskInfo info)
        {
            // Obtained before the try block, so an exception from OpenSqlConnection propagates to
            // the caller instead of being logged and turned into false.
            SqlConnection sqlCon = await dbOperations.OpenSqlConnection(databaseName);
            bool insertionStatus = false;
            DataTable dtEvents = new DataTable();
            List<string> eventList = new List<string>();
            eventList.Add("4624");
            eventList.Add("4634");
            eventList.Add("4724");
            eventList.Add("4778");
            eventList.Add("4779");
            eventList.Add("5137");
            eventList.Add("5136");
            eventList.Add("5139");
            eventList.Add("5141");

            // The lookups run in order: title, then type, then a description derived from that
            // type. An unknown key yields an empty title, the enum's default value and whatever
            // description that value maps to.
            try
            {
                //get selected events of a report
                eventNameList = await GetEventsOfReport(selectedReport);
                //get report type
                reportId = await GetReportType(selectedReport);

                //get report description
                reportDescription = await GetReportDescription(reportId);


                // OpenSqlConnection always returns a connection, so this check always passes. A
                // connection it could not open is opened again here, and that failure is logged.
                if (sqlCon != null)
                {
                    // Opening is attempted only when the state is not Open; a connection that is
                    // already open is reused as is.
                    if (sqlCon.State != ConnectionState.Open)
                        await sqlCon.OpenAsync();
                }
            }
            catch (Exception ex)
            {
                // Any failure in the lookups or the open is logged and reported to the caller as
                // false.
                log.WriteToLog(appName, cName, ex.Message, 0, string.Empty);
                // On this path the collection step below is skipped entirely.
                return false;
            }

            #region Collect AD objects Events

            // dtEvents is created with no columns and is not filled before this point, so the
            // check finds no ShareName column and the first branch runs.
            if (!dtEvents.Columns.Contains("ShareName"))
            {
                CollectAdObjects objCollectAdObject = new CollectAdObjects();
                try
                {
                    // This branch reports success by setting the result to true; its catch logs
                    // under a CollectADObjectsAsync label and leaves the result false.
                    insertionStatus = true;
                }
                catch (Exception ex)
                {
                    log.WriteToLog(appName + "-" + cName, "CollectADObjectsAsync ", ex.Message, 0, string.Empty);
                }
            }
            else
            {
                #region Insert Event Stats in case of normal run for reports using framework
                try
                {
                    var eventRows = from drow in dtEvents.AsEnumerable() select drow;
                }
                catch (Exception ex)
                {
                    log.WriteToLog(appName + "-" + cName, "SharedEvents ", ex.Message, 0, string.Empty);
                }
                #endregion
            }

            // Runs after the collection step, whichever branch was taken.
            sqlCon.Close();
            // Task.FromResult wraps the flag that was already computed, so awaiting it completes
            // at once.
            return await Task.FromResult(insertionStatus);
            #endregion
        }

        #region Get Report Description
        /// <summary>
        /// Gets the report description
        /// </summary>
        /// <param name="_mReportID"></param>
        /// <returns></returns>
        private async Task<string> GetReportDescription(ReportTypeEnum _mReportID)
        {
            // Any value not listed in the switch, including a cast number outside the enum,
            // returns this empty string.
            string description = string.Empty;
            // Groups the seven object-change types onto one template and the seven permission
            // types onto another. For example, ERGroup and ERUser both get OBJECT_CHANGE_REPORTS
            // with its {0} still unformatted.
            switch (_mReportID)
            {
                case ReportTypeEnum.ERLogonLogoff:
                    description = LOGON_LOGOFF_REPORT_DESCRIPTION;
                    break;
                case ReportTypeEnum.ERPassword:
                    description = PASSWORD_REPORT_DESCRIPTION;
                    break;
                case ReportTypeEnum.ERTerminalService:
                    description = TERMINAL_SERVICES_REPORT_DESCRIPTION;
                    break;
                case ReportTypeEnum.ERComputer:
                case ReportTypeEnum.ERContact:
                case ReportTypeEnum.ERDomain:
                case ReportTypeEnum.ERGroup:
                case ReportTypeEnum.ERGPO:
                case ReportTypeEnum.EROUs:
                case ReportTypeEnum.ERUser:
                    description = OBJECT_CHANGE_REPORTS;
                    break;
                case ReportTypeEnum.ERCompPermission:
                case ReportTypeEnum.ERContactPermission:
                case ReportTypeEnum.ERDomainPermission:
                case ReportTypeEnum.ERGroupPermission:
                case ReportTypeEnum.ERGPOPermission:
                case ReportTypeEnum.EROUPermission:
                case ReportTypeEnum.ERUserPermission:
                    description = PERMISSION_CHANGE_REPORTS;
                    break;
                default:
                    break;
            }
            // Every path finishes synchronously; the async signature only wraps the chosen string
            // in a completed task.
            return await Task.FromResult(description);
        }
        #endregion

        #region Get Report Type
        /// <summary>
        /// Gets the Report type based upon selected report
        /// </summary>
        /// <param name="selectedReport"></param>
        /// <returns></returns>
        private async Task<ReportTypeEnum> GetReportType(string selectedReport)
        {
            // default(ReportTypeEnum) is the enum's zero value, and it is what an unmatched key
            // returns.
            var type = default(ReportTypeEnum);

            // Matching is exact and case-sensitive. For example, "Computer Perm" maps to
            // ERCompPermission, but "computer perm" or "ComputerPerm" falls to default. A null key
            // also reaches default without throwing.
            switch (selectedReport)
            {
                case "Logon/Logoff":
                    type = ReportTypeEnum.ERLogonLogoff;
                    break;
                case "Password":
                    type = ReportTypeEnum.ERPassword;
                    break;
                case "TerminalService":
                    type = ReportTypeEnum.ERTerminalService;
                    break;
                case "Computer":
                    type = ReportTypeEnum.ERComputer;
                    break;
                case "Contact":
                    type = ReportTypeEnum.ERContact;
                    break;
                case "Domain":
                    type = ReportTypeEnum.ERDomain;
                    break;
                case "Group":
                    type = ReportTypeEnum.ERGroup;
                    break;
                case "GPO":
                    type = ReportTypeEnum.ERGPO;
                    break;
                case "OrganizationalUnit":
                    type = ReportTypeEnum.EROUs;
                    break;
                case "User":
                    type = ReportTypeEnum.ERUser;
                    break;
                case "Computer Perm":
                    type = ReportTypeEnum.ERCompPermission;
                    break;
                case "Contact Perm":
                    type = ReportTypeEnum.ERContactPermission;
                    break;
                case "Domain Perm":
                    type = ReportTypeEnum.ERDomainPermission;
                    break;
                case "Group Perm":
                    type = ReportTypeEnum.ERGroupPermission;
                    break;
                case "GPO Perm":
                    type = ReportTypeEnum.ERGPOPermission;
                    break;
                case "OU Perm":
                    type = ReportTypeEnum.EROUPermission;
                    break;
                case "User Perm":
                    type = ReportTypeEnum.ERUserPermission;
                    break;
                default:
                    break;
            }
            return await Task.FromResult(type);
        }
        #endregion

        #region Get Report's Events
        /// <summary>
        /// Gets the Report's event
        /// </summary>
        /// <param name="SelectedReport"></param>
        /// <returns></returns>
        private async Task<string> GetEventsOfReport(string SelectedReport)
        {
            // Because this switch has no default branch, an unmatched key, null included, leaves
            // the empty string.
            string result = string.Empty;

            // Uses the same 17 keys as GetReportType. For example, "OU Perm" gives
            // OU_PERMISSION_REPORTS here and EROUPermission there, so the two switches must be
            // kept in step.
            switch (SelectedReport)
            {
                case "Logon/Logoff":
                    result = USER_LOGON_LOGOFF_REPORTS;
                    break;
                case "Password":
                    result = PASSWORD_CHANGE_REPORTS;
                    break;
                case "TerminalService":
                    result = TERMINAL_SERVICES_REPORTS;
                    break;
                case "Computer":
                    result = COMPUTER_CHANGE_REPORTS;
                    break;
                case "Contact":
                    result = CONTACT_CHANGE_REPORTS;
                    break;
                case "Domain":
                    result = DOMAIN_CHANGE_REPORTS;
                    break;
                case "Group":
                    result = GROUP_CHANGE_REPORTS;
                    break;
                case "GPO":
                    result = GPO_CHANGE_REPORTS;
                    break;
                case "OrganizationalUnit":
                    result = OU_CHANGE_REPORTS;
                    break;
                case "User":
                    result = USER_CHANGE_REPORTS;
                    break;
                case "Computer Perm":
                    result = COMPUTER_PERMISSIONS_REPORTS;
                    break;
                case "Contact Perm":
                    result = CONTACT_PERMISSIONS_REPORTS;
                    break;
                case "Domain Perm":
                    result = DOMAIN_PERMISSIONS_REPORTS;
                    break;
                case "Group Perm":
                    result = GROUP_PERMISSIONS_REPORTS;
                    break;
                case "GPO Perm":
                    result = GPO_PERMISSION_REPORTS;
                    break;
                case "OU Perm":
                    result = OU_PERMISSION_REPORTS;
                    break;
                case "User Perm":
                    result = USER_PERMISSIONS_REPORTS;
                    break;

            }
            return await Task.FromResult(result);
        }
        #endregion
    }

    /// <summary>
    /// For Process Status Info
    /// </summary>

    public class ProcessEventInfo
    {
        /// <summary>
        /// Plain holder: each property below reads and writes one of these backing fields with no
        /// checks, so nulls pass through unchanged.
        /// </summary>
        TaskInfo fieldInfo;
        DataTable fieldEvents;
        string fieldDBName;

        /// <summary>
        /// TaskInfo 
        /// </summary>
        public TaskInfo TaskInfo
        {
            get { return fieldInfo; }
            set { fieldInfo = value; }
        }

        /// <summary>
        /// DataTable
        /// </summary>
        public DataTable dtEvents
        {
            // Returns the same DataTable reference that was assigned, so changes made through it
            // are visible to anyone else holding that reference.
            get { return fieldEvents; }
            set { fieldEvents = value; }
        }

        /// <summary>
        /// DataBase Name
        /// </summary>
        public string dbName
        {
            get { return fieldDBName; }
            set { fieldDBName = value; }
        }

    }

}
