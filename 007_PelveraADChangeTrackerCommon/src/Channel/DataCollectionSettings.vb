' Holds settings for collecting event data: event ID and description pairs, plus a collection
' request built on a base connection class for host, domain, user and date range.
' DataCollectionSettings passes its dates to the base constructor, then assigns them again through
' overriding properties that forward to the base.
Imports Pelvera.ADChangeTracker.Common.Channel.BaseClasses

Namespace Channel

Public Class EventInfo
    Public EventID As String
    Public EventIDDescription As String


    Public Sub New(ByVal EventID As String, ByVal EventIDDesc As String)
        Me.EventID = EventID
        Me.EventIDDescription = EventIDDesc
    End Sub



    Public Sub New()

    End Sub

End Class


''' <summary>
''' Adds no members; both constructors forward to EventInfo unchanged.
''' </summary>
Public Class EventInfoSpec
    Inherits EventInfo
    Public Sub New(ByVal EventID As String, ByVal EventIDDescription As String)
        MyBase.New(EventID, EventIDDescription)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
End Class
Public Class DataCollectionSettings
    Inherits UIADCConnection


    ''' <summary>
    ''' Each override forwards get and set unchanged to the base property.
    ''' </summary>
    Public Overloads Overrides Property DCInputOption As DomainControllerNameInputOptionEnum
        Get
            Return MyBase.DCInputOption
        End Get
        Set(ByVal value As DomainControllerNameInputOptionEnum)
            MyBase.DCInputOption = value
        End Set
    End Property

    Public Overloads Overrides Property DateRange As String
        Get
            Return MyBase.DateRange
        End Get
        Set(ByVal value As String)
            MyBase.DateRange = value
        End Set
    End Property

    Public Overloads Overrides Property StartDate As String
        Get
            Return MyBase.StartDate
        End Get
        Set(ByVal value As String)
            MyBase.StartDate = value
        End Set
    End Property

    Public Overloads Overrides Property EndDate As String
        Get
            Return MyBase.EndDate
        End Get
        Set(ByVal value As String)
            MyBase.EndDate = value
        End Set
    End Property

    ''' <summary>
    ''' Not filled by either constructor, so it stays Nothing until a caller assigns a list.
    ''' </summary>
    Public EventIDInfo As List(Of EventInfoSpec)
    Public EventIds As String

    Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String,
                   eventID As String,
                   ByVal dateRange As String,
                   ByVal startDate As String,
                   ByVal endDate As String)
        MyBase.New(HostName, DomainName, UserName, Nothing, dateRange, startDate, endDate)

        ' The event IDs are kept as one string, exactly as passed.
        EventIds = eventID
        ' These assignments go through the overrides into the same base properties the constructor
        ' already set.
        DateRange = dateRange
        StartDate = startDate
        EndDate = endDate
    End Sub

    Public Sub New()

    End Sub

End Class

End Namespace
