Imports System.Diagnostics.Eventing.Reader

Namespace Channel

''' <summary>
''' Class used to denote server's info.
''' </summary>
Public Class EventLogSettings

#Region " Members "

    ' <summary>
    ''''' Denotes the EventIDs
    ' </summary>
    Private mEventIDs As Generic.List(Of EventInfoSpecification)

    ' <summary>
    ''''' Denotes the EventLog query.
    ' </summary>
    Private mEventQuery As String

    ' <summary>
    ''''' Denotes the EventLog path name.
    ' </summary>
    Private mLogPathName As String

    ' <summary>
    ''''' Denotes the EventLog path type.
    ' </summary>
    Private mPathType As PathType

    ' <summary>
    ''''' Denotes the EventLog TolerateQueryErrors flag.
    ' </summary>
    Private mTolerateQueryErrors As Boolean

    ' <summary>
    ''''' Denotes the EventLog ReadExistingEvents flag.
    ' </summary>
    Private mReadExistingEvents As Boolean

    ' <summary>
    ''''' Denotes the Bookmarklocation.
    ' </summary>
    Private mBookmarkLocation As String

    '''WaitForHostIfNotReachable
    Private mIsWaitForHostIfNotReachable As Boolean

    ''''RefreshInterval ''''
    Private mRefreshInterval As Integer

#End Region

#Region " Constructors "

    ''' <summary>
    ''' TolerateQueryErrors and ReadExistingEvents start True. All other settings keep their type
    ''' defaults until set.
    ''' </summary>
    Public Sub New()

        TolerateQueryErrors = True
        ReadExistingEvents = True

    End Sub

#End Region

#Region " Properties "

    ' <summary>
    ''''' Gets or sets the Bookmark location.
    ' </summary>
    Public Property BookmarkLocation() As String
        Get
            ' Nothing until set. Nothing in this class creates or checks the location.
            Return mBookmarkLocation
        End Get
        Set(ByVal value As String)
            mBookmarkLocation = value
        End Set
    End Property

    ' <summary>
    ''''' Gets or sets the EventIDs collection.
    ' </summary>
    Public Property EventIDs() As Generic.List(Of EventInfoSpecification)
        Get
            ' Nothing until set, so callers must check before iterating.
            Return mEventIDs
        End Get
        Set(ByVal value As Generic.List(Of EventInfoSpecification))
            mEventIDs = value
        End Set
    End Property

    ' <summary>
    ''''' Gets or sets the EventQuery.
    ' </summary>
    Public Property EventQuery() As String
        Get
            Return mEventQuery
        End Get
        Set(ByVal value As String)
            mEventQuery = value
        End Set
    End Property

    ' <summary>
    ''''' Gets or sets the Log path name.
    ' </summary>
    Public Property LogPathName() As String
        Get
            Return mLogPathName
        End Get
        Set(ByVal value As String)
            mLogPathName = value
        End Set
    End Property

    ' <summary>
    ''''' Gets or sets the PathType.
    ' </summary>
    Public Property PathType() As PathType
        Get
            ' Holds the enum's zero value until set. It must agree with LogPathName, as either a
            ' log name or a file path.
            Return mPathType
        End Get
        Set(ByVal value As PathType)
            mPathType = value
        End Set
    End Property

    ' <summary>
    ''''' Gets or sets a value indicating whether to tolerate query errors.
    ' </summary>
    Public Property TolerateQueryErrors() As Boolean
        Get
            ' Defaults to True from the constructor, not from the field.
            Return mTolerateQueryErrors
        End Get
        Set(ByVal value As Boolean)
            mTolerateQueryErrors = value
        End Set
    End Property

    Public Property ReadExistingEvents() As Boolean
        Get
            Return mReadExistingEvents
        End Get
        Set(ByVal value As Boolean)
            mReadExistingEvents = value
        End Set
    End Property

    Public Property IsWaitForHostIfNotReachable() As Boolean
        Get
            Return mIsWaitForHostIfNotReachable
        End Get
        Set(ByVal value As Boolean)
            mIsWaitForHostIfNotReachable = value
        End Set
    End Property

    ''' <summary>
    ''' Zero until set. The unit is not defined in this class.
    ''' </summary>
    Public Property RefreshInterval() As Integer
        Get
            Return mRefreshInterval
        End Get
        Set(ByVal value As Integer)
            mRefreshInterval = value
        End Set
    End Property

#End Region

End Class
End Namespace
