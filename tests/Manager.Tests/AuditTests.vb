Imports System.DirectoryServices
Imports Pelvera.ADChangeTracker.Collector
Imports Pelvera.ADChangeTracker.Manager

''' <summary>
''' The snapshot job (Manager.Audit.Collect, as 001's progress dialog runs it) against the SQL Server
''' stand-in and the Samba domain, and the compare's added / deleted rules.
''' </summary>
Public Class AuditTests
    ''' <summary>
    ''' Returns the environment variable, or the fallback when it is unset or empty.
    ''' </summary>
    Private Shared Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function
    Private Shared ReadOnly Host As String = Setting("SECURITY_AD_HOST", "localhost")
    Private Shared ReadOnly User As String = Setting("SECURITY_AD_USER", "EXAMPLE\Administrator")
    Private Shared ReadOnly Password As String = Setting("SECURITY_AD_PASSWORD", "Security#1")
    ''' <summary>
    ''' The domain root that every scope, search and expected path below is built on.
    ''' </summary>
    Private Const BaseDN As String = "DC=example,DC=test"

    ''' <summary>
    ''' Runs before each test. The server name may come from the environment, but the login is fixed
    ''' here. The folder of the USN settings file is created so Collect can write it, and CheckDB
    ''' must succeed on the product database before any test goes on.
    ''' </summary>
    Public Sub New()
        Database.SQLServerName = Setting("SECURITY_SQL_SERVER", "127.0.0.1,14330")
        Database.SQLServerLoginName = "sa"
        Database.SQLServerLoginAuth = "Security#1"
        Database.SQLAuthenticationType = Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL
        Directory.CreateDirectory(Path.GetDirectoryName(Product.ApplicationSettingsPath(Utilities.USN_SETTINGS_FILE_NAME)))
        Assert.True(New Audit().CheckDB(Utilities.SQLDBName))
    End Sub

    ''' <summary>
    ''' Opens a connection of its own for each query and closes it in Finally, even when the query
    ''' throws. CollectWithGpos checks the result for Nothing before use.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String) As DataTable
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        Try
            Return Database.OpenDataTableWithQuery(sql, cn, "")
        Finally
            Database.CloseSQLCOnnection(cn)
        End Try
    End Function

    ''' <summary>
    ''' The ExecuteQuery result is ignored, so a failed statement shows up only in the assertions
    ''' that follow.
    ''' </summary>
    Private Shared Sub Execute(ByVal sql As String)
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        Database.ExecuteQuery(sql, cn, "")
        Database.CloseSQLCOnnection(cn)
    End Sub

    ''' <summary>
    ''' Tables are named "&lt;domain&gt;-&lt;suffix&gt;", so "compare.test" with "ADCT_CH" drops
    ''' [compare.test-ADCT_CH]. Only existing tables are dropped, so a clean database works too. The
    ''' domain's ADCT_TS rows are deleted as well, so later counts see only this test's runs.
    ''' </summary>
    Private Shared Sub DropTables(ByVal domain As String, ParamArray suffixes As String())
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        For Each suffix As String In suffixes
            If Database.DoesTableExistsInDatabase(cn, domain & "-" & suffix) Then Database.ExecuteQuery("DROP TABLE [" & domain & "-" & suffix & "]", cn, "")
        Next
        If Database.DoesTableExistsInDatabase(cn, "ADCT_TS") Then Database.ExecuteQuery("DELETE FROM [ADCT_TS] WHERE [Domain Name]='" & domain & "'", cn, "")
        Database.CloseSQLCOnnection(cn)
    End Sub

    ''' <summary>
    ''' Collects a fresh baseline of the domain, changes Bob's description, collects again (with the
    ''' security event logs when asked) and returns the description's row of the change table.
    ''' </summary>
    Private Shared Function CollectTwiceAroundADescriptionChange(ByVal domain As String, ByVal collectEventLog As Boolean, ByRef oldDescription As String, ByRef newDescription As String, ByRef bobPath As String) As DataRow
        ' With the saved USN settings and the domain's tables gone, the first Collect below starts
        ' from nothing and takes the baseline.
        File.Delete(Product.ApplicationSettingsPath(Utilities.USN_SETTINGS_FILE_NAME))
        DropTables(domain, "ADCT_Latest", "ADCT_LatestRef", "ADCT_CH", "ADCT_TS_D", "ADCT_Logs", "ADCT_LogDumps")
        ' AuditingScope and IncludeSubContainers are parallel arrays, one flag per scope entry.
        ' The progress callback ignores its title and detail.
        Dim audit As New Audit() With {.DomainName = domain, .HostName = Host, .UserName = User, .Password = Password,
            .AuditingScope = {BaseDN}, .IncludeSubContainers = {True}, .IncludeGPOAuditing = False, .CollectEventLog = collectEventLog}
        audit.Collect(Sub(title, detail) Return)

        Dim latest As DataTable = Query("SELECT * FROM [" & domain & "-ADCT_Latest]")
        ' classOf gives the objectclass of the first stored row whose sAMAccountName matches
        ' without regard to case, or Nothing when none does.
        Dim classOf = Function(account As String) latest.Rows.Cast(Of DataRow).Where(Function(r) String.Equals(r("sAMAccountName").ToString(), account, StringComparison.OrdinalIgnoreCase)).Select(Function(r) r("objectclass").ToString()).FirstOrDefault()
        Assert.Equal("user", classOf("alice"))
        Assert.Equal("group", classOf("SalesTeam"))
        Assert.Contains(latest.Rows.Cast(Of DataRow), Function(r) r("distinguishedname").ToString() = "OU=Sales," & BaseDN AndAlso r("objectclass").ToString() = "organizationalUnit")

        ' Binds with the same credentials and finds the account by sAMAccountName. An unset
        ' description reads as "". The new description ends in the current ticks, so every run
        ' really changes the value.
        Dim bob As DirectoryEntry = New DirectorySearcher(New DirectoryEntry("LDAP://" & Host & "/" & BaseDN, User, Password), "(sAMAccountName=bob)").FindOne().GetDirectoryEntry()
        oldDescription = If(bob.Properties("description").Value, "").ToString()
        newDescription = "Staff member " & DateTime.Now.Ticks
        bobPath = bob.Properties("distinguishedName").Value.ToString()
        bob.Properties("description").Value = newDescription
        bob.CommitChanges()
        ' The second snapshot comes later than the change, so that the time of the one is not the time of the other.
        Threading.Thread.Sleep(2000)
        ' Inserts the row the collector is expected to match to this change: same host, domain,
        ' object path and property description. The table is created first when missing.
        If collectEventLog Then
            ' What the listener service stores for the DC's event 4662 of that change.
            Dim cn As SqlClient.SqlConnection = Nothing
            Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
            If Not Database.DoesTableExistsInDatabase(cn, "ADCT_Listener_Logs") Then Database.ExecuteQuery("CREATE TABLE [ADCT_Listener_Logs]([Host Name] nvarchar(255), [Domain Name] nvarchar(25), [ReportGenerated Date] DateTime,[Change made by] nvarchar(255), [Change made on] DateTime, [Object Type] nvarchar(255), [Object Path] nvarchar(max), [Property Name] nvarchar(255),[Source] nvarchar(255), [Category]  nvarchar(100), [Type]  nvarchar(50), [Event ID]  nvarchar(10), [User]  nvarchar(255), [Computer]  nvarchar(255), [Description]  nvarchar(max))", cn, "")
            Database.ExecuteQuery("INSERT INTO [ADCT_Listener_Logs] VALUES ('" & Host & "', '" & domain & "', '2026-01-02 03:04:05', 'EXAMPLE\helpdesk', '2026-01-02 03:04:05', 'user', '" & bobPath & "', 'description', 'Microsoft-Windows-Security-Auditing', 'Directory Service Access', 'Audit Success', '4662', 'N/A', 'dc1', 'An operation was performed on an object.')", cn, "")
            Database.CloseSQLCOnnection(cn)
        End If
        ' The second Collect compares against the baseline. Assert.Single then demands exactly one
        ' change row whose Property Name is description, in any case.
        audit.Collect(Sub(title, detail) Return)

        Return Assert.Single(Query("SELECT * FROM [" & domain & "-ADCT_CH]").Rows.Cast(Of DataRow), Function(r) String.Equals(r("Property Name").ToString(), "description", StringComparison.OrdinalIgnoreCase))
    End Function

    <Fact>
    Public Sub CollectKeepsTheDomainAndRecordsAChangedDescription()
        Dim oldDescription As String = Nothing, newDescription As String = Nothing, bobPath As String = Nothing
        Dim change As DataRow = CollectTwiceAroundADescriptionChange("example.test", False, oldDescription, newDescription, bobPath)
        Assert.Equal(bobPath, change("Object Path"))
        Assert.Equal("Modified", change("Change Type"))
        Assert.Equal(oldDescription, change("Old Value"))
        Assert.Equal(newDescription, change("New Value"))
        ' Changed on: when the directory changed Bob (whenChanged, UTC), not when the snapshot ran.
        Dim whenChanged As Object = New DirectorySearcher(New DirectoryEntry("LDAP://" & Host & "/" & BaseDN, User, Password), "(sAMAccountName=bob)").FindOne().Properties("whenChanged")(0)
        ' whenChanged may come back as a string of the form yyyyMMddHHmmss.0Z. Such a string is
        ' parsed as UTC before comparing; any other value is compared as returned.
        Assert.Equal(If(TypeOf whenChanged Is String, DateTime.ParseExact(CStr(whenChanged), "yyyyMMddHHmmss.0Z", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal), whenChanged), change("Change made on"))
        ' The first run takes the baseline; the second finds the change and keeps the history row.
        Assert.Equal(1, Query("SELECT * FROM [ADCT_TS] WHERE [Domain Name]='example.test'").Rows.Count)
    End Sub

    <Fact>
    Public Sub CollectSavesNoHighestUsnWhenAScopeCannotBeSearched()
        ' An OU of the scope is gone: the next run must not skip what this one could not search.
        Dim usn As String = Product.ApplicationSettingsPath(Utilities.USN_SETTINGS_FILE_NAME)
        File.Delete(usn)
        ' The second scope entry names an OU that the directory search cannot find.
        Dim audit As New Audit() With {.DomainName = "gone.test", .HostName = Host, .UserName = User, .Password = Password,
            .AuditingScope = {"OU=Sales," & BaseDN, "OU=Gone," & BaseDN}, .IncludeSubContainers = {True, True}, .IncludeGPOAuditing = False}
        audit.Collect(Sub(title, detail) Return)
        ' Passes when the USN file is absent or holds nothing for gone.test.
        Assert.False(File.Exists(usn) AndAlso File.ReadAllText(usn).Contains("gone.test"))
    End Sub

    <Fact>
    Public Sub CollectWithEventLogsTellsWhoMadeTheChange()
        Dim oldDescription As String = Nothing, newDescription As String = Nothing, bobPath As String = Nothing
        ' A separate domain keeps these tables and listener rows apart from the plain collect
        ' test.
        Dim change As DataRow = CollectTwiceAroundADescriptionChange("events.test", True, oldDescription, newDescription, bobPath)
        Assert.Equal("EXAMPLE\helpdesk", change("Change made by"))
        ' The listener row inserted for events.test must be gone after the second Collect.
        Assert.Empty(Query("SELECT * FROM [ADCT_Listener_Logs] WHERE [Domain Name]='events.test'").Rows)
    End Sub

    ''' <summary>Runs samba-tool against the DC (by address: it finds no DC by a host name), whose smb.conf lies two
    ''' folders above the sysvol the GPMC stand-in reads.</summary>
    Private Shared Function SambaTool(ByVal arguments As String) As String
        ' The sysvol variable falls back to "", and the path climbs two folders from it to
        ' etc/smb.conf.
        Dim conf As String = Path.Combine(Setting("SECURITY_GPMC_SYSVOL", ""), "..", "..", "etc", "smb.conf")
        ' Takes the host's first IPv4 address; First throws when the host has none.
        Dim address As String = Net.Dns.GetHostAddresses(Host).First(Function(a) a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork).ToString()
        Using tool As Process = Process.Start(New ProcessStartInfo("samba-tool", arguments & " -H ldap://" & address & " -U """ & User & "%" & Password & """ -s """ & conf & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            ' Output and error text are both returned. A nonzero exit code fails the test, with
            ' that text as the message.
            Dim output As String = tool.StandardOutput.ReadToEnd() & tool.StandardError.ReadToEnd()
            tool.WaitForExit()
            Assert.True(tool.ExitCode = 0, output)
            Return output
        End Using
    End Function

    ''' <summary>Creates a GPO with samba-tool and returns its ID.</summary>
    Private Shared Function CreateGpo(ByVal name As String) As String
        ' Returns the first brace-enclosed run of uppercase hex digits and dashes in the output,
        ' or "" when there is none.
        Return Text.RegularExpressions.Regex.Match(SambaTool("gpo create """ & name & """"), "\{[0-9A-F-]+\}").Value
    End Function

    ''' <summary>A snapshot with GPO tracking on (and a small AD scope), as Track Changes takes it; returns the GPO changes found.</summary>
    Private Shared Function CollectWithGpos() As DataRow()
        Dim audit As New Audit() With {.DomainName = "gpo.test", .HostName = Host, .UserName = User, .Password = Password,
            .AuditingScope = {"OU=Sales," & BaseDN}, .IncludeSubContainers = {True}, .IncludeGPOAuditing = True}
        audit.Collect(Sub(title, detail) Return)
        ' The first snapshot only backs the GPOs up: the change table comes with the second.
        Dim changes As DataTable = Query("SELECT * FROM [gpo.test-ADCT_GPOCH]")
        ' No change table yields an empty array, so callers can search the result without a null
        ' check.
        Return If(changes Is Nothing, {}, changes.Rows.Cast(Of DataRow).ToArray())
    End Function

    <Fact>
    Public Sub FirstGpoSnapshotBacksUpEachGpoOfTheDomain()
        ' Each domain has its own backup folder. Clearing it first means only this run's backups
        ' are listed.
        Dim backups As String = Path.Combine(Product.ApplicationSettingsPath("GPOs Backup"), "gpo.test")
        If Directory.Exists(backups) Then Directory.Delete(backups, True)
        CollectWithGpos()
        ' Each backup is a subfolder whose Backup.xml root carries the GPO's name in its
        ' GPODisplayName attribute.
        Dim backedUp = Directory.GetDirectories(backups).Select(Function(d) XElement.Load(Path.Combine(d, "Backup.xml")).@GPODisplayName)
        Assert.Contains("Default Domain Policy", backedUp)
        Assert.Contains("Default Domain Controllers Policy", backedUp)
    End Sub

    <Fact>
    Public Sub GpoCreatedSinceTheLastSnapshotIsReportedAdded()
        ' The first collect makes sure a snapshot exists before the GPO is created.
        CollectWithGpos()
        Dim id As String = CreateGpo("Added policy " & Now.Ticks)
        Try
            ' The created GPO's object path starts with "CN=" plus the braced ID and a comma.
            Dim added As DataRow = Assert.Single(CollectWithGpos(), Function(r) r("Object Path").ToString().StartsWith("CN=" & id & ",", StringComparison.OrdinalIgnoreCase))
            Assert.Equal("Added", added("Change Type"))
            Assert.StartsWith("Added policy ", added("Object Name").ToString())
        Finally
            ' Deleting in Finally keeps the GPO out of later snapshots of gpo.test in other tests.
            SambaTool("gpo del " & id)
        End Try
    End Sub

    <Fact>
    Public Sub ChangedGpoSettingIsReportedModifiedWithItsOldAndNewValue()
        Dim id As String = CreateGpo("Modified policy " & Now.Ticks)
        Try
            ' The setting is 10 when the snapshot is taken and 12 before the next one, so the
            ' change must report 10 as old and 12 as new.
            SambaTool("gpo manage security set " & id & " MaxTicketAge 10")
            CollectWithGpos()
            SambaTool("gpo manage security set " & id & " MaxTicketAge 12")
            Dim changed As DataRow = Assert.Single(CollectWithGpos(), Function(r) r("Property Name").ToString() = "MaxTicketAge")
            Assert.Equal("Modified ( Value Changed)", changed("Change Type"))
            Assert.EndsWith("/Kerberos Policy", changed("Category").ToString())
            Assert.Equal("10", changed("Old Value"))
            Assert.Equal("12", changed("New Value"))
        Finally
            SambaTool("gpo del " & id)
        End Try
    End Sub

    <Fact>
    Public Sub DeletedGpoIsReportedDeleted()
        Dim name As String = "Deleted policy " & Now.Ticks
        Dim id As String = CreateGpo(name)
        CollectWithGpos()
        SambaTool("gpo del " & id)
        ' history counts gpo.test's ADCT_TS rows. It is read before the last snapshot so the
        ' single new entry can be checked.
        Dim history As Func(Of Integer) = Function() Query("SELECT * FROM [ADCT_TS] WHERE [Domain Name]='gpo.test'").Rows.Count
        Dim entries As Integer = history()
        Dim deleted As DataRow = Assert.Single(CollectWithGpos(), Function(r) r("Object Name").ToString() = name)
        Assert.Equal("Deleted", deleted("Change Type"))
        ' No AD change lies in the scope: the GPO change alone makes the history entry that the GPO reports list.
        Assert.Equal(entries + 1, history())
    End Sub

    <Fact>
    Public Sub CompareReportsAddedAndDeletedObjectsOnce()
        Const domain As String = "compare.test"
        DropTables(domain, "ADCT_Latest", "ADCT_LatestRef", "ADCT_CH")
        Const columns As String = "([objectguid] nvarchar(65), [name] nvarchar(256), [distinguishedname] nvarchar(max), [objectclass] nvarchar(max), [isdeleted] nvarchar(max))"
        ' Both snapshot tables are built by hand with the five columns the compare reads, with no
        ' Collect involved.
        Execute("CREATE TABLE [" & domain & "-ADCT_Latest] " & columns)
        Execute("CREATE TABLE [" & domain & "-ADCT_LatestRef] " & columns)
        ' g1 deleted since the baseline, g2 deleted before it, g3 added, g4 added and deleted since.
        For Each row As String In {"Latest] VALUES ('g1', 'gone', 'CN=gone,DC=compare,DC=test', 'user', '')", "Latest] VALUES ('g2', 'dead', 'CN=dead,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')",
                                   "LatestRef] VALUES ('g1', 'gone DEL:g1', 'CN=gone DEL:g1,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')", "LatestRef] VALUES ('g2', 'dead DEL:g2', 'CN=dead DEL:g2,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')",
                                   "LatestRef] VALUES ('g3', 'new', 'CN=new,DC=compare,DC=test', 'group', '')", "LatestRef] VALUES ('g4', 'brief DEL:g4', 'CN=brief DEL:g4,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')"}
            ' "INSERT INTO [compare.test-ADCT_" plus "Latest] VALUES (...)" makes the full
            ' statement for each row.
            Execute("INSERT INTO [" & domain & "-ADCT_" & row)
        Next

        ' Expected: g1, live in Latest and in Deleted Objects in LatestRef, is Deleted under its
        ' Latest name and path, and g3 is Added. g2, deleted in both, and g4, absent from Latest
        ' and deleted in LatestRef, give no row.
        Dim changes As New Compare() With {.DomainName = domain, .HostName = Host}
        changes.CompareSnapshots(Sub(title, detail) Return, domain & "-ADCT_Latest", domain & "-ADCT_LatestRef", domain & "-ADCT_CH", DateTime.Now)

        ' Each change becomes "Change Type Object Name Object Path", sorted, so the order
        ' CompareSnapshots writes in does not matter.
        Dim rows = Query("SELECT * FROM [" & domain & "-ADCT_CH]").Rows.Cast(Of DataRow).Select(Function(r) r("Change Type").ToString() & " " & r("Object Name").ToString() & " " & r("Object Path").ToString()).OrderBy(Function(s) s)
        Assert.Equal({"Added new CN=new,DC=compare,DC=test", "Deleted gone CN=gone,DC=compare,DC=test"}, rows.ToArray())
    End Sub
End Class
