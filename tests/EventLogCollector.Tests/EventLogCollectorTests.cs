/*
 * Tests the event log collector from end to end: batching event IDs, building Security-log XPath
 * queries, turning event data into a general row and a detail row, and storing rows in SQL Server.
 * Tests that need no database run in memory. Database tests go through WithDatabase, which creates
 * a uniquely named database on the server named by SECURITY_SQL_SERVER, passes its name to the
 * test and drops it afterwards. One test changes a directory object with ldapmodify and then
 * collects the resulting event from the domain controller's Security log. The storing tests rely
 * on GetTableName returning the general table first and the detail table second, which they join
 * on Event Record ID.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Threading.Tasks;
using Xunit;

namespace EventLogCollector.Tests
{
    public class EventLogCollectorTests
    {
        /// <summary>
        /// Builds the System part of an event with a fixed host, domain and record number 42, so
        /// each test varies only the event ID and can check that 42 and DC1 reach the rows.
        /// </summary>
        static SystemModel Sys(string eventId) => new SystemModel { HostName = "DC1", DomainName = "EXAMPLE", EventId = eventId, EventRecordID = 42, ChangeMadeOn = "2024-05-01 10:00:00", Computer = "DC1.example.test", ProviderName = "Microsoft-Windows-Security-Auditing" };

        static readonly string Server = Environment.GetEnvironmentVariable("SECURITY_SQL_SERVER") ?? "127.0.0.1,14330";
        /// <summary>
        /// The string stops at Initial Catalog=, so each use appends a database name: master to
        /// create or drop a database, or the test's own database to read it.
        /// </summary>
        static readonly string Login = "Data Source=" + Server + ";User ID=sa;Password=Security#1;MultipleActiveResultSets=True;Initial Catalog=";

        /// <summary>Runs the test on a new database of its own, which is dropped afterwards.</summary>
        static async Task WithDatabase(Func<string, Task> test)
        {
            // The first eight hex digits of a new GUID make the name unlikely to clash with a
            // database from another run or test on the same server.
            string database = "EventLogCollectorTests" + Guid.NewGuid().ToString("N").Substring(0, 8);
            using (var master = new SqlConnection(Login + "master"))
            {
                master.Open();
                new SqlCommand("CREATE DATABASE [" + database + "]", master).ExecuteNonQuery();
            }
            try
            {
                // The finally block drops the database even when the test throws.
                await test(database);
            }
            finally
            {
                // Pooled connections the test opened stay attached to the database. Clearing the
                // pools closes them, so DROP DATABASE is not refused because the database is in
                // use.
                SqlConnection.ClearAllPools();
                using (var master = new SqlConnection(Login + "master"))
                {
                    master.Open();
                    new SqlCommand("DROP DATABASE [" + database + "]", master).ExecuteNonQuery();
                }
            }
        }

        [Fact]
        public void EventIdsAreQueriedInBatchesOf22()
        {
            // The 47 IDs run from 4600 to 4646. At 22 per batch they split into 22 + 22 + 3, and
            // the second assertion checks that batching keeps every ID once and in order.
            var ids = Enumerable.Range(4600, 47).Select(i => i.ToString()).ToList();
            var batches = ids.BatchEventIds(22).ToList();
            Assert.Equal(new[] { 22, 22, 3 }, batches.Select(b => b.Count));
            Assert.Equal(ids, batches.SelectMany(b => b));
        }

        [Fact]
        public async Task QuerySelectsTheEventIdsOfTheSecurityLogInTheSpan()
        {
            var query = new ConstructEventLogQuery();
            var ids = new List<string> { "4624", "5136" };
            // With All available dates, the filter holds only the ORed event IDs, and the start
            // and end dates are ignored.
            Assert.Equal("<QueryList><Query Id=\"0\" Path=\"Security\"><Select Path=\"Security\">*[System[(EventID=4624 or EventID=5136)]]</Select></Query></QueryList>",
                await query.SecurityEventLogQueryAsync("All available dates", ids, "2024-05-01 00:00:00", "2024-05-02 00:00:00"));
            // The limit is in milliseconds: 30 × 86,400,000 = 2,592,000,000. The less-than sign
            // appears escaped as &lt; inside the XML.
            Assert.Contains("*[System[(EventID=4624 or EventID=5136) and TimeCreated[timediff(@SystemTime) &lt;= 2592000000]]]",
                await query.SecurityEventLogQueryAsync("Last 30 days", ids, "2024-05-01 00:00:00", "2024-05-02 00:00:00"));
            string custom = await query.SecurityEventLogQueryAsync("Custom range", ids, "2024-05-01 12:00:00", "2024-05-03 12:00:00");
            // Local times are converted to UTC, so the hour depends on the machine's zone and is
            // matched loosely. Starting at noon keeps the dates fixed for offsets of less than
            // twelve hours. The end gets .999 so the whole last second is included.
            Assert.Matches(@"TimeCreated\[@SystemTime&gt;='2024-05-01T\d\d:00:00\.000Z' and @SystemTime&lt;='2024-05-03T\d\d:00:00\.999Z'\]", custom);
            // Nine hours ahead of UTC, 01:00 on 2 May is 16:00 on 1 May in UTC: the date turns with the time.
            string zone = Environment.GetEnvironmentVariable("TZ");
            // On Unix-like systems the local zone is read from TZ. ClearCachedData drops the
            // cached zone so the new value takes effect, and the finally block restores both.
            Environment.SetEnvironmentVariable("TZ", "Asia/Tokyo");
            TimeZoneInfo.ClearCachedData();
            try
            {
                Assert.Contains("TimeCreated[@SystemTime&gt;='2024-05-01T16:00:00.000Z' and @SystemTime&lt;='2024-05-01T17:00:00.999Z']",
                    await query.SecurityEventLogQueryAsync("Custom range", ids, "2024-05-02 01:00:00", "2024-05-02 02:00:00"));
            }
            finally
            {
                Environment.SetEnvironmentVariable("TZ", zone);
                TimeZoneInfo.ClearCachedData();
            }
        }

        [Fact]
        public async Task AttributeChangeGivesAGeneralAndAnADEventsRow()
        {
            // The operation type is a coded message string. The test expects it to come out as
            // Modified (Value Deleted), with the coarse Modified in the search column, the
            // attribute's value in Old Value and an empty New Value.
            var data = new Dictionary<string, string> { { "SubjectUserSid", "S-1-5-21-1-2-3-500" }, { "SubjectUserName", "admin" }, { "SubjectDomainName", "EXAMPLE" },
                { "ObjectDN", "CN=John Doe,CN=Users,DC=example,DC=test" }, { "ObjectClass", "user" }, { "AttributeLDAPDisplayName", "description" },
                { "AttributeValue", "old text" }, { "OperationType", "%%14675" } };
            var parallelism = new EventsDataParallelism();
            // GetEventModelAsync builds the typed model from the event data, and GetEventRows
            // spreads it over two tables: index 0 for the general table and index 1 for the detail
            // table.
            DataTable[] rows = parallelism.GetEventRows(Sys("5136"), await parallelism.GetEventModelAsync(Sys("5136"), data));
            // The general row starts with host name, domain, record ID and event ID, all taken
            // from Sys.
            Assert.Equal(new object[] { "DC1", "EXAMPLE", 42, "5136" }, rows[0].Rows[0].ItemArray.Take(4));
            DataRow row = rows[1].Rows.Cast<DataRow>().Single();
            Assert.Equal(42, row["Event Record ID"]);
            // Change made by is the subject's domain and user name joined by a backslash.
            Assert.Equal("EXAMPLE\\admin", row["Change made by"]);
            Assert.Equal("Modified (Value Deleted)", row["Change Type"]);
            Assert.Equal("Modified", row["Change TypeSearch"]);
            // Object Name is the value of the first CN in ObjectDN.
            Assert.Equal("John Doe", row["Object Name"]);
            Assert.Equal("description", row["Property Name"]);
            Assert.Equal("old text", row["Old Value"]);
            Assert.Equal("", row["New Value"]);
        }

        [Fact]
        public async Task FileAccessRowNamesTheRightAndThePath()
        {
            var data = new Dictionary<string, string> { { "SubjectUserName", "admin" }, { "SubjectDomainName", "EXAMPLE" }, { "ObjectType", "File" },
                { "ObjectName", "C:\\Data\\a.txt" }, { "AccessList", "%%4417\n\t\t\t\t" }, { "AccessMask", "0x2" } };
            var parallelism = new EventsDataParallelism();
            // The access list entry carries trailing newline and tab characters, but the expected
            // value is WriteData without them. The object path is the host name, prefixed with two
            // backslashes, followed by the object name.
            DataRow row = parallelism.GetEventRows(Sys("4663"), await parallelism.GetEventModelAsync(Sys("4663"), data))[1].Rows[0];
            Assert.Equal("WriteData", row["Access List"]);
            Assert.Equal("Modified", row["Change Type"]);
            Assert.Equal("\\\\DC1\\C:\\Data\\a.txt", row["Object Path"]);
            // The same data under event 4688 gives an empty detail table, so the event ID, not
            // only the data, decides whether a detail row is made.
            Assert.Empty(parallelism.GetEventRows(Sys("4688"), await parallelism.GetEventModelAsync(Sys("4688"), data))[1].Rows);
        }

        [Fact]
        public async Task CollectAuditingDataReadsADescriptionChangeFromTheDomainControllersSecurityLog()
        {
            string host = Environment.GetEnvironmentVariable("SECURITY_AD_HOST") ?? "localhost";
            string user = Environment.GetEnvironmentVariable("SECURITY_AD_USER") ?? "EXAMPLE\\Administrator";
            string password = Environment.GetEnvironmentVariable("SECURITY_AD_PASSWORD") ?? "Security#1";
            await WithDatabase(async database =>
            {
                // An administrator changes Bob's description, which the DC records as 5136 (value added).
                string description = "Collected " + DateTime.Now.Ticks;
                // Ticks make the description unique to this run, so the final query matches only
                // the event this test caused. ldapmodify does a simple bind (-x) and reads the
                // LDIF change from standard input.
                var ldapmodify = new System.Diagnostics.ProcessStartInfo("ldapmodify", "-x -H ldap://" + host + " -D \"" + user.Replace("\\", "\\\\") + "\" -w \"" + password + "\"") { UseShellExecute = false, RedirectStandardInput = true };
                using (var process = System.Diagnostics.Process.Start(ldapmodify))
                {
                    process.StandardInput.Write("dn: CN=Bob Brown,OU=Staff,DC=example,DC=test\nchangetype: modify\nreplace: description\ndescription: " + description + "\n");
                    // Closing standard input ends the LDIF so ldapmodify can apply it and exit. A
                    // non-zero exit code fails the test before any collection starts.
                    process.StandardInput.Close();
                    process.WaitForExit();
                    Assert.Equal(0, process.ExitCode);
                }
                // The Last hour range covers the change just made, and the start and end dates are
                // both set to now.
                var task = new TaskInfo { DomainName = "EXAMPLE", HostName = host, DomainControllerName = host, UserName = user, Password = password, DateRange = "Last hour",
                    StartDate = DateTime.Now.ToString(), EndDate = DateTime.Now.ToString(), lstEventId = new[] { "5136" } };
                // The collector writes into the test's database with SQL authentication, using the
                // same server and account as the test's own connection string.
                await new CollectAuditingData(Server, SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL, "sa", "Security#1", "", database).CollectAuditingDataAsync(new List<TaskInfo> { task });

                // Table names come from the category, domain and host, so this call gives the same
                // tables the collector wrote to.
                List<string> tables = await new DatabaseOperations().GetTableName("ADEvents", "EXAMPLE", host);
                using (var con = new SqlConnection(Login + database))
                {
                    con.Open();
                    var read = new SqlCommand("SELECT g.[Event ID], a.[Change made by], a.[Change Type], a.[Object Path] FROM [" + tables[0] + "] g JOIN [" + tables[1] + "] a ON a.[Event Record ID] = g.[Event Record ID] WHERE a.[Property Name] = 'description' AND a.[New Value] = @value", con);
                    read.Parameters.AddWithValue("@value", description);
                    using (var reader = read.ExecuteReader())
                    {
                        Assert.True(reader.Read());
                        // A replace of the description is expected to appear as a value added,
                        // with Object Path holding the DN of the changed object.
                        Assert.Equal(new object[] { "5136", "EXAMPLE\\Administrator", "Modified (Value Added)", "CN=Bob Brown,OU=Staff,DC=example,DC=test" }, Enumerable.Range(0, 4).Select(reader.GetValue));
                    }
                }
            });
        }

        [Fact]
        public async Task DatabaseOperationsCreateBothTablesAndBulkCopyTheRows()
        {
            await WithDatabase(async database =>
            {
                var db = new DatabaseOperations();
                List<string> tables = await db.GetTableName("ADEvents", "EXAMPLE", "DC1");
                // The test expects logon type 3 to come out as Change Type Logon, and IpAddress to
                // appear as Client Address.
                var model = new LogOnModel { LogonType = "3", TargetUserName = "john", TargetDomainName = "EXAMPLE", ChangeMadeBy = "EXAMPLE\\john", IpAddress = "10.0.0.5" };
                DataTable[] rows = new EventsDataParallelism().GetEventRows(Sys("4624"), model);
                using (var con = new SqlConnection(Login + database))
                {
                    // The connection is passed in while still closed. The table must not exist
                    // before creation, and both tables must exist afterwards.
                    Assert.False(await db.DoesTableExistsInDatabaseAsync(tables[0], con));
                    await db.CreateGeneralTableAsync(tables[0], con);
                    await db.CreateTableAsync(tables[1], con);
                    Assert.True(await db.DoesTableExistsInDatabaseAsync(tables[0], con));
                    Assert.True(await db.DoesTableExistsInDatabaseAsync(tables[1], con));
                    Assert.True(await db.BulkCopy_InsertAsync(con, tables[0], rows[0]));
                    Assert.True(await db.BulkCopy_InsertAsync(con, tables[1], rows[1]));
                    // The connection is opened only here, for the test's own read after the
                    // operations above have run.
                    con.Open();
                    using (var reader = new SqlCommand("SELECT g.[Event ID], g.[Host Name], a.[Change made by], a.[Client Address], a.[Change Type] FROM [" + tables[0] + "] g JOIN [" + tables[1] + "] a ON a.[Event Record ID] = g.[Event Record ID]", con).ExecuteReader())
                    {
                        Assert.True(reader.Read());
                        Assert.Equal(new object[] { "4624", "DC1", "EXAMPLE\\john", "10.0.0.5", "Logon" }, Enumerable.Range(0, 5).Select(reader.GetValue));
                        // Exactly one joined row is expected: one general row and one detail row
                        // sharing the same record ID.
                        Assert.False(reader.Read());
                    }
                }
            });
        }

        [Fact]
        public async Task BindEventsDbStoresABatchInATableOfItsColumns()
        {
            await WithDatabase(async database =>
            {
                // BindEventsDb takes its server and login from the static DBCredentials, so these
                // are set first. They remain set for any later test in the same process.
                DBCredentials.SQLServerName = Server;
                DBCredentials.AuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL;
                DBCredentials.UserName = "sa";
                DBCredentials.PassWord = "Security#1";
                var batch = new DataTable();
                batch.Columns.Add("Event Record ID", typeof(int));
                batch.Columns.Add("Description");
                batch.Rows.Add(42, "Logon");
                // The table named Batch is created from the batch's columns and the row is then
                // stored. Reading it back checks both steps.
                Assert.True(await new BindEventsDb().BindEvents_DBAsync(batch, database, "Batch"));
                using (var con = new SqlConnection(Login + database))
                {
                    con.Open();
                    Assert.Equal("Logon", new SqlCommand("SELECT [Description] FROM [Batch] WHERE [Event Record ID] = 42", con).ExecuteScalar());
                }
                // With an empty TaskInfo and the logon/logoff report type, RetrieveADObjectsAsync
                // is still expected to report success against this database.
                Assert.True(await new ProcessAdEvents(database, ProcessAdEvents.USER_LOGON_LOGOFF_REPORTS).RetrieveADObjectsAsync(new TaskInfo()));
            });
        }
    }
}
