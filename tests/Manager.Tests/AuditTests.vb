Imports System.DirectoryServices
Imports Pelvera.ADChangeTracker.Collector
Imports Pelvera.ADChangeTracker.Manager

''' <summary>
''' The snapshot job (Manager.Audit.Collect, as 001's progress dialog runs it) against the SQL Server
''' stand-in and the Samba domain, and the compare's added / deleted rules.
''' </summary>
Public Class AuditTests
    Private Shared Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function
    Private Shared ReadOnly Host As String = Setting("SECURITY_AD_HOST", "localhost")
    Private Shared ReadOnly User As String = Setting("SECURITY_AD_USER", "EXAMPLE\Administrator")
    Private Shared ReadOnly Password As String = Setting("SECURITY_AD_PASSWORD", "Security#1")
    Private Const BaseDN As String = "DC=example,DC=test"

    Public Sub New()
        Database.SQLServerName = Setting("SECURITY_SQL_SERVER", "127.0.0.1,14330")
        Database.SQLServerLoginName = "sa"
        Database.SQLServerLoginAuth = "Security#1"
        Database.SQLAuthenticationType = Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL
        Directory.CreateDirectory(Path.GetDirectoryName(Product.ApplicationSettingsPath(Utilities.USN_SETTINGS_FILE_NAME)))
        Assert.True(New Audit().CheckDB(Utilities.SQLDBName))
    End Sub

    Private Shared Function Query(ByVal sql As String) As DataTable
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        Try
            Return Database.OpenDataTableWithQuery(sql, cn, "")
        Finally
            Database.CloseSQLCOnnection(cn)
        End Try
    End Function

    Private Shared Sub Execute(ByVal sql As String)
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        Database.ExecuteQuery(sql, cn, "")
        Database.CloseSQLCOnnection(cn)
    End Sub

    Private Shared Sub DropTables(ByVal domain As String, ParamArray suffixes As String())
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        For Each suffix As String In suffixes
            If Database.DoesTableExistsInDatabase(cn, domain & "-" & suffix) Then Database.ExecuteQuery("DROP TABLE [" & domain & "-" & suffix & "]", cn, "")
        Next
        If Database.DoesTableExistsInDatabase(cn, "ADCT_TS") Then Database.ExecuteQuery("DELETE FROM [ADCT_TS] WHERE [Domain Name]='" & domain & "'", cn, "")
        Database.CloseSQLCOnnection(cn)
    End Sub

    <Fact>
    Public Sub CollectKeepsTheDomainAndRecordsAChangedDescription()
        Const domain As String = "example.test"
        File.Delete(Product.ApplicationSettingsPath(Utilities.USN_SETTINGS_FILE_NAME))
        DropTables(domain, "ADCT_Latest", "ADCT_LatestRef", "ADCT_CH", "ADCT_TS_D")
        Dim audit As New Audit() With {.DomainName = domain, .HostName = Host, .UserName = User, .Password = Password,
            .AuditingScope = {BaseDN}, .IncludeSubContainers = {True}, .IncludeGPOAuditing = False, .CollectEventLog = False}
        Dim messages As New List(Of String)
        audit.Collect(Sub(title, detail) messages.Add(title & detail))

        Dim latest As DataTable = Query("SELECT * FROM [" & domain & "-ADCT_Latest]")
        Dim classOf = Function(account As String) latest.Rows.Cast(Of DataRow).Where(Function(r) String.Equals(r("sAMAccountName").ToString(), account, StringComparison.OrdinalIgnoreCase)).Select(Function(r) r("objectclass").ToString()).FirstOrDefault()
        Assert.Equal("user", classOf("alice"))
        Assert.Equal("group", classOf("SalesTeam"))
        Assert.Contains(latest.Rows.Cast(Of DataRow), Function(r) r("distinguishedname").ToString() = "OU=Sales," & BaseDN AndAlso r("objectclass").ToString() = "organizationalUnit")

        Dim bob As DirectoryEntry = New DirectorySearcher(New DirectoryEntry("LDAP://" & Host & "/" & BaseDN, User, Password), "(sAMAccountName=bob)").FindOne().GetDirectoryEntry()
        Dim oldDescription As String = If(bob.Properties("description").Value, "").ToString()
        Dim newDescription As String = "Staff member " & DateTime.Now.Ticks
        bob.Properties("description").Value = newDescription
        bob.CommitChanges()
        audit.Collect(Sub(title, detail) messages.Add(title & detail))

        Dim change As DataRow = Assert.Single(Query("SELECT * FROM [" & domain & "-ADCT_CH]").Rows.Cast(Of DataRow), Function(r) String.Equals(r("Property Name").ToString(), "description", StringComparison.OrdinalIgnoreCase))
        Assert.Equal(bob.Properties("distinguishedName").Value.ToString(), change("Object Path"))
        Assert.Equal("Modified", change("Change Type"))
        Assert.Equal(oldDescription, change("Old Value"))
        Assert.Equal(newDescription, change("New Value"))
        Assert.Equal(1, Query("SELECT * FROM [ADCT_TS] WHERE [Domain Name]='" & domain & "'").Rows.Count)
    End Sub

    <Fact>
    Public Sub CompareReportsAddedAndDeletedObjectsOnce()
        Const domain As String = "compare.test"
        DropTables(domain, "ADCT_Latest", "ADCT_LatestRef", "ADCT_CH")
        Const columns As String = "([objectguid] nvarchar(65), [name] nvarchar(256), [distinguishedname] nvarchar(max), [objectclass] nvarchar(max), [isdeleted] nvarchar(max))"
        Execute("CREATE TABLE [" & domain & "-ADCT_Latest] " & columns)
        Execute("CREATE TABLE [" & domain & "-ADCT_LatestRef] " & columns)
        ' g1 deleted since the baseline, g2 deleted before it, g3 added, g4 added and deleted since.
        For Each row As String In {"Latest] VALUES ('g1', 'gone', 'CN=gone,DC=compare,DC=test', 'user', '')", "Latest] VALUES ('g2', 'dead', 'CN=dead,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')",
                                   "LatestRef] VALUES ('g1', 'gone DEL:g1', 'CN=gone DEL:g1,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')", "LatestRef] VALUES ('g2', 'dead DEL:g2', 'CN=dead DEL:g2,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')",
                                   "LatestRef] VALUES ('g3', 'new', 'CN=new,DC=compare,DC=test', 'group', '')", "LatestRef] VALUES ('g4', 'brief DEL:g4', 'CN=brief DEL:g4,CN=Deleted Objects,DC=compare,DC=test', 'user', 'True')"}
            Execute("INSERT INTO [" & domain & "-ADCT_" & row)
        Next

        Dim changes As New Compare() With {.DomainName = domain, .HostName = Host}
        changes.CompareSnapshots(Sub(title, detail) Return, domain & "-ADCT_Latest", domain & "-ADCT_LatestRef", domain & "-ADCT_CH", DateTime.Now)

        Dim rows = Query("SELECT * FROM [" & domain & "-ADCT_CH]").Rows.Cast(Of DataRow).Select(Function(r) r("Change Type").ToString() & " " & r("Object Name").ToString() & " " & r("Object Path").ToString()).OrderBy(Function(s) s)
        Assert.Equal({"Added new CN=new,DC=compare,DC=test", "Deleted gone CN=gone,DC=compare,DC=test"}, rows.ToArray())
    End Sub
End Class
