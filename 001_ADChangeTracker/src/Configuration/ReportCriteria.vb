' Holds the choices a caller makes for a report. ReportCriteria carries a date range, event IDs,
' domains and a whole-database switch. ReportFilter carries a date range, one field/operator/value
' condition, descriptive text and the wizard mode it was built in. Neither class validates or
' interprets its values; other code fills and reads them.
Imports ADChangeTracker.Configuration.SharedDefinitions
Namespace Configuration
''' <summary>
''' The constructor does not set the dates, so StartDate and ToDate read as Date.MinValue until
''' assigned. Nothing here checks that StartDate comes before ToDate.
''' </summary>
Friend Class ReportCriteria
    Private dtStartDate As Date
    Private dtToDate As Date
    ''' <summary>
    ''' A single String, not a parsed list; its format is left to whoever reads it.
    ''' </summary>
    Private strEventIDs As String
    ''' <summary>
    ''' Unlike the report name, this is not initialised, so it stays Nothing until set.
    ''' </summary>
    Private strDomainNames As String
    Private strReportName As String
    ''' <summary>
    ''' A plain flag with no link to the date fields; setting it does not clear StartDate or ToDate.
    ''' </summary>
    Private blnSelectEntireDB As Boolean
    Public Property selectEntireDB() As Boolean
        Get
            Return blnSelectEntireDB
        End Get
        Set(ByVal value As Boolean)
            blnSelectEntireDB = value
        End Set
    End Property
    Public Property StartDate() As Date
        Get
            Return dtStartDate
        End Get
        Set(ByVal value As Date)
            dtStartDate = value
        End Set
    End Property
    Public Property ToDate() As Date
        Get
            Return dtToDate
        End Get
        Set(ByVal value As Date)
            dtToDate = value
        End Set
    End Property
    Public Property EventIDs() As String
        Get
            Return strEventIDs
        End Get
        Set(ByVal value As String)
            strEventIDs = value
        End Set
    End Property
    Public Property DomainNames() As String
        Get
            Return strDomainNames
        End Get
        Set(ByVal value As String)
            strDomainNames = value
        End Set
    End Property

    Public Property ReportName() As String
        Get
            Return strReportName
        End Get
        Set(ByVal value As String)
            strReportName = value
        End Set
    End Property
    Public Sub New()
        strEventIDs = Nothing 'To accept all the Events.
        strReportName = ""
    End Sub
End Class

''' <summary>
''' Unlike ReportCriteria, every text field except DomainNames starts as an empty string, so readers
''' can test for "" rather than Nothing.
''' </summary>
Friend Class ReportFilter


    Private dtStartDate As Date
    Private dtToDate As Date
    ''' <summary>
    ''' An Integer with no enum behind it here; it is 0 until assigned.
    ''' </summary>
    Private intChangeType As Integer
    Private strShowOnly As String
    ''' <summary>
    ''' FilterFields, FilterOperator and FilterValue are stored separately as free text and all
    ''' start empty. This class does not check that they are set together.
    ''' </summary>
    Private strFilterFields As String
    Private strFilterOperator As String
    Private strFilterValue As String
    Private strDomainNames As String
    Private strReportName As String
    Private strReportDescription As String
    ''' <summary>
    ''' Left unassigned, this is 0, a value none of the WizardMode members (1, 2, -1) names, so it
    ''' also differs from UnknownWizardMode.
    ''' </summary>
    Private enmWizardMode As SharedDefinitions.WizardMode
    Public Property WizardMode() As SharedDefinitions.WizardMode
        Get
            Return enmWizardMode
        End Get
        Set(ByVal value As SharedDefinitions.WizardMode)
            enmWizardMode = value
        End Set
    End Property
    Public Property StartDate() As Date
        Get
            Return dtStartDate
        End Get
        Set(ByVal value As Date)
            dtStartDate = value
        End Set
    End Property
    Public Property ToDate() As Date
        Get
            Return dtToDate
        End Get
        Set(ByVal value As Date)
            dtToDate = value
        End Set
    End Property
    Public Property ChangeType() As Integer
        Get
            Return intChangeType
        End Get
        Set(ByVal value As Integer)
            intChangeType = value
        End Set
    End Property

    Public Property ShowOnly() As String
        Get
            Return strShowOnly
        End Get
        Set(ByVal value As String)
            strShowOnly = value
        End Set
    End Property
    Public Property FilterFields() As String
        Get
            Return strFilterFields
        End Get
        Set(ByVal value As String)
            strFilterFields = value
        End Set
    End Property
    Public Property FilterOperator() As String
        Get
            Return strFilterOperator
        End Get
        Set(ByVal value As String)
            strFilterOperator = value
        End Set
    End Property

    Public Property FilterValue() As String
        Get
            Return strFilterValue
        End Get
        Set(ByVal value As String)
            strFilterValue = value
        End Set
    End Property
    Public Property DomainNames() As String
        Get
            Return strDomainNames
        End Get
        Set(ByVal value As String)
            strDomainNames = value
        End Set
    End Property

    Public Property ReportName() As String
        Get
            Return strReportName
        End Get
        Set(ByVal value As String)
            strReportName = value
        End Set
    End Property

    Public Property ReportDescription() As String
        Get
            Return strReportDescription
        End Get
        Set(ByVal value As String)
            strReportDescription = value
        End Set
    End Property

    ''' <summary>
    ''' DomainNames, the dates, ChangeType and WizardMode keep their type defaults: Nothing,
    ''' Date.MinValue and 0.
    ''' </summary>
    Public Sub New()
        strShowOnly = "" 'To accept all the Events.
        strFilterFields = ""
        strFilterOperator = ""
        strFilterValue = ""
        strReportName = ""
        strReportDescription = ""
    End Sub
End Class
End Namespace
