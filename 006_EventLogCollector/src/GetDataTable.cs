/*
 * Defines the column layouts of two empty audit tables: one for Windows server audit events and
 * one for Active Directory change events. Each method builds a new DataTable, adds its named
 * columns in a fixed order and returns it through an already-completed task. Code that fills rows
 * must use these exact column names and types, or index by these positions.
 */
using System;
using System.Data;
using System.Threading.Tasks;

namespace EventLogCollector
{
    /// <summary>
    /// Holds no state, so every call returns a new, independent table that a caller can fill and
    /// keep without affecting later calls.
    /// </summary>
    public class GetDataTable
    {
        /// <summary>
        /// Builds the 24-column server audit layout. Row values set by name must match the spelling
        /// here exactly, for example "ReportGenerated Date" has no space in this table, while the
        /// Active Directory table uses "Report Generated Date".
        /// </summary>
        internal async Task<DataTable> GetWindowsServerAuditData()
        {
            Task<DataTable> taskSeverAduitTable;
            var serverAduitTable = new DataTable();
            serverAduitTable.Columns.Add("Host Name",typeof(string));
            serverAduitTable.Columns.Add("Domain Name", typeof(string));
            serverAduitTable.Columns.Add("Event Id", typeof(string));
            // The only integer column in this table. Assigning a non-numeric string to it on a
            // DataRow throws, while every other column here accepts any string, null or DBNull.
            serverAduitTable.Columns.Add("Event Record ID", typeof(int));
            serverAduitTable.Columns.Add("ReportGenerated Date", typeof(string));
            serverAduitTable.Columns.Add("Change made on", typeof(string));
            serverAduitTable.Columns.Add("Change made by", typeof(string));
            serverAduitTable.Columns.Add("Object Name", typeof(string));
            serverAduitTable.Columns.Add("Local Path", typeof(string));
            serverAduitTable.Columns.Add("Object Type", typeof(string));
            serverAduitTable.Columns.Add("Process Name", typeof(string));
            serverAduitTable.Columns.Add("Access", typeof(string));
            serverAduitTable.Columns.Add("Access Description", typeof(string));
            serverAduitTable.Columns.Add("Property Name", typeof(string));
            serverAduitTable.Columns.Add("Old Value", typeof(string));
            serverAduitTable.Columns.Add("New Value", typeof(string));
            serverAduitTable.Columns.Add("Process ID", typeof(string));
            serverAduitTable.Columns.Add("TargetUserSid", typeof(string));
            serverAduitTable.Columns.Add("Change Type", typeof(string));
            serverAduitTable.Columns.Add("Client Address", typeof(string));
            serverAduitTable.Columns.Add("Category", typeof(string));
            serverAduitTable.Columns.Add("Provider Name", typeof(string));
            serverAduitTable.Columns.Add("Computer", typeof(string));
            serverAduitTable.Columns.Add("Description", typeof(string));
            // Task.FromResult gives a task that has already completed, so the await hands back the
            // table at once and nothing runs on another thread.
            taskSeverAduitTable = Task.FromResult(serverAduitTable);
            return await taskSeverAduitTable;
        }

        /// <summary>
        /// Builds the 31-column Active Directory change layout. It holds both "Change Type" and
        /// "Change TypeSearch", and both "Target Sid" and "Target User Sid". Each pair is separate
        /// and must be filled on its own.
        /// </summary>
        internal async Task<DataTable> GetActiveDirChangesAuditData()
        {
            Task<DataTable> taskActiveDiractiveDirectoryAduitTable;
            var activeDirectoryDataTable = new DataTable();
            activeDirectoryDataTable.Columns.Add("Host Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Event Id", typeof(string));
            // As in the server table, "Event Record ID" is typed int, so a value that cannot
            // convert to an integer is rejected when it is assigned to a row.
            activeDirectoryDataTable.Columns.Add("Event Record ID",typeof(int));
            activeDirectoryDataTable.Columns.Add("Report Generated Date",typeof(string));
            activeDirectoryDataTable.Columns.Add("Change made on", typeof(string));
            activeDirectoryDataTable.Columns.Add("Change made by", typeof(string));
            activeDirectoryDataTable.Columns.Add("Workstation Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Logon Type", typeof(string));
            activeDirectoryDataTable.Columns.Add("Change Type", typeof(string));
            activeDirectoryDataTable.Columns.Add("Change TypeSearch", typeof(string));
            activeDirectoryDataTable.Columns.Add("Session Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Object Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Object Type", typeof(string));
            activeDirectoryDataTable.Columns.Add("Object Path", typeof(string));
            activeDirectoryDataTable.Columns.Add("Subject User Sid", typeof(string));
            activeDirectoryDataTable.Columns.Add("Subject User Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Subject Domain Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Target Sid", typeof(string));
            activeDirectoryDataTable.Columns.Add("Target User Sid", typeof(string));
            activeDirectoryDataTable.Columns.Add("Target User Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Domain Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Client Address", typeof(string));
            activeDirectoryDataTable.Columns.Add("Computer", typeof(string));
            activeDirectoryDataTable.Columns.Add("Property Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Old Value", typeof(string));
            activeDirectoryDataTable.Columns.Add("New Value", typeof(string));
            activeDirectoryDataTable.Columns.Add("Category", typeof(string));
            activeDirectoryDataTable.Columns.Add("Provider Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Process ID", typeof(string));
            activeDirectoryDataTable.Columns.Add("User Principal Name", typeof(string));
            activeDirectoryDataTable.Columns.Add("Description", typeof(string));
            // Returns the table synchronously through a completed task, in the same way as
            // GetWindowsServerAuditData.
            taskActiveDiractiveDirectoryAduitTable = Task.FromResult(activeDirectoryDataTable);
            return await taskActiveDiractiveDirectoryAduitTable;
        }
    }
}
