' Gathers declarations used across the application: a string lookup, a Win32 input check, grid
' cell colours, enums for actions, settings and wizard modes, the export options structure,
' interfaces for credentials and change notification, and fixed message and status strings.
' Nothing here runs on its own.
Imports Pelvera.ADChangeTracker.Manager
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel
Imports Pelvera.Windows.Management

Namespace Configuration
Module SharedDefinitions
    ''' <summary>
    ''' Declared without a value, so it is Nothing until some code assigns a dictionary.
    ''' </summary>
    Friend StringLookup As Dictionary(Of String, String)

    ''' <summary>
    ''' Win32 GetInputState returns nonzero when mouse or keyboard input is waiting in the calling
    ''' thread's queue.
    ''' </summary>
    Public Declare Function GetInputState Lib "user32" () As Integer
    Public giActiveWindowsCount As Int16

    ''' <summary>
    ''' Public fields, not constants, so any code can change these colours for all later readers.
    ''' </summary>
    Public CELL_HIGHLIGHT_BACK_COLOR As Color = Color.Yellow
    Public CELL_DEFAULT_BACK_COLOR As Color = SystemColors.Window

#Region "Enumerations"
    ''' <summary>
    ''' Powers of two, so values combine with Or; for example, Add Or Edit = 5. Unknown is -1 with
    ''' all bits set, so testing it with And matches every flag.
    ''' </summary>
    Friend Enum ObjectAction
        Add = 1
        Remove = 2
        Edit = 4
        ShowProperties = 8
        Unknown = -1
    End Enum

    Friend Enum ColumnSizeMode
        DefaultEnhance = 1
        DefaultEnhanceWithScrollBars = 2
        ColumnSizeToBeDefined = 3
    End Enum

    ''' <summary>
    ''' Also bit flags (SQLSettings Or AlertSettings = 10). SettingsCategory numbers AlertSettings
    ''' as 2, not 8, so converting one enum to the other by value gives a different member.
    ''' </summary>
    Friend Enum SettingsSection
        DomainSettings = 1
        SQLSettings = 2
        SMTPServerSettings = 4
        AlertSettings = 8
    End Enum

    Friend Enum SettingsCategory
        DomainSettings = 1
        AlertSettings = 2
    End Enum

    Public Enum ReportViewAction
        ShowExportDialog = 0
        ShowReportViewWindow = 1
    End Enum

    Public Enum WizardMode
        EditWizardMode = 1
        NewWizardMode = 2
        UnknownWizardMode = -1
    End Enum
#End Region

    ''' <summary>
    ''' A value type: assigning it copies the fields, but Margins and PaperSize are classes, so the
    ''' copies share those objects.
    ''' </summary>
    Public Structure ReportExportOptions
        Public blnExportToTimeStampFolder As Boolean
        Public blnExport As Boolean
        Public blnPrint As Boolean
        Public blnEMail As Boolean
        Public strExportPath As String
        Public strPrinterName As String
        Public strExportFormat As String
        Public blnCanCompress As Boolean
        Public strAttachmentFormat As String
        Public strToAddress As String
        Public strSubjectText As String
        Public strBodyText As String
        Public strEmailFromAddress As String
        Public strSMTPServerName As String
        Friend PrintPreviewEnabled As Boolean
        Friend PageMargins As System.Drawing.Printing.Margins
        Friend SelectedPaperSize As System.Drawing.Printing.PaperSize
        Friend ReportTitle As String
    End Structure

    Friend Interface ICredentialProvider
        Function IsDifferentCredentialsProvided() As Boolean
        Function OverrideAffectedCredentials(ByVal Password As String, ByVal DCInputOption As DomainControllerNameInputOptionEnum) As Boolean
        Function ReturnExistingCredentials(ByRef UserName As String, ByRef Password As String) As Boolean
        'The user name will be updated with existing Credentials if exists.
        Function GetOverrideAlertMessage(ByVal OverrideText As String, ByVal UseExistingText As String) As String
    End Interface

    Friend Interface IDomainControllerTracker
        ''' <summary>
        ''' Write-only, so implementers receive the list but callers cannot read it back.
        ''' </summary>
        WriteOnly Property AlreadyConnectedDCs() As List(Of String)
    End Interface

    Friend Interface IConnectionChangeListener
        Sub CheckForChanges(ByVal FinalConnectionDetails As List(Of ConnectionManagerDetails))
    End Interface

    Friend Interface IListenerMissionObserver
        Sub CheckForChanges(ByVal FinalListenerMissionDetails As List(Of ListenerMissionSettings))
    End Interface

    Public Const DESC_SELECT_OBJECT As String = "There are no items to show in this view." & vbCrLf & _
                                  "Select a domain and select any of the child objects under the selected domain."
    Public Const SCHEDULE_TASK_NOT_STARTED As String = "SCHED_S_TASK_HAS_NOT_RUN"
    Public Const SCHEDULE_TASK_RUNNING As String = "SCHED_S_TASK_RUNNING"

    Public Const ALL_FIELDS As String = "Any Field"

    Public Const NO_SEARCH_TEMPLATE_AVAILABLE As String = "No templates configured, Please click New to create a search template."
End Module
End Namespace
