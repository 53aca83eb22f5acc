Imports Pelvera.ADChangeTracker.Common.Channel

Public Class SettingsTests

    Private Shared Sub WriteSettings(ByVal fileName As String, ByVal table As DataTable, Optional ByVal ns As String = "")
        ' The domain settings file is written with its own XML namespace; the SQL settings file
        ' uses none.
        Dim ds As New DataSet() With {.Namespace = ns}
        ds.Tables.Add(table)
        Directory.CreateDirectory(Path.GetDirectoryName(Product.ApplicationSettingsPath(fileName)))
        ds.WriteXml(Product.ApplicationSettingsPath(fileName))
    End Sub

    <Fact>
    Public Sub SqlSettingsComeBackWithTheStoredProfilePassword()
        Dim table As New DataTable("tblSQLServerSettings")
        table.Columns.Add("SQL Server Name") : table.Columns.Add("Authentication Mode") : table.Columns.Add("User Name")
        table.Rows.Add("127.0.0.1,14330", "1", "sqltester")
        WriteSettings(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME, table)
        Dim password As String = "P@ss word"
        ' The password variable is checked afterwards to differ from its original text, so the
        ' later comparison uses the literal instead of the variable.
        Assert.True(ProfileManagerBase.AddProfile("sqltester", password))
        Assert.NotEqual("P@ss word", password)
        Assert.Contains("sqltester", ProfileManagerBase.GetProfiles())

        Dim server As String = "", user As String = "", pwd As String = ""
        Dim mode As Utilities.SQLServerAuthenticationModeEnum
        ' Reads back the server, mode and user from the XML, and the password from the stored
        ' profile.
        Assert.True(Utilities.GetSQLServerSettingsFromXML(server, mode, user, pwd))
        Assert.Equal("127.0.0.1,14330", server)
        Assert.Equal(Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL, mode)
        Assert.Equal("P@ss word", pwd)

        table.Rows(0)("Authentication Mode") = "0"
        ' A DataTable already in one DataSet can't be added to another, so a copy is written.
        WriteSettings(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME, table.Copy())
        pwd = "unchanged"
        Assert.True(Utilities.GetSQLServerSettingsFromXML(server, mode, user, pwd))
        Assert.Equal(Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows, mode)
        ' In Windows mode the password argument is left as it was given.
        Assert.Equal("unchanged", pwd)
    End Sub

    <Fact>
    Public Sub DomainSettingsAreAvailableOnlyWithADomainRow()
        Dim table As New DataTable("tblDomainList")
        For Each name As String In {"Domain Name", "Domain COntroller Name", "Tracking Scope", "User Name", "Password", "Connection Status"}
            table.Columns.Add(name)
        Next
        ' Clone copies only the columns, so the file holds the table with no rows.
        WriteSettings(Utilities.DOMAIN_SETTINGS_FILE_NAME, table.Clone(), "urn:adc:files:domainsettings")
        Assert.False(Utilities.IsDomainSettingsAvailable())
        Assert.Null(Utilities.GetDomainServerSettingsFromXML())

        table.Rows.Add("example.test", "localhost", "DC=example,DC=test", "EXAMPLE\Administrator", "", "Connected")
        ' The table itself has not been added to a DataSet yet, so it can be written without a
        ' copy.
        WriteSettings(Utilities.DOMAIN_SETTINGS_FILE_NAME, table, "urn:adc:files:domainsettings")
        Assert.True(Utilities.IsDomainSettingsAvailable())
        Assert.Equal("localhost", Utilities.GetDomainServerSettingsFromXML().Rows(0)("Domain COntroller Name"))
    End Sub

    <Fact>
    Public Sub WriteToLogAppendsToTheProductLog()
        Dim log As String = Product.CurrentPath("ADChangeTrackerErrorLog.Log")
        Directory.CreateDirectory(Product.CurrentPath(""))
        ' The settings folder lies under the product's data folder.
        Assert.Equal(Product.CurrentPath(Product.XML_SETTINGS_FOLDER_NAME), Path.GetDirectoryName(Product.ApplicationSettingsPath("x.xml")))
        Utilities.WriteToLog("Tests", "WriteToLog", "first message")
        Utilities.WriteToLog("Tests", "WriteToLog", "numbered message", 42)
        Dim lines() As String = File.ReadAllLines(log)
        ' With a number, a line ends with source-method, number and message, separated by tabs;
        ' without one, the number is left out. Both checks read the file's last two lines, so the
        ' log may hold older lines above them.
        Assert.EndsWith("Tests-WriteToLog" & vbTab & "42" & vbTab & "numbered message", lines(lines.Length - 1))
        Assert.EndsWith("Tests-WriteToLog" & vbTab & "first message", lines(lines.Length - 2))
    End Sub

End Class
