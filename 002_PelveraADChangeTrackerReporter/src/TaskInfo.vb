' Holds every setting one auditing report run needs as plain get/set properties over private
' fields, with no checks or logic of its own. The caller sets the domain, credential and scope
' members. GetExportSettingsFromXML in mFunctions writes the export, print, page-setup and e-mail
' members from the settings file, through the public properties and the PagesSetupInfo field. Page
' setup is kept in a nested structure rather than in separate properties, so its members are read
' and written as a group through one field.
Imports Pelvera.ADChangeTracker.Common
Imports System.Drawing.Printing

'=========================
'Objects Used :
'           Auditing Scope Information 
'           Page Setup Info
'=========================
''' <summary>
''' Settings for one auditing report task: the domain and credentials to use, the auditing scope,
''' and how the report is exported, printed and e-mailed. GetExportSettingsFromXML fills the
''' delivery members from ServerSettings.XML.
''' </summary>
Public Class TaskInfo
    Private _DomainTable As DataTable
    ''' <summary>
    ''' Fixed at this value: the class exposes it only through the read-only TaskName property and
    ''' nothing here reassigns it, so every instance reports the same task name.
    ''' </summary>
    Private _TaskName As String = "ADChangeTracker-Auditing"

#Region " Public variables "
    Private _TaskDomainName As String
    Private _DomainControllerName As String

    ''' <summary>
    ''' _AuditingScope and _IncludeSubContainer carry the same two pieces of data that
    ''' AuditingScopeInfo pairs, but as separate arrays. Nothing in this class ties their lengths or
    ''' order together, so code that changes one must keep the other in step.
    ''' </summary>
    Private _AuditingScope() As String
    Private _IncludeSubContainer() As Boolean
    Private _IncludeGPOAuditing As Boolean
    Private _EventLogCollection As Boolean

    Private _UserName As String
    Private _Password As String
    ''' <summary>
    ''' A public field rather than a property because PageSettingsInfo is a structure: a property
    ''' getter would hand back a copy, and assignments such as .PagesSetupInfo._IsLandscape = ... in
    ''' GetExportSettingsFromXML would not compile. Its _Margins and _PaperSize stay Nothing until a
    ''' settings row with a non-empty page height is loaded.
    ''' </summary>
    Public PagesSetupInfo As PageSettingsInfo

    ''' <summary>
    ''' Groups one scope string with its sub-container flag; its Friend fields are visible only
    ''' inside this assembly.
    ''' </summary>
    Structure AuditingScopeInfo
        Friend _IncludeSubContainer As Boolean
        Friend _AuditingScope As String
    End Structure

    ''' <summary>
    ''' Printing layout for the report, filled field by field from the page columns of the task
    ''' export settings.
    ''' </summary>
    Structure PageSettingsInfo
        Friend _IsLandscape As Boolean
        Friend _Margins As Printing.Margins
        Friend _PaperSize As Printing.PaperSize
        Friend _PaperSourceName As String
    End Structure

#End Region

#Region " Public Properties "
    Public Property DomainTable() As DataTable
        Get
            Return _DomainTable
        End Get
        Set(ByVal Value As DataTable)
            _DomainTable = Value
        End Set
    End Property

    Public ReadOnly Property TaskName() As String
        Get
            Return _TaskName
        End Get
    End Property

    Public Property DomainName() As String
        Get
            Return _TaskDomainName
        End Get
        Set(ByVal Value As String)
            _TaskDomainName = Value
        End Set
    End Property

    Public Property DomainControllerName() As String
        Get
            Return _DomainControllerName
        End Get
        Set(ByVal Value As String)
            _DomainControllerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Get returns the stored array reference itself, not a copy, so a caller that edits an element
    ''' also changes this task's scope; the same holds for IncludeSubContainers.
    ''' </summary>
    Public Property AuditingScope() As String()
        Get
            Return _AuditingScope
        End Get
        Set(ByVal Value As String())
            _AuditingScope = Value
        End Set
    End Property

    Public Property IncludeSubContainers() As Boolean()
        Get
            Return _IncludeSubContainer
        End Get
        Set(ByVal Value As Boolean())
            _IncludeSubContainer = Value
        End Set
    End Property

    Public Property IncludeGPOAuditing() As Boolean
        Get
            Return _IncludeGPOAuditing
        End Get
        Set(ByVal Value As Boolean)
            _IncludeGPOAuditing = Value
        End Set
    End Property

    Public Property EventLogCollection() As Boolean
        Get
            Return _EventLogCollection
        End Get
        Set(ByVal Value As Boolean)
            _EventLogCollection = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property
#End Region


#Region " Export Reports Variables "
    Private _IsZip As Boolean
    Private _ExportPath As String
    ''' <summary>
    ''' _ExportReport, _PrintReport and _EmailReport default to False until GetExportSettingsFromXML
    ''' finds a settings row that sets them.
    ''' </summary>
    Private _ExportReport As Boolean
    Private _ExportFormat As String
    Private _CreateTimeStampFolder As Boolean
    Private _PrintReport As Boolean
    Private _PrinterName As String
    Private _EmailReport As Boolean
    Private _MailSubjectText As String
    Private _MailBodyText As String
    Private _ToAddress As String
    Private _EMailAttachFormat As String
    Private _FromAddress As String
    Private _SMTPServerName As String

#End Region

#Region " Export Reports Properties "
    Public Property ExportPath() As String
        Get
            Return _ExportPath
        End Get
        Set(ByVal Value As String)
            _ExportPath = Value
        End Set
    End Property

    Public Property ExportReport() As Boolean
        Get
            Return _ExportReport
        End Get
        Set(ByVal Value As Boolean)
            _ExportReport = Value
        End Set
    End Property

    Public Property ExportFormat() As String
        Get
            Return _ExportFormat
        End Get
        Set(ByVal Value As String)
            _ExportFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _CreateTimeStampFolder and loaded from the Create Time Stamp Folder column.
    ''' </summary>
    Public Property ExportToTimeStampFolder() As Boolean
        Get
            Return _CreateTimeStampFolder
        End Get
        Set(ByVal Value As Boolean)
            _CreateTimeStampFolder = Value
        End Set
    End Property

    Public Property PrintReport() As Boolean
        Get
            Return _PrintReport
        End Get
        Set(ByVal Value As Boolean)
            _PrintReport = Value
        End Set
    End Property

    Public Property PrinterName() As String
        Get
            Return _PrinterName
        End Get
        Set(ByVal Value As String)
            _PrinterName = Value
        End Set
    End Property

    Public Property EmailReport() As Boolean
        Get
            Return _EmailReport
        End Get
        Set(ByVal Value As Boolean)
            _EmailReport = Value
        End Set
    End Property

    Public Property EMailToAddress() As String
        Get
            Return _ToAddress
        End Get
        Set(ByVal Value As String)
            _ToAddress = Value
        End Set
    End Property

    Public Property EMailSubjectText() As String
        Get
            Return _MailSubjectText
        End Get
        Set(ByVal Value As String)
            _MailSubjectText = Value
        End Set
    End Property

    Public Property EMailBodyText() As String
        Get
            Return _MailBodyText
        End Get
        Set(ByVal Value As String)
            _MailBodyText = Value
        End Set
    End Property

    Public Property EMailAttachFormat() As String
        Get
            Return _EMailAttachFormat
        End Get
        Set(ByVal Value As String)
            _EMailAttachFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _IsZip, which is loaded from the Is Zip Format column.
    ''' </summary>
    Public Property EMailCanCompress() As Boolean
        Get
            Return _IsZip
        End Get
        Set(ByVal Value As Boolean)
            _IsZip = Value
        End Set
    End Property

    Public Property EMailFromAddress() As String
        Get
            Return _FromAddress
        End Get
        Set(ByVal Value As String)
            _FromAddress = Value
        End Set
    End Property

    Public Property SMTPServerName() As String
        Get
            Return _SMTPServerName
        End Get
        Set(ByVal Value As String)
            _SMTPServerName = Value
        End Set
    End Property
#End Region
End Class
