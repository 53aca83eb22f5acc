' Holds the reporter's SQL Server connection settings (server name, authentication mode, user name
' and password) plus public flags recording whether the domain, SMTP and SQL settings have been
' loaded and whether the SQL server was validated. Nothing here loads, saves or checks these
' values; callers set them and read the flags.
Imports Pelvera.ADChangeTracker.Manager
Imports ADChangeTracker.Configuration
Imports Pelvera.ADChangeTracker.Common.Utilities

Namespace Configuration
Friend Class ReporterSettings

    Public Const SCHEDULE_EXE_NAME As String = "ADChangeTrackerReporter.Exe"
   
    Private _SQLServerName As String

    Public Property SQLServerName() As String
        Get
            Return _SQLServerName
        End Get
        Set(ByVal value As String)
            _SQLServerName = value
        End Set
    End Property
    Private _AuthenticationMode As SQLServerAuthenticationModeEnum

    Public Property AuthenticationMode() As SQLServerAuthenticationModeEnum
        Get
            Return _AuthenticationMode
        End Get
        Set(ByVal value As SQLServerAuthenticationModeEnum)
            _AuthenticationMode = value
        End Set
    End Property
    Private _SQLUserName As String

    Public Property SQLUserName() As String
        Get
            Return _SQLUserName
        End Get
        Set(ByVal value As String)
            _SQLUserName = value
        End Set
    End Property
    ''' <summary>
    ''' The password is stored and returned exactly as assigned, with no transformation in this
    ''' class.
    ''' </summary>
    Private _SQLPassword As String

    Public Property SQLPassword() As String
        Get
            Return _SQLPassword
        End Get
        Set(ByVal value As String)
            _SQLPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Each load flag starts False and changes only when a caller assigns it.
    ''' </summary>
    Public blnDomainSettingsLoaded As Boolean = False
    Public blnSMTPSettingsLoaded As Boolean = False
    Public blnSQLSettingsLoaded As Boolean = False
    ''' <summary>
    ''' Without an initializer this defaults to False.
    ''' </summary>
    Public m_blnIsSQLServerValidated As Boolean
    Public mConectionManagerGrid As System.Windows.Forms.DataGridView

End Class
End Namespace
