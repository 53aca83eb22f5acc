Imports System.Data.SqlClient

''' <summary>
''' Drives ADChangeTrackerTaskCleaner's wizard (options page, then Finish on the process page) against the SQL Server
''' stand-in (SECURITY_SQL_SERVER, sa / Security#1) and the scheduler stand-in. It works in the product's data folder.
''' </summary>
Public Class CleanupWizardTests
    Private Const TaskName As String = "ADChangeTracker-Auditing"
    ''' <summary>
    ''' The environment variable wins when set; otherwise the local port is used, for SQL checks and
    ''' for the settings file alike.
    ''' </summary>
    Private ReadOnly sqlServer As String = If(Environment.GetEnvironmentVariable("SECURITY_SQL_SERVER"), "127.0.0.1,14330")
    ''' <summary>
    ''' The product's data folder. The clean-up-all test expects it empty or gone afterwards.
    ''' </summary>
    Private ReadOnly dataFolder As String = Product.CurrentPath("")

    ''' <summary>A database, SQL settings with the sa profile, a scheduled task and a file in the data folder.</summary>
    Public Sub New()
        Dim settings As New DataSet()
        Dim table As DataTable = settings.Tables.Add("tblSQLServerSettings")
        table.Columns.Add("SQL Server Name")
        table.Columns.Add("Authentication Mode")
        table.Columns.Add("User Name")
        ' Authentication Mode "1" is the value that SettingsTests reads back as SQL
        ' authentication.
        table.Rows.Add(sqlServer, "1", "sa")
        Directory.CreateDirectory(Product.ApplicationSettingsPath(""))
        settings.WriteXml(Product.ApplicationSettingsPath("ServerSettings.XML"))
        ' The sa password is stored as a profile, so the cleaner can connect; clean-up-all is
        ' expected to remove this profile.
        ProfileManagerBase.AddProfile("sa", "Security#1")
        ' A file in the data folder, so clean-up-all has data to delete.
        File.WriteAllText(Product.CurrentPath("ADChangeTrackerErrorLog.Log"), "log")
        ' xUnit builds a new instance for each test, so the database and task are made again
        ' before every test when missing.
        If Not DatabaseExists() Then Master("CREATE DATABASE [" & Utilities.SQLDBName & "]")
        Dim scheduler As New ADCTSCHEDULEMGR.JobScheduler()
        If Not TaskExists() Then scheduler.AddTask(TaskName)
        ' The program path is set whether the task is new or already existed.
        scheduler.EditTask(TaskName).ApplicationName = Product.ProgramFilePath("ADChangeTrackerReporter.Exe")
        scheduler.SaveTask()
        ' CleanupProcessView ends by making the Desktop the current directory.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
    End Sub

    <Fact>
    Public Sub CleanupAllWithDatabaseDropsDatabaseTaskProfileAndData()
        RunWizard("optCleanupAll", True)
        Assert.False(DatabaseExists())
        Assert.False(TaskExists())
        Assert.False(ProfileManagerBase.IsProfileExists("sa"))
        Assert.Empty(If(Directory.Exists(dataFolder), Directory.GetFileSystemEntries(dataFolder), New String() {}))
    End Sub

    <Fact>
    Public Sub UninstallOnlyKeepsDatabaseTaskAndData()
        RunWizard("optOnlyUninstall", False)
        Assert.True(DatabaseExists(), "database")
        Assert.True(TaskExists(), "task")
        Assert.True(File.Exists(Product.ApplicationSettingsPath("ServerSettings.XML")), "settings")
    End Sub

    Private Sub RunWizard(ByVal optionName As String, ByVal deleteDatabase As Boolean)
        ' As under a debugger on Windows: a window touched from the clean-up thread throws.
        Control.CheckForIllegalCrossThreadCalls = True
        ' The wizard type is not public, so it is found by name and created with nonPublic set to
        ' True.
        Dim wizard As Form = Activator.CreateInstance(GetType(Pelvera.ADChangeTracker.CleanupSettings).Assembly.GetType("Pelvera.ADChangeTracker.CleanupWizardForm"), True)
        wizard.Show()
        ' Lets the handlers queued by Show run before controls are set.
        Application.DoEvents()
        ' Searches all nested controls; indexing (0) throws when no control has that name.
        Dim find = Function(name As String) wizard.Controls.Find(name, True)(0)
        CType(find(optionName), RadioButton).Checked = True
        CType(find("chkDeleteSQLDB"), CheckBox).Checked = deleteDatabase
        CType(find("NextButton"), Button).PerformClick()
        ' After Next, the clean-up label must sit on the process page, or Finish would click
        ' another page.
        Assert.Equal("CleanupProcessView", find("CleanupProcessLabel").Parent.Name)
        CType(find("FinishButton"), Button).PerformClick()
        Dim deadline As DateTime = DateTime.Now.AddSeconds(60)
        ' Finish starts the clean-up; messages are pumped until the wizard hides, or for 60
        ' seconds.
        While wizard.Visible AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.False(wizard.Visible, "the wizard did not close after Finish")
    End Sub

    Private Function TaskExists() As Boolean
        Try
            ' Job throws FileNotFoundException for a missing task; any other exception fails the
            ' test.
            Call New ADCTSCHEDULEMGR.JobScheduler().Job(TaskName)
            Return True
        Catch ex As FileNotFoundException
            Return False
        End Try
    End Function

    Private Function DatabaseExists() As Boolean
        Return Master("SELECT COUNT(*) FROM sys.databases WHERE name = @name") > 0
    End Function

    Private Function Master(ByVal sql As String) As Integer
        Using connection As New SqlConnection("Data Source=" & sqlServer & ";Initial Catalog=master;User ID=sa;Password=Security#1")
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.Parameters.AddWithValue("@name", Utilities.SQLDBName)
                ' ExecuteScalar gives Nothing for CREATE DATABASE, and Convert.ToInt32 turns that
                ' into 0.
                Return Convert.ToInt32(command.ExecuteScalar())
            End Using
        End Using
    End Function
End Class
