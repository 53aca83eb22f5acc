using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics.Eventing.Reader;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security.Principal;
using System.Threading.Tasks;
using System.Xml.Linq;

[assembly: InternalsVisibleTo("EventLogCollector.Tests")]

namespace EventLogCollector
{
    /// <summary>
    /// Buffer bridge 3: turns each read event into a row of the General table and, for the audited
    /// event IDs, a row of the ADEvents table (columns in the order DatabaseOperations creates them),
    /// and bulk-copies both.
    /// </summary>
    public class EventsDataParallelism
    {
        /// <summary>
        /// Each instance has its own log writer, database helper and description lookup; only the
        /// two column lists are static.
        /// </summary>
        private IWriteLog _appLogs = new WriteLog();
        private DatabaseOperations _dbOperations = new DatabaseOperations();
        private AccessDescription _accessDescription = new AccessDescription();
        /// <summary>
        /// Passed to the log writer as module and method context for every caught exception.
        /// </summary>
        public string _moduleName = "EventLogCollector", _className = "EventsDataParallelism";
        /// <summary>
        /// GetEventRows adds the General row by position, so its ten values must stay in this
        /// order.
        /// </summary>
        private static readonly string[] GeneralColumns = { "Host Name", "Domain Name", "Event Record ID", "Event ID", "Report Generated Date", "Change made on", "Computer", "Category", "Provider Name", "Description" };
        /// <summary>
        /// Fill writes these columns by name. A name passed to Fill that is missing here makes the
        /// DataRow indexer throw ArgumentException, and any column a model does not set stays
        /// DBNull.
        /// </summary>
        private static readonly string[] ADEventsColumns = { "Event Record ID", "Change made by", "Workstation Name", "Logon Type", "Change Type", "Change TypeSearch", "Session Name", "Object Name", "Object Type", "Object Path",
            "Subject User Sid", "Subject User Name", "Subject Domain Name", "Target Sid", "Target User Sid", "Target User Name", "Domain Name", "Client Address", "Property Name", "Old Value", "New Value", "Process ID", "Access List", "Access Mask" };

        /// <summary>
        /// Handles one event end to end and never rethrows, so a failure surfaces only as a log
        /// entry.
        /// </summary>
        internal async Task DataParallelismEvents(EventDetailInfo info)
        {
            try
            {
                EventRecord evt = info.EvtDetail;
                string eventId = evt.Id.ToString();
                // RecordId is a nullable long. Convert.ToInt32 gives 0 for null and throws
                // OverflowException above int.MaxValue, which the catch below logs. The
                // description falls back to the event-ID lookup only when FormatDescription
                // returns null, not when it returns an empty string.
                SystemModel system = new SystemModel
                {
                    HostName = info.taskInfo.HostName, DomainName = info.taskInfo.DomainName, EventId = eventId, EventRecordID = Convert.ToInt32(evt.RecordId),
                    ReportGeneratedDate = DateTime.Now.ToString(), ChangeMadeOn = Convert.ToString(evt.TimeCreated), Computer = evt.MachineName,
                    Category = evt.TaskDisplayName, ProviderName = evt.ProviderName, Description = evt.FormatDescription() ?? _accessDescription.GetEventIdDescription(eventId)
                };
                // The event's named data fields (TargetUserName, ObjectDN, ...) as they stand in its XML.
                Dictionary<string, string> eventData = XElement.Parse(evt.ToXml()).Descendants().Where(e => e.Name.LocalName == "Data" && e.Attribute("Name") != null)
                    .ToDictionary(e => e.Attribute("Name").Value, e => e.Value);
                // The XML parse above throws on malformed XML or on a Name attribute that appears
                // twice (ToDictionary), and both land in the catch. The model is built first
                // because GetEventRows switches on its runtime type.
                DataTable[] tables = GetEventRows(system, await GetEventModelAsync(system, eventData));
                using (SqlConnection sqlConn = new SqlConnection(info.SQLConnectionString))
                {
                    await _dbOperations.BulkCopy_InsertAsync(sqlConn, info.tblGeneral, tables[0]);
                    // An event ID without a model leaves ADEvents with columns but no row, so no
                    // second copy is made. By this point the General row has been copied either
                    // way.
                    if (tables[1].Rows.Count > 0)
                        await _dbOperations.BulkCopy_InsertAsync(sqlConn, info.tblADEvents, tables[1]);
                }
            }
            catch (Exception ex)
            {
                // Only the exception message is logged, not the stack trace or the event's record
                // ID.
                _appLogs.WriteToLog(_moduleName, _className + "  DataParallelismEvents", ex.Message, 0, "");
            }
        }

        /// <summary>
        /// Fills the model of the event ID from the event's data fields; null for an event ID with no model.
        /// </summary>
        internal async Task<object> GetEventModelAsync(SystemModel system, Dictionary<string, string> data)
        {
            // A missing data field reads as an empty string, never null, so every model string
            // taken directly from V is non-null and GetObjectName never receives null.
            string V(string name) => data.TryGetValue(name, out string value) ? value : string.Empty;
            // Resolves the Subject fields; only the 4624 case resolves the Target fields instead.
            // Each call does its own SID lookup, with no caching here.
            Task<string> ChangeMadeBy() => GetChangeMadeByAsync(V("SubjectUserSid"), V("SubjectDomainName"), V("SubjectUserName"), system.HostName);
            int id = system.EventRecordID;
            switch (system.EventId)
            {
                case "4624":
                    return new LogOnModel { EventRecordID = id, LogonType = V("LogonType"), TargetUserSid = V("TargetUserSid"), TargetUserName = V("TargetUserName"), TargetDomainName = V("TargetDomainName"),
                        SubjectUserSid = V("SubjectUserSid"), SubjectUserName = V("SubjectUserName"), SubjectDomainName = V("SubjectDomainName"), WorkstationName = V("WorkstationName"),
                        ProcessID = V("ProcessId"), IpAddress = V("IpAddress"), ChangeMadeBy = await GetChangeMadeByAsync(V("TargetUserSid"), V("TargetDomainName"), V("TargetUserName"), system.HostName) };
                case "4634":
                    return new LogoffModel { EventRecordID = id, LogonType = V("LogonType"), TargetUserSid = V("TargetUserSid"), TargetUserName = V("TargetUserName"), TargetDomainName = V("TargetDomainName") };
                case "4724":
                    return new ResetPwModel { EventRecordID = id, TargetSid = V("TargetSid"), TargetUserName = V("TargetUserName"), TargetDomainName = V("TargetDomainName"),
                        SubjectUserSid = V("SubjectUserSid"), SubjectUserName = V("SubjectUserName"), SubjectDomainName = V("SubjectDomainName"), ChangeMadeBy = await ChangeMadeBy() };
                case "4778":
                case "4779":
                    // 4778 and 4779 share one model and differ only in ChangeType. Their acting
                    // account is built from the event's own AccountDomain and AccountName, without
                    // a SID lookup.
                    return new SessionModel { EventRecordID = id, AccountName = V("AccountName"), AccountDomain = V("AccountDomain"), SessionName = V("SessionName"), ClientAddress = V("ClientAddress"),
                        ClientName = V("ClientName"), ChangeMadeBy = V("AccountDomain") + "\\" + V("AccountName"), ChangeType = system.EventId == "4778" ? "Session Reconnected" : "Session Disconnected" };
                case "5137":
                case "5141":
                    return new ObjectChangeModel { EventRecordID = id, SubjectUserSid = V("SubjectUserSid"), SubjectUserName = V("SubjectUserName"), SubjectDomainName = V("SubjectDomainName"),
                        ChangeMadeBy = await ChangeMadeBy(), DSType = V("DSType"), ObjectDN = V("ObjectDN"), ObjectName = GetObjectName(V("ObjectDN")), ObjectClass = V("ObjectClass") };
                case "5136":
                    // %%14674 is "Value Added", %%14675 "Value Deleted".
                    bool added = V("OperationType") == "%%14674";
                    // Only an OperationType of %%14674 puts the value into NewValue. Any other
                    // value, including an empty one from a missing field, counts as deleted and
                    // fills OldValue.
                    return new ObjectModifyModel { EventRecordID = id, SubjectUserSid = V("SubjectUserSid"), SubjectUserName = V("SubjectUserName"), SubjectDomainName = V("SubjectDomainName"),
                        ChangeMadeBy = await ChangeMadeBy(), DSType = V("DSType"), ObjectDN = V("ObjectDN"), ObjectClass = V("ObjectClass"), ObjectName = GetObjectName(V("ObjectDN")),
                        AttributeLDAPDisplayName = V("AttributeLDAPDisplayName"), AttributeValue = V("AttributeValue"), OperationType = V("OperationType"),
                        NewValue = added ? V("AttributeValue") : string.Empty, OldValue = added ? string.Empty : V("AttributeValue"),
                        ChangeTypeSearch = ChangeAuditingTypeEnum.Modified, ChangeType = added ? "Modified (Value Added)" : "Modified (Value Deleted)" };
                case "5139":
                    return new ObjectMovedModel { EventRecordID = id, SubjectUserSid = V("SubjectUserSid"), SubjectUserName = V("SubjectUserName"), SubjectDomainName = V("SubjectDomainName"),
                        ChangeMadeBy = await ChangeMadeBy(), DSType = V("DSType"), ObjectClass = V("ObjectClass"), OldObjectDN = V("OldObjectDN"), NewObjectDN = V("NewObjectDN"),
                        ObjectName = GetObjectName(V("NewObjectDN")), ChangeType = "Moved" };
                case "4662":
                    string adAccess = V("AccessList");
                    // GetAccessName can replace adAccess through ref, and the change type is then
                    // derived from the list as it stands after that call.
                    new GetAccessForAD().GetAccessName(V("AccessMask"), ref adAccess);
                    return new OperationObjModel { EventRecordID = id, SubjectUserSid = V("SubjectUserSid"), SubjectUserName = V("SubjectUserName"), SubjectDomainName = V("SubjectDomainName"),
                        ChangeMadeBy = await ChangeMadeBy(), ObjectType = V("ObjectType"), ObjectName = V("ObjectName"), OperationType = V("OperationType"), AccessList = adAccess,
                        AccessMask = V("AccessMask"), ChangeType = _accessDescription.DetermineChangeType(adAccess) };
                case "4663":
                case "4670":
                case "5140":
                case "5142":
                case "5143":
                case "5144":
                    // Share events are 5140, 5142, 5143 and 5144. For them the object is the
                    // share's local path, and the change type depends only on the event ID. 4663
                    // and 4670 use the event's object fields and the access name instead.
                    bool share = system.EventId.StartsWith("514");
                    // Splitting with a null separator splits on whitespace, and only the first
                    // token is kept: an AccessList of "A B" yields "A". An empty or missing list
                    // makes FirstOrDefault give null, and that null is passed on as is.
                    string access = _accessDescription.GetObjectAccessName(V("AccessList").Split((char[])null, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault());
                    return new OperationObjModel { EventRecordID = id, SubjectUserSid = V("SubjectUserSid"), SubjectUserName = V("SubjectUserName"), SubjectDomainName = V("SubjectDomainName"),
                        ChangeMadeBy = await ChangeMadeBy(), ObjectType = share ? "Share" : V("ObjectType"), ObjectName = share ? V("ShareLocalPath") : V("ObjectName"),
                        AccessList = access, AccessMask = V("AccessMask"),
                        ChangeType = share ? _accessDescription.DetermineChangeTypeNetworkShare(system.EventId) : _accessDescription.DetermineChangeType(access) };
            }
            // Any other event ID gets no model, so it produces only a General row.
            return null;
        }

        /// <summary>
        /// One General row from the system model, and one ADEvents row from the event's model (none without a model).
        /// </summary>
        internal DataTable[] GetEventRows(SystemModel system, object model)
        {
            // Two fresh tables are built per event, and the caller reads them by index: 0 is
            // General, 1 is ADEvents.
            DataTable general = NewTable(GeneralColumns), adEvents = NewTable(ADEventsColumns);
            general.Rows.Add(system.HostName, system.DomainName, system.EventRecordID, system.EventId, system.ReportGeneratedDate, system.ChangeMadeOn, system.Computer, system.Category, system.ProviderName, system.Description);
            // The ADEvents row is built detached and added only after a model type matched, so the
            // table stays empty for a null or unmatched model.
            DataRow row = adEvents.NewRow();
            row["Event Record ID"] = system.EventRecordID;
            switch (model)
            {
                case LogOnModel m:
                    Fill(row, "Change made by", m.ChangeMadeBy, "Workstation Name", m.WorkstationName, "Logon Type", m.LogonType, "Change Type", "Logon", "Subject User Sid", m.SubjectUserSid, "Subject User Name", m.SubjectUserName,
                        "Subject Domain Name", m.SubjectDomainName, "Target User Sid", m.TargetUserSid, "Target User Name", m.TargetUserName, "Domain Name", m.TargetDomainName, "Client Address", m.IpAddress, "Process ID", m.ProcessID);
                    break;
                case LogoffModel m:
                    Fill(row, "Change made by", m.TargetDomainName + "\\" + m.TargetUserName, "Logon Type", m.LogonType, "Change Type", "Logoff", "Target User Sid", m.TargetUserSid, "Target User Name", m.TargetUserName, "Domain Name", m.TargetDomainName);
                    break;
                case ResetPwModel m:
                    Fill(row, "Change made by", m.ChangeMadeBy, "Change Type", "Password Reset", "Subject User Sid", m.SubjectUserSid, "Subject User Name", m.SubjectUserName, "Subject Domain Name", m.SubjectDomainName,
                        "Target Sid", m.TargetSid, "Target User Name", m.TargetUserName, "Domain Name", m.TargetDomainName);
                    break;
                case SessionModel m:
                    Fill(row, "Change made by", m.ChangeMadeBy, "Workstation Name", m.ClientName, "Change Type", m.ChangeType, "Session Name", m.SessionName, "Target User Name", m.AccountName, "Domain Name", m.AccountDomain, "Client Address", m.ClientAddress);
                    break;
                case ObjectChangeModel m:
                    // 5137 counts as Added and any other ObjectChangeModel (5141) as Deleted. The
                    // enum name goes into both Change Type and Change TypeSearch.
                    string changeType = (system.EventId == "5137" ? ChangeAuditingTypeEnum.Added : ChangeAuditingTypeEnum.Deleted).ToString();
                    Fill(row, "Change made by", m.ChangeMadeBy, "Change Type", changeType, "Change TypeSearch", changeType, "Object Name", m.ObjectName, "Object Type", m.ObjectClass, "Object Path", m.ObjectDN,
                        "Subject User Sid", m.SubjectUserSid, "Subject User Name", m.SubjectUserName, "Subject Domain Name", m.SubjectDomainName);
                    break;
                case ObjectModifyModel m:
                    Fill(row, "Change made by", m.ChangeMadeBy, "Change Type", m.ChangeType, "Change TypeSearch", m.ChangeTypeSearch.ToString(), "Object Name", m.ObjectName, "Object Type", m.ObjectClass, "Object Path", m.ObjectDN,
                        "Subject User Sid", m.SubjectUserSid, "Subject User Name", m.SubjectUserName, "Subject Domain Name", m.SubjectDomainName, "Property Name", m.AttributeLDAPDisplayName, "Old Value", m.OldValue, "New Value", m.NewValue);
                    break;
                case ObjectMovedModel m:
                    // A move puts the former and current DN into Old Value and New Value, and
                    // Object Path is the new DN.
                    Fill(row, "Change made by", m.ChangeMadeBy, "Change Type", m.ChangeType, "Change TypeSearch", ChangeAuditingTypeEnum.Modified.ToString(), "Object Name", m.ObjectName, "Object Type", m.ObjectClass, "Object Path", m.NewObjectDN,
                        "Subject User Sid", m.SubjectUserSid, "Subject User Name", m.SubjectUserName, "Subject Domain Name", m.SubjectDomainName, "Old Value", m.OldObjectDN, "New Value", m.NewObjectDN);
                    break;
                case OperationObjModel m:
                    // Object Path is computed here from the event ID, host and object name; it is
                    // not stored on the model.
                    Fill(row, "Change made by", m.ChangeMadeBy, "Change Type", m.ChangeType, "Object Name", m.ObjectName, "Object Type", m.ObjectType, "Object Path", new GetEventLogproperties().GetFilePath(system.EventId, system.HostName, m.ObjectName),
                        "Subject User Sid", m.SubjectUserSid, "Subject User Name", m.SubjectUserName, "Subject Domain Name", m.SubjectDomainName, "Access List", m.AccessList, "Access Mask", m.AccessMask);
                    break;
                default:
                    // A null or unmatched model returns before the detached row is added.
                    return new[] { general, adEvents };
            }
            adEvents.Rows.Add(row);
            return new[] { general, adEvents };
        }

        /// <summary>
        /// The account that made the change: the SID's account name on the host, else DOMAIN\user from the event.
        /// </summary>
        private async Task<string> GetChangeMadeByAsync(string sid, string domainName, string userName, string hostName)
        {
            try
            {
                // new SecurityIdentifier throws on an empty or malformed SID string, such as the
                // empty string V gives for a missing field. That exception, like any lookup
                // failure, lands in the empty catch and falls through to the fallback.
                List<AccInfo> accounts = await new GetSidInfo().GetAccountNameFromSecurityIdentifier(new SecurityIdentifier(sid), hostName);
                if (accounts.Count > 0 && !accounts[0].accountName.StartsWith("Account Unknown"))
                    return accounts[0].accountName;
            }
            catch (Exception)
            {
            }
            // Example: domain DOM and user alice give DOM\alice. A blank domain gives alice alone,
            // and a blank domain and user give an empty string.
            return string.IsNullOrWhiteSpace(domainName) ? userName : domainName + "\\" + userName;
        }

        /// <summary>
        /// Takes the first comma-separated part of the DN and returns what follows its first '=':
        /// CN=Alice,OU=Staff,DC=example,DC=com gives Alice. A part without '=' comes back whole,
        /// because IndexOf gives -1 and Substring(0) keeps everything.
        /// </summary>
        private static string GetObjectName(string objectDN)
        {
            string rdn = objectDN.Split(',')[0];
            return rdn.Substring(rdn.IndexOf('=') + 1);
        }

        private static DataTable NewTable(string[] columns)
        {
            DataTable table = new DataTable();
            foreach (string column in columns)
                table.Columns.Add(column, column == "Event Record ID" ? typeof(int) : typeof(string));
            return table;
        }

        private static void Fill(DataRow row, params string[] columnValues)
        {
            // columnValues alternates column name and value, and a null value is stored as DBNull.
            for (int i = 0; i < columnValues.Length; i += 2)
                row[columnValues[i]] = (object)columnValues[i + 1] ?? DBNull.Value;
        }
    }
}
