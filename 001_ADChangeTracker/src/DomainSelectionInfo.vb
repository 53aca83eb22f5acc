' Carries one domain selection: the domain and domain controller names and how the controller name
' was entered, a user name and AuthInfo string, and flags for validity, alternate credentials,
' connection, logon, GPO auditing and event-log collection, plus a scope string and created and
' modified dates. Each property reads and writes only its own field, with no checks and no derived
' values. Keeping the flags consistent with each other, such as IsAlternateCredentialsUsed with
' UserName, is up to the callers.
Option Strict On
Option Explicit On

Public Class DomainSelectionInfo

    Private myDomainName As String
    Private myDCName As String
    Private myUserName As String
    ''' <summary>
    ''' Stored and returned exactly as set; this class does no processing on it.
    ''' </summary>
    Private myAuthInfo As String
    ''' <summary>
    ''' Until it is set, this holds the enum's zero-valued member.
    ''' </summary>
    Private myDCNameInputOption As Pelvera.ADChangeTracker.Common.Channel.DomainControllerNameInputOptionEnum
    ''' <summary>
    ''' This flag is not computed from the other fields; it stays False until a caller sets it.
    ''' </summary>
    Private myIsDomainSelectionValid As Boolean
    Private myIsAlternateCredentialsUsed As Boolean
    ''' <summary>
    ''' The dates start at Date.MinValue, so an unset date can only be detected by comparing with
    ''' that value.
    ''' </summary>
    Private myCreatedDate As Date
    Private myModifiedDate As Date
    ''' <summary>
    ''' A free-form string; this class enforces no format on it.
    ''' </summary>
    Private myAuditingScope As String
    Private myIncludeGPOAuditing As Boolean
    Private myCollectEventLog As Boolean
    ''' <summary>
    ''' IsConnected and IsCurrentlyLogon are independent flags, and neither one updates the other.
    ''' </summary>
    Private myIsConnected As Boolean
    Private myIsCurrentlyLogon As Boolean

    Public Property DomainName() As String
        Get
            DomainName = myDomainName
        End Get
        Set(ByVal Value As String)
            myDomainName = Value
        End Set
    End Property

    Public Property IsDomainSelectionValid() As Boolean
        Get
            IsDomainSelectionValid = myIsDomainSelectionValid
        End Get
        Set(ByVal Value As Boolean)
            myIsDomainSelectionValid = Value
        End Set
    End Property

    Public Property DCName() As String
        Get
            DCName = myDCName
        End Get
        Set(ByVal Value As String)
            myDCName = Value
        End Set
    End Property

    Public Property AuthInfo() As String
        Get
            AuthInfo = myAuthInfo
        End Get
        Set(ByVal Value As String)
            myAuthInfo = Value
        End Set
    End Property

    Public Property DCNameInputOption() As Pelvera.ADChangeTracker.Common.Channel.DomainControllerNameInputOptionEnum
        Get
            DCNameInputOption = myDCNameInputOption
        End Get
        Set(ByVal Value As Pelvera.ADChangeTracker.Common.Channel.DomainControllerNameInputOptionEnum)
            myDCNameInputOption = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = myUserName
        End Get
        Set(ByVal Value As String)
            myUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this does not clear or require UserName or AuthInfo.
    ''' </summary>
    Public Property IsAlternateCredentialsUsed() As Boolean
        Get
            IsAlternateCredentialsUsed = myIsAlternateCredentialsUsed
        End Get
        Set(ByVal Value As Boolean)
            myIsAlternateCredentialsUsed = Value
        End Set
    End Property

    Public Property CreatedDate() As Date
        Get
            CreatedDate = myCreatedDate
        End Get
        Set(ByVal value As Date)
            myCreatedDate = value
        End Set
    End Property

    ''' <summary>
    ''' Changing other properties does not update ModifiedDate; callers have to set it themselves.
    ''' </summary>
    Public Property ModifiedDate() As Date
        Get
            ModifiedDate = myModifiedDate
        End Get
        Set(ByVal value As Date)
            myModifiedDate = value
        End Set
    End Property

    Public Property AuditingScope() As String
        Get
            AuditingScope = myAuditingScope
        End Get
        Set(ByVal value As String)
            myAuditingScope = value
        End Set
    End Property

    Public Property IncludeGPOAuditing() As Boolean
        Get
            IncludeGPOAuditing = myIncludeGPOAuditing
        End Get
        Set(ByVal value As Boolean)
            myIncludeGPOAuditing = value
        End Set
    End Property

    Public Property CollectEventLog() As Boolean
        Get
            CollectEventLog = myCollectEventLog
        End Get
        Set(ByVal value As Boolean)
            myCollectEventLog = value
        End Set
    End Property

    Public Property IsConnected() As Boolean
        Get
            IsConnected = myIsConnected
        End Get
        Set(ByVal value As Boolean)
            myIsConnected = value
        End Set
    End Property

    Public Property IsCurrentlyLogon() As Boolean
        Get
            IsCurrentlyLogon = myIsCurrentlyLogon
        End Get
        Set(ByVal value As Boolean)
            myIsCurrentlyLogon = value
        End Set
    End Property

End Class
