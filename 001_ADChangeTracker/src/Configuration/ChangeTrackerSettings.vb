' Holds the options for one change-tracking task: whether and how to export, print and e-mail the
' report, the SMTP sender details, page setup and the scheduled task to create. The constructor
' fills in defaults, the wizard's step views fill in the user's choices, and
' CheckForChangesWizardForm reads the same instance on Finish. That form writes these values to
' ServerSettings.XML and saves the scheduled task. Public fields and properties are read and
' written directly, and nothing is validated here.
Namespace Configuration
Friend Class ChangeTrackerSettings

    ''' <summary>
    ''' Starts with _paperSize as Nothing. While it stays Nothing, SaveExportOptions stores False
    ''' for landscape and empty strings for every margin and paper field, and does not read
    ''' _margins.
    ''' </summary>
    Public PagesSetupInfo As PrintPageSettings

    ''' <summary>
    ''' Keeps page setup as raw printing values. SaveExportOptions writes the four margins as stored
    ''' and the paper size as its RawKind, Height and Width turned into strings.
    ''' </summary>
    Public Structure PrintPageSettings
        Friend _isLandscape As Boolean
        Friend _margins As System.Drawing.Printing.Margins
        Friend _paperSize As System.Drawing.Printing.PaperSize
        Friend _paperSourceName As String
    End Structure

    Public blnDeliveryOptionsSettingsLoaded As Boolean = False
    ''' <summary>
    ''' To notify ScheduleSettings Dialog as settings has already been loaded.
    ''' </summary>
    Public blnScheduleSettingsLoaded As Boolean = False

    ''' <summary>
    ''' Stays Nothing until it is assigned. FinishButton_Click saves a scheduled task only when it
    ''' is set, and SaveActiveDirectoryDataCollectorTask overwrites its TaskName and TaskParameters
    ''' from mstrTaskName before saving.
    ''' </summary>
    Public objScheduleInfo As ScheduledTaskSettings
    Public blnSMTPServerAlert As Boolean

    ''' <summary>
    ''' Both saves use this as their key. SaveExportOptions replaces the ServerSettings.XML rows
    ''' whose Task Name equals it, and it becomes the scheduled task's name and, wrapped in double
    ''' quotes, its parameter.
    ''' </summary>
    Public mstrTaskName As String = "ADChangeTracker-Auditing"
    ''' <summary>
    ''' Passed to CommonFunctions.SaveTask, and it decides whether Finish shows the created message
    ''' or the updated message.
    ''' </summary>
    Public mblnIsScheduleTaskEditMode As Boolean

    Private _isScheduleMode As Boolean
    Private _taskRunAs As String
    Private _scheduledText As String
    Private _smtpServerName As String
    Private _emailFromAddress As String
    Private _exportToTimeStampFolder As Boolean
    Private _exportReport As Boolean
    Private _printReport As Boolean
    Private _emailReport As Boolean
    Private _exportPath As String = ""
    Private _printerName As String = ""
    Private _exportFormat As String = ""
    Private _printSetup As String = ""
    Private _emailCanCompress As Boolean
    Private _emailAttachFormat As String = ""
    Private _emailToAddress As String = ""
    Private _emailSubjectText As String = ""
    Private _emailBodyText As String = ""

    Public Property SMTPServerName() As String
        Get
            Return _smtpServerName
        End Get
        Set(ByVal value As String)
            _smtpServerName = value
        End Set
    End Property

    Public Property EmailFromAddress() As String
        Get
            Return _emailFromAddress
        End Get
        Set(ByVal value As String)
            _emailFromAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Export Alert to file system.
    ''' </summary>
    Public Property ExportPath() As String
        Get
            Return _exportPath
        End Get
        Set(ByVal Value As String)
            _exportPath = Value
        End Set
    End Property

    Public Property ExportReport() As Boolean
        Get
            Return _exportReport
        End Get
        Set(ByVal value As Boolean)
            _exportReport = value
        End Set
    End Property

    Public Property ExportFormat() As String
        Get
            Return _exportFormat
        End Get
        Set(ByVal Value As String)
            _exportFormat = Value
        End Set
    End Property

    Public Property ExportToTimeStampFolder() As Boolean
        Get
            Return _exportToTimeStampFolder
        End Get
        Set(ByVal Value As Boolean)
            _exportToTimeStampFolder = Value
        End Set
    End Property

    Public Property PrintReport() As Boolean
        Get
            Return _printReport
        End Get
        Set(ByVal Value As Boolean)
            _printReport = Value
        End Set
    End Property

    Public Property PrinterName() As String
        Get
            Return _printerName
        End Get
        Set(ByVal Value As String)
            _printerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Email Alert
    ''' </summary>
    Public Property EmailReport() As Boolean
        Get
            Return _emailReport
        End Get
        Set(ByVal Value As Boolean)
            _emailReport = Value
        End Set
    End Property

    Public Property EMailToAddress() As String
        Get
            Return _emailToAddress
        End Get
        Set(ByVal Value As String)
            _emailToAddress = Value
        End Set
    End Property

    Public Property EMailSubjectText() As String
        Get
            Return _emailSubjectText
        End Get
        Set(ByVal Value As String)
            _emailSubjectText = Value
        End Set
    End Property

    Public Property EMailBodyText() As String
        Get
            Return _emailBodyText
        End Get
        Set(ByVal Value As String)
            _emailBodyText = Value
        End Set
    End Property

    Public Property EMailAttachFormat() As String
        Get
            Return _emailAttachFormat
        End Get
        Set(ByVal Value As String)
            _emailAttachFormat = Value
        End Set
    End Property

    Public Property EMailCanCompress() As Boolean
        Get
            Return _emailCanCompress
        End Get
        Set(ByVal Value As Boolean)
            _emailCanCompress = Value
        End Set
    End Property


    Public Property TaskRunAs() As String
        Get
            Return _taskRunAs
        End Get
        Set(ByVal value As String)
            _taskRunAs = value
        End Set
    End Property

    ''' <summary>
    ''' Scheduled report properties.
    ''' </summary>
    Public Property ScheduledText() As String
        Get
            Return _scheduledText
        End Get
        Set(ByVal value As String)
            _scheduledText = value
        End Set
    End Property

    Public Property ISScheduleMode() As Boolean
        Get
            Return _isScheduleMode
        End Get
        Set(ByVal value As Boolean)
            _isScheduleMode = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the defaults a new task starts with: export as HTML into the Export folder with a
    ''' time-stamp folder, and printing, exporting and e-mailing all switched off.
    ''' </summary>
    Public Sub New()
        _exportFormat = "HTML"
        _printReport = False

        ' The path is resolved once, when the object is built, and stored as a string, so a later
        ' change to that location is not seen by an existing instance.
        _exportPath = Pelvera.ADChangeTracker.Common.Product.CurrentPath("Export")

        _exportReport = False
        'use default printer.

        _printerName = String.Empty
        _printSetup = String.Empty

        _exportToTimeStampFolder = True

        ' E-mail is off, but the subject, body and HTML attachment format are filled in, so a user
        ' who turns e-mail on already has text to send.
        _emailReport = False
        _emailSubjectText = "Report generated by Active Directory Change Tracker(ADChangeTracker)"
        _emailBodyText = "Please find the attached report generated by ADChangeTracker."
        _emailAttachFormat = "HTML"

        ' An empty SMTP server name makes FinishButton_Click skip writing the SMTP settings,
        ' although the name is still stored in the export row.
        _emailFromAddress = ""
        _smtpServerName = ""

        _emailCanCompress = False
    End Sub
End Class
End Namespace
