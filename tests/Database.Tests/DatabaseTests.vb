''' <summary>
''' 007's Database calls against the SQL Server stand-in (stubs/SqlServer), which the test run starts
''' (SECURITY_SQL_SERVER, SECURITY_SQL_USER, SECURITY_SQL_PASSWORD; default 127.0.0.1,14330, sa, Security#1).
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    Private Shared Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own database: a fixed
    ''' prefix plus the first 8 hex digits of a new GUID.
    ''' </summary>
    Private ReadOnly dbName As String = "Database Tests " & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private cn As SqlConnection

    ''' <summary>
    ''' The Database connection settings are shared, not per instance, so a test that changes one
    ''' must put it back for the tests after it.
    ''' </summary>
    Public Sub New()
        Database.SQLServerName = Setting("SECURITY_SQL_SERVER", "127.0.0.1,14330")
        Database.SQLServerLoginName = Setting("SECURITY_SQL_USER", "sa")
        Database.SQLServerLoginAuth = Setting("SECURITY_SQL_PASSWORD", "Security#1")
        Database.SQLAuthenticationType = Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL
    End Sub

    ''' <summary>
    ''' Runs after each test. It closes cn if the test opened it, and drops the database only when
    ''' it still exists, since DatabaseIsCreatedFoundAndDeleted deletes its own.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Database.CloseSQLCOnnection(cn)
        If Database.DoesDatabaseExist(dbName) Then Database.DeleteDataBase(dbName)
    End Sub

    ''' <summary>
    ''' Builds the shared fixture: a new database, cn opened on it, a seven-column table keyed by an
    ''' identity column, and one inserted row, which gets Record Number 1.
    ''' </summary>
    Private Sub OpenTable()
        Assert.True(Database.CreateDatabase(dbName))
        Assert.True(Database.OpenSQLConnection(dbName, cn))
        Assert.True(Database.ExecuteQuery("CREATE TABLE [Alerts of example.test-x] ([Record Number] bigint IDENTITY PRIMARY KEY,[Host Name] nvarchar(255), " &
            "[Description] nvarchar(max), [Event ID] int, [Sent] bit, [Weight] float, [ReportGenerated Date] DateTime, )", cn))
        Assert.True(Database.ExecuteQuery("INSERT INTO [Alerts of example.test-x] VALUES ('dc1','first',4662,1,0.5,'12/15/2026 3:00:00 PM')", cn))
    End Sub

    <Fact>
    Public Sub DatabaseIsCreatedFoundAndDeleted()
        Assert.False(Database.DoesDatabaseExist(dbName))
        Assert.True(Database.CreateDatabase(dbName))
        ' The upper-cased name must still be found, so the existence check may not depend on
        ' letter case.
        Assert.True(Database.DoesDatabaseExist(dbName.ToUpper()))
        Assert.True(Database.DeleteDataBase(dbName))
        Assert.False(Database.DoesDatabaseExist(dbName))
    End Sub

    <Fact>
    Public Sub TableIsFilledReadAndBulkCopied()
        OpenTable()
        Assert.True(Database.DoesTableExistsInDatabase(cn, "Alerts of example.test-x"))
        Assert.False(Database.DoesTableExistsInDatabase(cn, "ADCT_Listener_Info"))
        ' The column names must come back in their declared order.
        Assert.Equal({"Record Number", "Host Name", "Description", "Event ID", "Sent", "Weight", "ReportGenerated Date"},
                     Database.GetAllColumnsNamesFromTable(cn, "Alerts of example.test-x").ToArray())

        ' WHERE 1=2 returns no rows, only the table's shape, so shape starts empty with typed
        ' columns. bigint maps to Long, nvarchar to String, int to Integer, bit to Boolean, float
        ' to Double and DateTime to Date.
        Dim shape As DataTable = Database.OpenDataTableWithQuery("SELECT * FROM [Alerts of example.test-x] WHERE 1=2", cn)
        Assert.Equal({GetType(Long), GetType(String), GetType(String), GetType(Integer), GetType(Boolean), GetType(Double), GetType(Date)},
                     shape.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType).ToArray())
        For i As Integer = 1 To 120
            ' The 0 only fills the identity column's place. Each row carries a 5000-character
            ' description, so the copy is checked on nvarchar(max) text.
            shape.Rows.Add(0, "dc2", New String("x"c, 5000), i, False, 1.5, #12/16/2026 10:00:00 AM#)
        Next
        Database.BulkCopyUsingDataTable(cn, shape, "[Alerts of example.test-x]", 50)

        ' The date bound lets both dates through, and ordering by Record Number puts the inserted
        ' row first and the first copied row second. So row 0 holds the inserted date and row 1
        ' the 5000-character text.
        Dim rows As DataTable = Database.OpenDataTableWithQuery("SELECT TOP 2 * FROM [Alerts of example.test-x] WHERE [ReportGenerated Date] < DATEADD(second,1,'12/16/2026 10:00:00') ORDER BY [Record Number]", cn)
        Assert.Equal(2, rows.Rows.Count)
        Assert.Equal(#12/15/2026 3:00:00 PM#, rows.Rows(0)("ReportGenerated Date"))
        Assert.Equal(5000, rows.Rows(1)("Description").ToString().Length)
        ' 1 inserted row plus 120 copied rows gives 121.
        Assert.Equal(121, Database.GetSingleValueFromTable("SELECT COUNT(*) FROM [Alerts of example.test-x]", cn))
    End Sub

    <Fact>
    Public Sub ChangedRowGoesBackWhileAReaderStaysOpen()
        OpenTable()
        ' The updator must take Record Number as the key. Sent of the first row goes from 1 to
        ' False, and SendChangesToSQL writes it back before the Using block ends.
        Using updator As New DataBaseUpdationUsingDatatable(cn, "SELECT * FROM [Alerts of example.test-x]")
            Dim table As DataTable = updator.GetDataTable()
            Assert.Equal("Record Number", table.PrimaryKey.Single().ColumnName)
            table.Rows(0)("Sent") = False
            Assert.True(updator.SendChangesToSQL())
        End Using

        ' The reader, opened with cn, stays open while ExecuteQuery runs an UPDATE with cn. The
        ' test therefore needs both calls to work together; the update is read back only after the
        ' reader closes.
        Dim reader As SqlDataReader = Database.OpenDataReaderWithQuery("SELECT [Host Name], [Sent] FROM [Alerts of example.test-x]", cn)
        Assert.True(reader.Read())
        Assert.False(reader.GetBoolean(1))
        Assert.True(Database.ExecuteQuery("UPDATE [Alerts of example.test-x] SET [Host Name]='dc9'", cn))
        reader.Close()
        Assert.Equal("dc9", Database.GetSingleValueFromTable("SELECT [Host Name] FROM [Alerts of example.test-x]", cn))
    End Sub

    <Fact>
    Public Sub WrongPasswordAndBadStatementAreRefused()
        Dim message As String = ""
        Database.SQLServerLoginAuth = "wrong"
        ' This overload hands the failure text back in message, here the server's login error.
        Assert.False(Database.OpenSQLConnection("master", cn, "", message))
        Assert.Contains("Login failed for user", message)
        ' Puts the shared password back for the connection below and for later tests.
        Database.SQLServerLoginAuth = Setting("SECURITY_SQL_PASSWORD", "Security#1")

        Dim log As String = Product.CurrentPath("ADChangeTrackerErrorLog.Log")
        ' The failing statement's error is expected in this log file, so its folder must exist
        ' first.
        Directory.CreateDirectory(Path.GetDirectoryName(log))
        Assert.True(Database.OpenSQLConnection("master", cn))
        ' The failing DELETE must return False rather than throw, with the server's message
        ' written to the log.
        Assert.False(Database.ExecuteQuery("DELETE FROM [No such table]", cn, "test"))
        Assert.Contains("Invalid object name 'No such table'.", File.ReadAllText(log))
    End Sub
End Class
