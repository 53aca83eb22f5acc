Imports System.Reflection
Imports ADChangeTracker
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.ADChangeTracker.Utility.Equipments

''' <summary>
''' The listener service, started through the service control manager stand-in, on the domain's Security log
''' (the event log stand-in over the Samba DC's audit log): what it stores, the alerts it mails, and the snapshot
''' that reads who made a change from it.
''' </summary>
Public Class ListenerTests

    ''' <summary>
    ''' Read from the environment, with fallbacks, through the same Setting helper that
    ''' MainWindowTests uses, so both classes reach the same DC.
    ''' </summary>
    Private Shared ReadOnly Host As String = MainWindowTests.Setting("SECURITY_AD_HOST", "localhost")
    Private Shared ReadOnly AdUser As String = MainWindowTests.Setting("SECURITY_AD_USER", "EXAMPLE\Administrator")
    Private Shared ReadOnly AdPassword As String = MainWindowTests.Setting("SECURITY_AD_PASSWORD", "Security#1")

    ''' <summary>
    ''' Saves the settings as the configuration windows save them (SQL server, the domain with event log collection,
    ''' alert rules for 4720 and 5137), starts the listener and waits until it is subscribed to the DC.
    ''' </summary>
    Private Shared Function StartListener(ByVal recipients As String) As WindowsService
        ' The profile is stored before the listener starts.
        Assert.True(ProfileManagerBase.AddProfile(AdUser, AdPassword))
        Dim writer As Type = GetType(mdiADCTracker).Assembly.GetType("ADChangeTracker.Configuration.SettingsXmlWriter")
        ' SettingsXmlWriter lives in the program's assembly, so its writer is called by reflection
        ' with the server, the SQL authentication mode, the login and the password.
        Assert.True(writer.GetMethod("WriteSQLServerSettingstoXML").Invoke(Nothing, {MainWindowTests.Setting("SECURITY_SQL_SERVER", "127.0.0.1,14330"), Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL, "sa", MainWindowTests.Setting("SECURITY_SQL_PASSWORD", "Security#1")}))
        Assert.True(Utilities.IsSQLServerSettingsAvailable)
        ' The database, as the settings window's OK makes it (MoveDataToSqlServer), before the listener looks for it.
        Call New Pelvera.ADChangeTracker.Manager.AuditingInfoBase().CheckDB()
        ' Deleted first, so the table read next carries no rows from another test's file, and the
        ' one row added below is what gets written.
        IO.File.Delete(Product.ApplicationSettingsPath(Utilities.DOMAIN_SETTINGS_FILE_NAME))
        Dim domains As DataTable = Utilities.GetDomainServerSettingsFromXML()
        ' Positional columns; this row differs from the one in MainWindowTests' snapshot test only
        ' in its last value, True here.
        domains.Rows.Add("example.test", Host, "", AdUser, Nothing, Nothing, 0, 0, True, Now, Now, False, True)
        Dim settings As New DataSet() With {.Namespace = "urn:adc:files:domainsettings"}
        settings.Tables.Add(domains)
        settings.WriteXml(Product.ApplicationSettingsPath(Utilities.DOMAIN_SETTINGS_FILE_NAME))
        ' One rule per event ID, each with the same SMTP server, sender and recipient string; the
        ' recipients are passed on as given, so one string can hold several addresses.
        Dim rules As New List(Of EventInfoSpecification)
        For Each id As String In {"4720", "5137"}
            rules.Add(New EventInfoSpecification(id, "True", "Yes", MainWindowTests.Setting("SECURITY_SMTP_SERVER", "127.0.0.1:2525"), "adct@example.test", recipients, 1, ""))
        Next
        ' The writer is static and not public, hence the binding flags; it gets a single mission
        ' for the DC with both rules.
        Assert.True(writer.GetMethod("WriteListenerMissionSettingsToXML", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {New List(Of ListenerMissionSettings) From {New ListenerMissionSettings(Host, "example.test", AdUser, rules)}}))
        ' A first start reads the events written from then on.
        IO.File.Delete(Product.ApplicationSettingsPath(Host & ".bookmark"))
        Dim log As String = Product.CurrentPath("ADChangeTrackerErrorLog.Log")
        ' Deleted so that the subscription line awaited below can only come from this start.
        IO.File.Delete(log)
        Dim service As New WindowsService("ADCT Listener Service")
        Assert.True(service.PerformAction(WindowServiceAction.Start, True))
        ' On success the running service goes back to the caller, and each test stops it in its
        ' Finally.
        If WaitFor(Function() IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).Contains("Host -" & Host & " is subscribed.")) Then Return service
        ' Stopped before throwing so that the next test does not find it still running; the
        ' message carries the log for the cause.
        service.PerformAction(WindowServiceAction.Stop, True)
        Throw New Xunit.Sdk.XunitException("The listener did not subscribe: " & IO.File.ReadAllText(log))
    End Function

    ''' <summary>
    ''' Checks every 500 ms for up to 60 seconds, and once more after the deadline, so a condition
    ''' met during the last sleep still counts.
    ''' </summary>
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Now.AddSeconds(60)
        While Now < deadline
            If condition() Then Return True
            Threading.Thread.Sleep(500)
        End While
        Return condition()
    End Function

    ''' <summary>Creates a user under OU=Staff with ldapadd, as an administrator would; returns its name.</summary>
    Private Shared Function AddUserWithLdapadd() As String
        ' The last eight digits of the tick count make a fresh name per run; for example, ticks
        ' ending in 123456789 give lsn23456789, 11 characters, well within the 20 that a
        ' sAMAccountName may hold.
        Dim name As String = "lsn" & (Now.Ticks Mod 100000000).ToString()
        Dim ldapadd As New ProcessStartInfo("ldapadd", "-x -H ldap://" & Host & " -D """ & AdUser.Replace("\", "\\") & """ -w """ & AdPassword & """") With {.UseShellExecute = False, .RedirectStandardInput = True}
        ' The LDIF entry is written to standard input with LF line ends, and input is closed so
        ' that ldapadd reaches end of input and exits; exit code 0 means the entry was added.
        Using process As Process = Process.Start(ldapadd)
            process.StandardInput.Write("dn: CN=" & name & ",OU=Staff,DC=example,DC=test" & vbLf & "objectClass: user" & vbLf & "sAMAccountName: " & name & vbLf)
            process.StandardInput.Close()
            process.WaitForExit()
            Assert.Equal(0, process.ExitCode)
        End Using
        Return name
    End Function

    Private Shared Function ListenerLogs(ByVal condition As String, ByVal value As String) As DataTable
        Dim cn As SqlClient.SqlConnection = Nothing
        Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
        Try
            Dim rows As New DataTable()
            Using select_ As New SqlClient.SqlDataAdapter("SELECT * FROM [ADCT_Listener_Logs] WHERE " & condition, cn)
                select_.SelectCommand.Parameters.AddWithValue("@value", value)
                select_.Fill(rows)
            End Using
            Return rows
        Finally
            Database.CloseSQLCOnnection(cn)
        End Try
    End Function

    <Fact>
    Public Sub ListenerStoresAUserCreatedWithLdapaddAndWhoCreatedIt()
        Dim service As WindowsService = StartListener("audit@example.test")
        Try
            Dim name As String = AddUserWithLdapadd()
            Dim path As String = "CN=" & name & ",OU=Staff,DC=example,DC=test"
            ' Matches rows of one event ID whose description contains the new user's name, so rows
            ' left by other tests are ignored.
            Dim described = Function(id As String) ListenerLogs("[Event ID] = '" & id & "' AND [Description] LIKE @value", "%" & name & "%")
            ' Both events must be stored within the one wait.
            Assert.True(WaitFor(Function() described("4720").Rows.Count > 0 AndAlso described("5137").Rows.Count > 0), "no 4720 / 5137")
            Dim created As DataRow = described("4720").Rows(0)
            Assert.Equal(Host, created("Host Name"))
            Assert.Equal(AdUser, created("Change made by"))
            Assert.Equal("Microsoft-Windows-Security-Auditing", created("Source"))
            Assert.Equal("User Account Management", created("Category"))
            ' The stored change time must lie within two minutes of now.
            Assert.True(Math.Abs((CDate(created("Change made on")) - Now).TotalMinutes) < 2)
            ' The 4662 of the creation names the object and its attributes, and who wrote them (stored as the listener gets to it).
            Assert.True(WaitFor(Function() ListenerLogs("[Event ID] = '4662' AND [Object Path] = @value", path).Rows.Cast(Of DataRow).Any(Function(r) r("Change made by").ToString() = AdUser AndAlso r("Object Type").ToString() = "user" AndAlso r("Property Name").ToString() = "sAMAccountName")), "no 4662 of the creation")
        Finally
            service.PerformAction(WindowServiceAction.Stop, True)
        End Try
    End Sub

    <Fact>
    Public Sub AlertRuleForACreatedUserMailsItsRecipients()
        ' Two recipients in one string, separated by a semicolon, both of which must appear in the
        ' mail.
        Dim service As WindowsService = StartListener("alice@example.test; helpdesk@example.test")
        Try
            Dim name As String = AddUserWithLdapadd()
            Dim folder As String = MainWindowTests.Setting("SECURITY_SMTP_MAIL", "/tmp/security-mail")
            Dim mail As String = Nothing
            ' Each poll reads every .eml file the test SMTP server left in the folder and keeps
            ' the first one naming this user and the creation, so mail from earlier tests is
            ' skipped; after the wait, mail holds that message.
            Assert.True(WaitFor(Function()
                                    mail = IO.Directory.GetFiles(folder, "*.eml").Select(Function(f) IO.File.ReadAllText(f)).FirstOrDefault(Function(m) m.Contains(name) AndAlso m.Contains("A user account was created."))
                                    Return mail IsNot Nothing
                                End Function), "no alert mail")
            Assert.Contains("alice@example.test", mail)
            Assert.Contains("helpdesk@example.test", mail)
        Finally
            service.PerformAction(WindowServiceAction.Stop, True)
        End Try
    End Sub

    <Fact>
    Public Sub SnapshotWithEventLogCollectionTellsWhoChangedADescription()
        Dim service As WindowsService = StartListener("audit@example.test")
        Try
            Dim audit As New Pelvera.ADChangeTracker.Manager.Audit() With {.DomainName = "example.test", .HostName = Host, .UserName = AdUser, .Password = AdPassword,
                .AuditingScope = {"OU=Staff,DC=example,DC=test"}, .IncludeSubContainers = {True}, .IncludeGPOAuditing = False, .CollectEventLog = True}
            ' The first snapshot is the baseline, taken before the change; its progress callback
            ' does nothing.
            audit.Collect(Sub(title, detail) Return)
            Dim description As String = "Listened " & Now.Ticks
            MainWindowTests.ChangeDescription("bob", description)
            ' Waits until the listener has stored the 4662 of the change, so that the second
            ' snapshot can find who made it.
            Assert.True(WaitFor(Function() ListenerLogs("[Event ID] = '4662' AND [Property Name] = 'description' AND [Object Path] = @value", "CN=Bob Brown,OU=Staff,DC=example,DC=test").Rows.Count > 0), "no 4662 of the change")
            ' The second snapshot finds the changed description; the query below expects it to
            ' record the account that made the change.
            audit.Collect(Sub(title, detail) Return)
            Dim cn As SqlClient.SqlConnection = Nothing
            Assert.True(Database.OpenSQLConnection(Utilities.SQLDBName, cn))
            ' Changes are kept in a table named after the domain.
            Using change As New SqlClient.SqlCommand("SELECT [Change made by] FROM [example.test-ADCT_CH] WHERE [Property Name] = 'description' AND [New Value] = @value", cn)
                change.Parameters.AddWithValue("@value", description)
                Assert.Equal(AdUser, change.ExecuteScalar())
            End Using
            Database.CloseSQLCOnnection(cn)
        Finally
            service.PerformAction(WindowServiceAction.Stop, True)
        End Try
    End Sub

End Class
