Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Windows.Forms
Imports Pelvera.ADChangeTracker.Reporter

Public Class ReporterTests

    ''' <summary>
    ''' A set environment variable wins; otherwise the fallback lets the test run against local
    ''' defaults.
    ''' </summary>
    Private Shared Function Env(ByVal name As String, ByVal fallback As String) As String
        Return If(Environment.GetEnvironmentVariable(name), fallback)
    End Function

    ''' <summary>
    ''' Columns come from the "|"-separated list, and exactly one row is added, with values filling
    ''' the columns in order.
    ''' </summary>
    Private Shared Function Table(ByVal name As String, ByVal columns As String, ByVal ParamArray values() As Object) As DataTable
        Dim t As New DataTable(name)
        For Each c As String In columns.Split("|"c)
            t.Columns.Add(c)
        Next
        t.Rows.Add(values)
        Return t
    End Function

    Private Shared Function Words(ByVal text As String) As List(Of String)
        ' The text is split on every run of non-alphanumeric characters and empty pieces are
        ' dropped, for example "CN=jdoe,OU=Sales" gives CN, jdoe, OU, Sales.
        Return System.Text.RegularExpressions.Regex.Split(text, "[^A-Za-z0-9]+").Where(Function(w) w <> "").ToList()
    End Function

    Private Shared Sub WriteSettings(ByVal fileName As String, ByVal ParamArray tables() As DataTable)
        Dim ds As New DataSet()
        ds.Tables.AddRange(tables)
        ' All the given tables go into one DataSet, written as XML to the settings file, replacing
        ' whatever it held.
        ds.WriteXml(Product.ApplicationSettingsPath(fileName))
    End Sub

    ' The scheduled run behind the licence check, as its My.Application runs it: frmExporter on a message loop, where the
    ' window manager's Activated starts the work. For each format it reads the settings, snapshots the domain and exports
    ' the rows of [example.test-ADCT_CH]; the CSV run also prints them (the printer "PDF" writes ~/PDF) and mails them.
    <Fact>
    Public Sub ScheduledRunExportsPrintsAndMailsTheDomainChanges()
        ' Both evaluation flags are cleared before the run.
        Product.IsEvalVersion = False : blnIsEvalVersion = False
        Directory.CreateDirectory(Product.ApplicationSettingsPath(""))
        File.Delete(Product.ApplicationSettingsPath("USNSettings.xml"))
        Dim pwd As String = Env("SECURITY_SQL_PASSWORD", "Security#1")
        ' The server settings row below carries only the user name sa, and the password is
        ' registered here as a profile.
        Assert.True(ProfileManagerBase.AddProfile("sa", pwd))
        Dim sql As DataTable = Table("tblSQLServerSettings", "SQL Server Name|Authentication Mode|User Name", Env("SECURITY_SQL_SERVER", "127.0.0.1,14330"), "1", "sa")
        WriteSettings(Utilities.DOMAIN_SETTINGS_FILE_NAME, Table("tblDomainList", "Domain Name|Domain COntroller Name|Tracking Scope|User Name|GPO Tracking|Event Log Collection",
                                                                "example.test", Env("SECURITY_AD_HOST", "localhost"), "", "", "False", "False"))
        WriteSettings(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME, sql)
        Dim db As String = Utilities.SQLDBName, cn As SqlConnection = Nothing, ch As String = "example.test-ADCT_CH"
        ' The change table is either emptied or created, so after the insert it holds exactly the
        ' one row the report must show.
        If Not Database.DoesDatabaseExist(db) Then Assert.True(Database.CreateDatabase(db))
        Assert.True(Database.OpenSQLConnection(db, cn))
        If Database.DoesTableExistsInDatabase(cn, ch) Then Database.ExecuteQuery("DELETE FROM [" & ch & "]", cn) Else Database.ExecuteQuery("CREATE TABLE [" & ch & "]([Domain Name] nvarchar(25), [Host Name] nvarchar(255), [ReportGenerated Date] DateTime, [Object Name] nvarchar(255), [Object Path] nvarchar(4000), [Object Class] nvarchar(255), [Change Type] nvarchar(50),[Property Name] nvarchar(255),[Old Value] nvarchar(max),[New Value] nvarchar(max), [Change made by] nvarchar(255), [Change made on] DateTime)", cn)
        Dim cmd As New SqlCommand("INSERT INTO [" & ch & "] ([Object Name],[Object Path],[Object Class],[Change Type],[Property Name],[Old Value],[New Value],[Change made by],[Change made on]) VALUES (@n,@p,@c,@t,@pn,@o,@v,@by,@on)", cn)
        Dim values() As Object = {"jdoe", "CN=jdoe,OU=Regional Sales Representatives,OU=Sales,DC=example,DC=test", "user", "Modified", "description", "old text", "new text, long enough to wrap in its column of the printed page", "EXAMPLE\Administrator", Now}
        ' Parameter names come from the space-separated list in the same order as values: index 0
        ' binds @n to "jdoe" and index 6 binds @v to the long new value.
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@" & "n p c t pn o v by on".Split(" "c)(i), values(i))
        Next
        cmd.ExecuteNonQuery()
        Database.CloseSQLCOnnection(cn)

        ' started limits which PDFs count as printed by this run, and the GUID subject singles out
        ' this run's mail in a shared mail directory.
        Dim started As Date = Now, subject As String = "Scheduled report " & Guid.NewGuid().ToString("N")
        For Each format As String In {"CSV", "HTML", "XLS"}
            ' all is "True" only for CSV and fills both the Print and E-mail columns, so only the
            ' CSV run prints and mails.
            Dim outDir As String = Path.Combine(Path.GetTempPath(), "reporter-" & format), all As String = (format = "CSV").ToString()
            ' Clearing outDir lets Assert.Single see only the file this run writes.
            If Directory.Exists(outDir) Then Directory.Delete(outDir, True)
            ' A copy of sql is needed because a DataTable can belong to only one DataSet, and sql
            ' already joined one in the earlier WriteSettings. Adding it again would throw.
            WriteSettings(Utilities.OTHER_SERVER_SETTINGS_FILE_NAME, sql.Copy(), Table("tblTaskExportSettings",
                "Task Name|Export|Export Format|Export Path|Create Time Stamp Folder|Print|Printer|Page Height|E-mail|E-mail Format|To Address|From Address|Mail Subject|Mail Body Text|SMTP Server|Is Zip Format",
                "ADChangeTracker-Auditing", "True", format, outDir, "False", all, "", "", all, "CSV", "admin@example.test", "adct@example.test", subject, "See attached.", Env("SECURITY_SMTP_SERVER", "127.0.0.1:2525"), "False"))
            ' Without a window manager no Activated comes: the deadline closes the window and the checks below fail.
            Dim form As New frmExporter(), deadline As New Timer With {.Interval = 180000}
            ' Application.Run blocks until the form closes, and the timer makes sure it returns
            ' after at most 180 seconds.
            AddHandler deadline.Tick, Sub() form.Close()
            deadline.Start()
            Application.Run(form)
            deadline.Dispose()
            Dim files() As String = Directory.GetFiles(outDir, "Active Directory - Auditing(example.test)*")
            Assert.Single(files)
            Dim text As String
            If format = "XLS" Then
                ' The .xlsx file is a zip, so every entry's text is joined and the values are
                ' found whichever part holds them.
                Assert.EndsWith(".xlsx", files(0).ToLowerInvariant())
                Using zip As ZipArchive = ZipFile.OpenRead(files(0))
                    text = String.Join("", zip.Entries.Select(Function(e) New StreamReader(e.Open()).ReadToEnd()))
                End Using
            Else
                text = File.ReadAllText(files(0))
            End If
            Assert.Contains(CStr(values(1)), text)
            Assert.Contains(CStr(values(6)), text)
        Next
        ' Single fails unless exactly one .eml contains this run's subject. The attachment name
        ' then confirms that the CSV export was mailed.
        Dim mail As String = Directory.GetFiles(Env("SECURITY_SMTP_MAIL", "/tmp/security-mail"), "*.eml").Select(Function(f) File.ReadAllText(f)).Single(Function(m) m.Contains(subject))
        Assert.Contains("admin@example.test", mail)
        Assert.Contains("filename=""Active Directory - Auditing(example.test).CSV""", mail)
        ' cups-pdf writes the printed pages to ~/PDF of the printing user a moment after the job is queued (Mono names every job "Untitled").
        Dim pdfDir As String = Env("SECURITY_PDF_DIR", Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF"))
        ' The words of the printed page (pdftotext), with the hyphens that wrap words across lines taken out.
        Dim printed As Func(Of List(Of String)) = Function()
                                                      ' The newest PDF written since started is picked. An
                                                      ' empty list means none has appeared yet.
                                                      Dim pdf As String = If(Directory.Exists(pdfDir), Directory.GetFiles(pdfDir, "*.pdf").Where(Function(f) File.GetLastWriteTime(f) >= started).OrderBy(Function(f) File.GetLastWriteTime(f)).LastOrDefault(), Nothing)
                                                      If pdf Is Nothing Then Return New List(Of String)
                                                      Dim pdftotext As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                                                      ' With "-", pdftotext writes the text to standard
                                                      ' output. Removing "-" plus a newline rejoins words
                                                      ' that were hyphenated across lines.
                                                      Return Words(pdftotext.StandardOutput.ReadToEnd().Replace("-" & vbLf, ""))
                                                  End Function
        ' The check is repeated up to 100 times with 300 ms between tries, about 30 seconds, until
        ' the printed page contains "Report".
        For i As Integer = 1 To 100
            If printed().Contains("Report") Then Exit For
            Threading.Thread.Sleep(300)
        Next
        Dim page As List(Of String) = printed()
        Assert.True(page.Contains("Report"), "no PDF printed into " & pdfDir)
        ' Each cell is printed whole, wrapped in its column: the long path's and value's words all stand, in order.
        For Each cell As String In {CStr(values(1)), CStr(values(6))}
            Dim at As Integer = 0
            For Each word As String In Words(cell)
                ' Each search starts just past the previous match, so the words must appear in
                ' order. A miss gives -1 + 1 = 0 and fails the assert.
                at = page.IndexOf(word, at) + 1
                Assert.True(at > 0, "'" & word & "' of '" & cell & "' is not printed: " & String.Join(" ", page))
            Next
        Next
    End Sub

End Class
