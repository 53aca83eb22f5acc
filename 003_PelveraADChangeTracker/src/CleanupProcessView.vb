' Runs the uninstall cleanup on a worker thread and shows its progress on this page. Start
' disables the wizard's Cancel, Finish and Back buttons through the navigator, then launches
' DoCleanup on a new thread. DoCleanup first removes the product's scheduled task, then stored
' credentials, the optional SQL database and the application data folder; each step is gated by
' flags in the shared CleanupSettings. Status text is raised as the ProcessStatusUpdate event,
' which this view handles itself through updatableObject and marshals to the UI thread. When
' cleanup ends, Finish is re-enabled and the wizard form's Finish is called.
Imports System.Threading
Imports System.Data
Imports System.IO
Imports Pelvera.Windows.Management
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.Logging
Class CleanupProcessView
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition _
    , Pelvera.Windows.Application.UI.IProcessStatusUpdatable

#Region " Private Members "

    Private m_CleanupSettings As CleanupSettings
    Private CleanupWizard As CleanupWizardForm
    ''' <summary>
    ''' The three navigation flags start True. Start clears all of them, and DoCleanup later
    ''' restores only _SupportsFinish.
    ''' </summary>
    Private _SupportsCancel As Boolean = True
    Private _SupportsFinish As Boolean = True
    Private _SupportsBack As Boolean = True
    ''' <summary>
    ''' Set to Me in the constructor, so WithEvents routes this view's own ProcessStatusUpdate event
    ''' to Update_ProcessStatus.
    ''' </summary>
    Private WithEvents updatableObject As Pelvera.Windows.Application.UI.IProcessStatusUpdatable

#End Region

#Region " Constructors "


    Friend Sub New(ByVal titleText As String, ByVal cleanupSettings As Pelvera.ADChangeTracker.CleanupSettings, ByVal cwForm As CleanupWizardForm)
        MyBase.New(titleText)

        updatableObject = Me
        m_CleanupSettings = cleanupSettings
        CleanupWizard = cwForm

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " IWizardViewTransition Members "

    Public ReadOnly Property SupportsCancel() As Boolean Implements _
        Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return _SupportsCancel
        End Get
    End Property
    Public ReadOnly Property SupportsFinish() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return _SupportsFinish
        End Get
    End Property
    Public ReadOnly Property SupportsBack() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return _SupportsBack
        End Get
    End Property
    Public ReadOnly Property SupportsNext() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            ' Next is never offered, because this page ends the wizard.
            Return False
        End Get
    End Property
    Public ReadOnly Property ValidateOnBack() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Public Members " ' Declaration of all the events, methods and functions forming the public interface of this class

    Public Sub Start()
        'Starts the thread 
        Try
            CleanupProgress.Visible = True
            _SupportsCancel = False
            _SupportsFinish = False
            _SupportsBack = False
            'Notify Wizard Form to disable the Controls
            Navigator.SendInvalidateRequest(Me)
            Me.Refresh()
            'Start the Cleanup Process as a thread
            Dim myThread As Threading.Thread = New Threading.Thread(AddressOf DoCleanup)
            myThread.Start()
        Catch ex As Exception
            ' This catch only covers failures while setting up and starting the thread on the UI
            ' thread. Exceptions inside DoCleanup are not seen here.
            Dim innerExceptionText As String = String.Empty
            If Not ex.InnerException Is Nothing Then
                innerExceptionText = vbNewLine & vbNewLine & ex.InnerException.Message
            End If
            MessageBox.Show(ex.Message & innerExceptionText, "ADChangeTracker Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Public Sub DoCleanup()
        'Does the cleanup task 
        Try
            ' Scheduled-task removal runs before the data cleanup. Each method catches and logs
            ' its own errors and returns a flag instead of throwing.
            Dim retValue As Boolean = CleanScheduledTasks()
            retValue = CleanTaskEntries()


        Catch ex As Exception
            Throw New ApplicationException("Could not complete the cleanup process", ex)
        Finally
            'Notify Wizard to Enable Finish button
            _SupportsFinish = True
            CleanupWizard.Finish()
        End Try
    End Sub

    Public Function CleanScheduledTasks() As Boolean
        'Removes Scheduled Tasks created by the product
        Dim ScheduleHandler As Object
        Dim retValue As Boolean = True
        Dim sTaskName As String = String.Empty
        Try
            ' With the values written by the options page, both flags equal the full-cleanup
            ' choice, so an uninstall-only run skips this block.
            If m_CleanupSettings.CleanupScheduleTasks = True Or m_CleanupSettings.CleanupWorkerFiles = True Then
                'Delete Scheduled Tasks
                OnProcessStatusUpdate("Cleaning up scheduled tasks...")
                ' A late-bound COM object. ScheduleHandle and DeleteTask are resolved at run time,
                ' not at compile time.
                ScheduleHandler = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
                ScheduleHandler.ScheduleHandle = "ADCTScheduleMgrLIB_1286"

                Try
                    sTaskName = Trim("ADChangeTracker-Auditing")
                    If Not String.IsNullOrEmpty(sTaskName) Then
                        ' The scheduling settings are given the same ProgID and handle string as
                        ' the COM object before the existence and running checks query them.
                        Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.AssociateProductScheduleHandle("ADCTSCHEDULEMGR.JobScheduler", "ADCTScheduleMgrLIB_1286")
                        Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.ScheduleTaskRunnerAbsolutePath = Application.StartupPath & "\ADChangeTrackerTaskCleaner.exe"
                        If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(sTaskName, False) Then
                            ' A task that is currently running is left in place. No message is
                            ' shown and retValue stays True.
                            If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskRunning(sTaskName) = False Then
                                OnProcessStatusUpdate(String.Format("Deleting scheduled task '{0}'", sTaskName))
                                ScheduleHandler.DeleteTask(sTaskName)
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' The inner catch logs the task name. The outer catch below handles failures
                    ' before that point, such as CreateObject.
                    retValue = False
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", sTaskName, ex.Message)
                End Try
            End If
        Catch ex As Exception
            retValue = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", ex.Message)
        End Try

        Return retValue
    End Function
    ''' <summary>
    ''' Rebuilds the passed table's columns for the "Task Main" layout. SetPowerReportHeader("Task
    ''' Main", dt) leaves dt with 11 typed columns. Any other name sets the caller's variable to
    ''' Nothing through ByRef, and a Nothing table is only logged.
    ''' </summary>
    Public Sub SetPowerReportHeader(ByVal SettingsName As String, ByRef SettingsDataTable As DataTable)
        'Sets the header for the Datatable for each entry

        Try


            If SettingsDataTable Is Nothing Then
                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.CleanupProcessView", "SetReportHeader", "DataTable Is Nothing")
                Exit Sub
            End If
            ' Existing columns are cleared first, so calling this again on the same table does not
            ' add duplicate columns.
            SettingsDataTable.Columns.Clear()
            Select Case SettingsName
                Case "Task Main"
                    SettingsDataTable.Columns.Add("Product Version", Type.GetType("System.String"))
                    SettingsDataTable.Columns.Add("Report Type", Type.GetType("System.Int32"))
                    SettingsDataTable.Columns.Add("Task Name", Type.GetType("System.String"))
                    SettingsDataTable.Columns.Add("Task User Name", Type.GetType("System.String"))
                    SettingsDataTable.Columns.Add("Parent Task Name", Type.GetType("System.String"))
                    SettingsDataTable.Columns.Add("Created Date", Type.GetType("System.String"))
                    SettingsDataTable.Columns.Add("Modified Date", Type.GetType("System.String"))
                    SettingsDataTable.Columns.Add("Retainforruns", Type.GetType("System.Boolean"))
                    SettingsDataTable.Columns.Add("Maintain task history for runs", Type.GetType("System.Int32"))
                    SettingsDataTable.Columns.Add("Retainfordays", Type.GetType("System.Boolean"))
                    SettingsDataTable.Columns.Add("Maintain task history for days", Type.GetType("System.Int32"))
                Case Else
                    SettingsDataTable = Nothing
            End Select
        Catch ex As Exception
            Utilities.WriteToLog("CleanupProcessView", "SetPowerReportHeader", ex.Message, 0L, "")

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Runs only when CleanupWorkerFiles is set. The order is: optional database drop, SQL user
    ''' credential, profile credentials, error log, files, subfolders, and finally the folder
    ''' itself. The first exception skips every later step and returns False.
    ''' </summary>
    Public Function CleanTaskEntries()

        Dim XMLFilePath As String
        Dim sSQLServer As String
        Dim sSQLUserName As String
        Dim sSQLPassword As String
        Dim sAuthenticationMode As Utilities.SQLServerAuthenticationModeEnum



        Dim iCount As Integer
        Dim FilePart As String
        Dim FileArray() As String

        If m_CleanupSettings.CleanupWorkerFiles = True Then
            Try

                OnProcessStatusUpdate("Deleting Report settings information...")


                'Delete schedule Files 
                FilePart = ""
                ' With an empty part, Product.CurrentPath yields the folder that is emptied and
                ' removed below.
                XMLFilePath = Product.CurrentPath(FilePart)

                If m_CleanupSettings.DeleteSQLDB Then
                    If Database.DoesDatabaseExist(Utilities.SQLDBName) Then
                        Database.DeleteDataBase(Utilities.SQLDBName)
                    End If
                End If

                ' These are cleared before the ByRef call, so they hold empty strings if the call
                ' does not set them.
                sSQLServer = ""
                sSQLUserName = ""
                sSQLPassword = ""

                If Utilities.GetSQLServerSettingsFromXML(sSQLServer, sAuthenticationMode, sSQLUserName, sSQLPassword) Then
                    ' The stored profile named after the SQL user is removed only in SQL Server
                    ' authentication mode. Other modes leave credentials in place.
                    If sAuthenticationMode = Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL Then
                        If StoredCredential.Exists(sSQLUserName, StoredCredentialType.Windows) Then
                            StoredCredential.Delete(sSQLUserName, StoredCredentialType.Windows)
                        End If
                    End If
                End If


                Dim dtProfilesDescription As DataRowCollection = GetProfilesDescriptionFromXML()

                If Not dtProfilesDescription Is Nothing Then
                    For iCount = 0 To dtProfilesDescription.Count - 1
                        ' Profile names are trimmed before both the existence check and the
                        ' delete, so a stored value " Audit " is looked up as "Audit".
                        If StoredCredential.Exists(Trim(dtProfilesDescription.Item(iCount)("Profile Name").ToString()), StoredCredentialType.Windows) Then
                            Pelvera.Windows.Management.StoredCredential.Delete(Trim(dtProfilesDescription.Item(iCount)("Profile Name").ToString()), StoredCredentialType.Windows)
                        End If
                    Next
                End If
                If (File.Exists(XMLFilePath & "\ADChangeTrackerErrorLog.Log")) Then
                    File.Delete(XMLFilePath & "\ADChangeTrackerErrorLog.Log")
                End If
                If (Directory.Exists(XMLFilePath)) Then
                    ' Top-level files go first. Subfolders are then removed recursively.
                    FileArray = Directory.GetFiles(XMLFilePath, "*.*")
                    For Each FilePart In FileArray
                        File.Delete(FilePart)
                    Next
                    FileArray = Directory.GetDirectories(XMLFilePath, "*", SearchOption.AllDirectories)
                    For Each FilePart In FileArray
                        ' AllDirectories also lists nested folders. For A and A\B, deleting A
                        ' recursively removes A\B too, so this check skips the entry that is
                        ' already gone.
                        If Directory.Exists(FilePart) Then
                            Directory.Delete(FilePart, True)
                        End If
                    Next

                    If Directory.Exists(XMLFilePath) Then
                        ' This delete is non-recursive. If anything is left in the folder it
                        ' throws, which the catch turns into a False result.
                        Directory.Delete(XMLFilePath, False)
                    End If
                End If


                Return True

            Catch ex As Exception
                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanTaskEntries", ex.Message)
                Return False
            Finally
                ' The working directory is reset to the desktop whether the cleanup succeeded or
                ' failed, so it does not point into the deleted folder.
                System.Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

            End Try
        End If
    End Function


#End Region

#Region " Event Handling Functions " ' Declaration of all the event handling functions for the subscribed events

    Public Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStatusUpdateEventArgs) Implements Pelvera.Windows.Application.UI.IProcessStatusUpdatable.ProcessStatusUpdate

    Public Sub OnProcessStatusUpdate(ByVal statusText As String)
        RaiseEvent ProcessStatusUpdate(Me, New Pelvera.Windows.Application.UI.ProcessStatusUpdateEventArgs(statusText))
    End Sub

    ''' <summary>
    ''' Same as the single-argument overload, but also passes a completion percentage for the
    ''' progress bar.
    ''' </summary>
    Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer)
        RaiseEvent ProcessStatusUpdate(Me, New Pelvera.Windows.Application.UI.ProcessStatusUpdateEventArgs(statusText, percentageCompleted))
    End Sub

    Private Sub Update_ProcessStatus(ByVal sender As Object, _
    ByVal e As Pelvera.Windows.Application.UI.ProcessStatusUpdateEventArgs) Handles updatableObject.ProcessStatusUpdate
        ' When called from the worker thread, the handler re-runs itself on the UI thread through
        ' the synchronous Invoke. The worker waits until the label has been updated. This only
        ' happens once the handle exists.
        If Me.InvokeRequired AndAlso Me.IsHandleCreated Then
            Me.Invoke(New Action(Of Object, Pelvera.Windows.Application.UI.ProcessStatusUpdateEventArgs)(AddressOf Update_ProcessStatus), sender, e)
            Return
        End If
        CleanupProcessLabel.Text = e.StatusText
        CleanupProcessLabel.Refresh()
        CleanupProgress.Value = e.PercentageCompleted
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns the rows of tblProfileDescription read from ProfileDescription.XML. It returns
    ''' Nothing when the file is missing, the table is absent or empty, or reading fails, and logs
    ''' the error in that last case.
    ''' </summary>
    Private Function GetProfilesDescriptionFromXML() As DataRowCollection
        'Returns the rows read from the ProfileDescription XML file
        Dim profilesDescriptionDS As DataSet = New DataSet
        Dim dtProfilesDescription As DataTable = New DataTable("tblProfileDescription")

        Dim SettingFileName As String = String.Empty
        GetProfilesDescriptionFromXML = Nothing
        Try
            ' SettingFileName is always empty at this point, so the application settings path is
            ' always used.
            If String.IsNullOrEmpty(SettingFileName) Then
                SettingFileName = Product.ApplicationSettingsPath("ProfileDescription.XML")
            End If

            dtProfilesDescription.Columns.Clear()
            dtProfilesDescription.Columns.Add("Profile Name", Type.GetType("System.String"))
            dtProfilesDescription.Columns.Add("Description", Type.GetType("System.String"))

            If System.IO.File.Exists(SettingFileName) Then
                profilesDescriptionDS.ReadXml(SettingFileName)
                ' This replaces the locally built two-column table with the table loaded from the
                ' XML, so the columns added above do not shape the result.
                dtProfilesDescription = profilesDescriptionDS.Tables("tblProfileDescription")

                If Not dtProfilesDescription Is Nothing AndAlso dtProfilesDescription.Rows.Count > 0 Then
                    GetProfilesDescriptionFromXML = dtProfilesDescription.Rows()
                End If

            End If

        Catch ex As Exception
            Utilities.WriteToLog("CleanupProcessView", "GetProfilesDescriptionFromXML", ex.Message, 0L, "")
            GetProfilesDescriptionFromXML = Nothing
        Finally
            If Not dtProfilesDescription Is Nothing Then
                dtProfilesDescription.Dispose()
                profilesDescriptionDS.Dispose()
            End If


        End Try
    End Function

#End Region
End Class
