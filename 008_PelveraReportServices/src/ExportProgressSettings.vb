' Three data holders carry export parameters between the code that starts an export and the code
' that performs it. ExportSettingsInfo describes the report: its grid, format, header values,
' application details and evaluation limits. ExportProgressSettings adds optional highlighting
' rules, a source DataTable and SQL Server or SQLite connection details. Neither class validates
' or derives anything: each property only stores and returns its backing field, so callers must
' fill in every value the exporter reads. ExportProgStatus keeps one shared status text and one
' cancel flag that any code in the process can read or set while an export runs.
Imports System.Windows.Forms

''' <summary>
''' Only the constructor sets defaults, so every other reference property (Grd, ParentForm,
''' ReportHeadervalues and the strings) starts as Nothing. Integer properties start at 0 and Boolean
''' ones at False until a caller assigns them.
''' </summary>
Public Class ExportSettingsInfo

    ''' <summary>
    ''' Neither this value nor MaxEvalRecordCount is compared with IsEval or with each other here;
    ''' both stay 0 until assigned.
    ''' </summary>
    Private _EvalRecordInfo As Integer
    Public Property EvalRecordInfo() As Integer
        Get
            Return _EvalRecordInfo
        End Get
        Set(ByVal value As Integer)
            _EvalRecordInfo = value
        End Set
    End Property

    Private _MaxEvalRecordCount As Integer
    Public Property MaxEvalRecordCount() As Integer
        Get
            Return _MaxEvalRecordCount
        End Get
        Set(ByVal value As Integer)
            _MaxEvalRecordCount = value
        End Set
    End Property

    ''' <summary>
    ''' Free-form text with no check against a fixed set of formats, so an unexpected spelling is
    ''' stored as given.
    ''' </summary>
    Private _ExportFormat As String
    Public Property ExportFormat() As String
        Get
            Return _ExportFormat
        End Get
        Set(ByVal value As String)
            _ExportFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a reference to the caller's grid rather than a snapshot, so rows or columns changed
    ''' after assignment are what a later reader sees.
    ''' </summary>
    Private _Grd As DataGridView
    Public Property Grd() As DataGridView
        Get
            Return _Grd
        End Get
        Set(ByVal value As DataGridView)
            _Grd = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, separate from the DateTime in CurrentDateTime; nothing here converts one
    ''' into the other or keeps them in step.
    ''' </summary>
    Private _ReportGenerateDate As String
    Public Property ReportGenerateDate() As String
        Get
            Return _ReportGenerateDate
        End Get
        Set(ByVal value As String)
            _ReportGenerateDate = value
        End Set
    End Property

    Private _DomainName As String
    Public Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property

    Private _ServerName As String
    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            _ServerName = value
        End Set
    End Property

    Private _ParentForm As Form
    Public Property ParentForm() As Form
        Get
            Return _ParentForm
        End Get
        Set(ByVal value As Form)
            _ParentForm = value
        End Set
    End Property

    Private _XLSVersion As String
    Public Property XLSVersion() As String
        Get
            Return _XLSVersion
        End Get
        Set(ByVal value As String)
            _XLSVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Because the constructor creates this list, reading it on a fresh object gives an empty list
    ''' instead of Nothing. The setter can still replace it with another list or with Nothing.
    ''' </summary>
    Private _SQLQueryList As List(Of String)
    Public Property SQLQueryList() As List(Of String)
        Get
            Return _SQLQueryList
        End Get
        Set(ByVal value As List(Of String))
            _SQLQueryList = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor sets this to False, which matches the Boolean default, so the property reads
    ''' False until a caller opts in.
    ''' </summary>
    Private _IsSQLExportSupported As Boolean
    Public Property IsSQLExportSupported() As Boolean
        Get
            Return _IsSQLExportSupported
        End Get
        Set(ByVal value As Boolean)
            _IsSQLExportSupported = value
        End Set
    End Property

    Private _ReportName As String
    Public Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property

    Private _ApplicationDirectoryPath As String
    Public Property ApplicationDirectoryPath() As String
        Get
            Return _ApplicationDirectoryPath
        End Get
        Set(ByVal value As String)
            _ApplicationDirectoryPath = value
        End Set
    End Property
    Private _ApplicationName As String
    Public Property ApplicationName() As String
        Get
            Return _ApplicationName
        End Get
        Set(ByVal value As String)
            _ApplicationName = value
        End Set
    End Property
    Private _ApplicationVersion As String
    Public Property ApplicationVersion() As String
        Get
            Return _ApplicationVersion
        End Get
        Set(ByVal value As String)
            _ApplicationVersion = value
        End Set
    End Property
    ''' <summary>
    ''' A DateTime structure, so when unset it reads as DateTime.MinValue rather than Nothing.
    ''' </summary>
    Private _CurrentDateTime As DateTime
    Public Property CurrentDateTime() As DateTime
        Get
            Return _CurrentDateTime
        End Get
        Set(ByVal value As DateTime)
            _CurrentDateTime = value
        End Set
    End Property
    Private _ErrorLogFilePath As String
    Public Property ErrorLogFilePath() As String
        Get
            Return _ErrorLogFilePath
        End Get
        Set(ByVal value As String)
            _ErrorLogFilePath = value
        End Set
    End Property
    Private _IsEval As Boolean
    Public Property IsEval() As Boolean
        Get
            Return _IsEval
        End Get
        Set(ByVal value As Boolean)
            _IsEval = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike SQLQueryList, this dictionary is not created in the constructor, so it is Nothing
    ''' until assigned. The stored reference is the caller's own dictionary.
    ''' </summary>
    Private _ReportHeadervalues As Dictionary(Of String, String)
    Public Property ReportHeadervalues() As Dictionary(Of String, String)
        Get
            Return _ReportHeadervalues
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _ReportHeadervalues = value
        End Set
    End Property
    Private _IncludeSQLFormat As Boolean
    Public Property IncludeSQLFormat() As Boolean
        Get
            Return _IncludeSQLFormat
        End Get
        Set(ByVal value As Boolean)
            _IncludeSQLFormat = value
        End Set
    End Property
    ''' <summary>
    ''' Runs before any object-initializer assignments, so New ExportSettingsInfo With
    ''' {.SQLQueryList = x} replaces the empty list created here.
    ''' </summary>
    Public Sub New()

        'list to hold queries of the datagrid result
        SQLQueryList = New List(Of String)()
        'settting false for Allow Export to database
        IsSQLExportSupported = False

    End Sub
    Private _LicenseType As String
    Public Property LicenseType() As String
        Get
            Return _LicenseType
        End Get
        Set(ByVal value As String)
            _LicenseType = value
        End Set
    End Property
    Private _IncludeRecordFormat As Boolean
    Public Property IncludeRecordFormat() As Boolean
        Get
            Return _IncludeRecordFormat
        End Get
        Set(ByVal value As Boolean)
            _IncludeRecordFormat = value
        End Set
    End Property
    Private _IsSingleRow As Boolean
    Public Property IsSingleRow() As Boolean
        Get
            Return _IsSingleRow
        End Get
        Set(ByVal value As Boolean)
            _IsSingleRow = value
        End Set
    End Property
End Class


''' <summary>
''' Has no constructor, so every list, dictionary and DataTable property starts as Nothing, and
''' readers must allow for that when highlighting or SQL settings were never filled in.
''' </summary>
Public Class ExportProgressSettings
    Private _isSQL As Boolean
    Public Property isSQL() As Boolean
        Get
            Return _isSQL
        End Get
        Set(ByVal value As Boolean)
            _isSQL = value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object, so any value is accepted. A reader has to cast it, and a value of the wrong
    ''' type fails only at that cast, not here.
    ''' </summary>
    Private _CustomformatObject As Object
    Public Property CustomformatObject() As Object
        Get
            Return _CustomformatObject
        End Get
        Set(ByVal value As Object)
            _CustomformatObject = value
        End Set
    End Property

    ''' <summary>
    ''' Paired with StrSQliteQuery, which is stored separately from SQLQuery and the SQL Server
    ''' fields below. Nothing here checks which set is filled or that the two agree with isSQL.
    ''' </summary>
    Private _ApplicationDBFilename As String
    Public Property ApplicationDBFilename() As String
        Get
            Return _ApplicationDBFilename
        End Get
        Set(ByVal value As String)
            _ApplicationDBFilename = value
        End Set
    End Property
    Private _StrSQliteQuery As String
    Public Property StrSQliteQuery() As String
        Get
            Return _StrSQliteQuery
        End Get
        Set(ByVal value As String)
            _StrSQliteQuery = value
        End Set
    End Property
    Private _IsHighlightNeeded As Boolean
    Public Property IsHighlightNeeded() As Boolean
        Get
            Return _IsHighlightNeeded
        End Get
        Set(ByVal value As Boolean)
            _IsHighlightNeeded = value
        End Set
    End Property
    ''' <summary>
    ''' Both keys and colours are plain strings; no colour parsing or validation happens in this
    ''' class.
    ''' </summary>
    Private _ItemstoHighlightwithColor As Dictionary(Of String, String)
    Public Property ItemstoHighlightwithColor() As Dictionary(Of String, String)
        Get
            Return _ItemstoHighlightwithColor
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _ItemstoHighlightwithColor = value
        End Set
    End Property
    Private _Columnkey As String
    Public Property Columnkey() As String
        Get
            Return _Columnkey
        End Get
        Set(ByVal value As String)
            _Columnkey = value
        End Set
    End Property
    Private _ItemstoHiglight As List(Of String)
    Public Property ItemstoHiglight() As List(Of String)
        Get
            Return _ItemstoHiglight
        End Get
        Set(ByVal value As List(Of String))
            _ItemstoHiglight = value
        End Set
    End Property
    Private _PermissionstoHighlight As List(Of String)
    Public Property PermissionstoHighlight() As List(Of String)
        Get
            Return _PermissionstoHighlight
        End Get
        Set(ByVal value As List(Of String))
            _PermissionstoHighlight = value
        End Set
    End Property
    Private _AccounttoHighlight As List(Of String)
    Public Property AccounttoHighlight() As List(Of String)
        Get
            Return _AccounttoHighlight
        End Get
        Set(ByVal value As List(Of String))
            _AccounttoHighlight = value
        End Set
    End Property
    Private _IsCompareACLs As Boolean
    Public Property IsCompareACLs() As Boolean
        Get
            Return _IsCompareACLs
        End Get
        Set(ByVal value As Boolean)
            _IsCompareACLs = value
        End Set
    End Property
    ''' <summary>
    ''' Background-colour counterpart of ItemstoHighlightwithColor, held as a separate dictionary,
    ''' so the same key can appear in both with different values.
    ''' </summary>
    Private _ItemstoHighlightwithBackColor As Dictionary(Of String, String)
    Public Property ItemstoHighlightwithBackColor() As Dictionary(Of String, String)
        Get
            Return _ItemstoHighlightwithBackColor
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _ItemstoHighlightwithBackColor = value
        End Set
    End Property
    Private _ColumnName As String
    Public Property ColumnName() As String
        Get
            Return _ColumnName
        End Get
        Set(ByVal value As String)
            _ColumnName = value
        End Set
    End Property

    ''' <summary>
    ''' A separate reference from ExportSettingsInfo.Grd; nothing ties this table to that grid's
    ''' data source.
    ''' </summary>
    Private _grdDataTable As System.Data.DataTable
    Public Property grdDataTable() As System.Data.DataTable
        Get
            Return _grdDataTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            _grdDataTable = value
        End Set
    End Property

    Private _IncludeGrouping As Boolean
    Public Property IncludeGrouping() As Boolean
        Get
            Return _IncludeGrouping
        End Get
        Set(ByVal value As Boolean)
            _IncludeGrouping = value
        End Set
    End Property
    Private _SQLQuery As String
    Public Property SQLQuery() As String
        Get
            Return _SQLQuery
        End Get
        Set(ByVal value As String)
            _SQLQuery = value
        End Set
    End Property
    Private _DatabaseName_SQL As String
    Public Property DatabaseName_SQL() As String
        Get
            Return _DatabaseName_SQL
        End Get
        Set(ByVal value As String)
            _DatabaseName_SQL = value
        End Set
    End Property
    Private _SqlServername As String
    Public Property SqlServername() As String
        Get
            Return _SqlServername
        End Get
        Set(ByVal value As String)
            _SqlServername = value
        End Set
    End Property
    ''' <summary>
    ''' An enum, so when unset it holds whichever mGlob.AuthenticationMode member has the value 0.
    ''' </summary>
    Private _AuthenticationMode_SQL As mGlob.AuthenticationMode
    Public Property AuthenticationMode_SQL() As mGlob.AuthenticationMode
        Get
            Return _AuthenticationMode_SQL
        End Get
        Set(ByVal value As mGlob.AuthenticationMode)
            _AuthenticationMode_SQL = value
        End Set
    End Property
    Private _UserName As String
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property
    ''' <summary>
    ''' Paired with UserName for the server and database named in SqlServername and
    ''' DatabaseName_SQL. Neither value is checked against AuthenticationMode_SQL when it is stored.
    ''' </summary>
    Private _Password As String
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
End Class

''' <summary>
''' Holds only Shared fields, so there is one copy per application domain instead of one per export.
''' Values left by one export carry over to the next unless code resets them.
''' </summary>
Public Class ExportProgStatus

    ''' <summary>
    ''' Set to its initial text once, at type initialization. After that it holds whatever text was
    ''' last assigned, including text from an earlier export.
    ''' </summary>
    Public Shared taskStatus As String = "Processing..."

    ''' <summary>
    ''' A plain field with no side effects, so setting it True does not stop anything by itself; it
    ''' only matters to code that reads it. It also stays True after a cancel until code sets it
    ''' back to False.
    ''' </summary>
    Public Shared isTaskCancel As Boolean = False
End Class
