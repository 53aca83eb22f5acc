' Adds connection-manager bookkeeping to a UIADCConnection: a tracking scope, created and modified
' timestamps, and flags for GPO tracking, security event log reading and stored credentials. The
' host, domain, user, password and input option come from the base classes through the
' five-argument constructor. The extra details are set afterwards through properties. ShallowCopy
' produces a separate instance that calling code can change without touching the original.
Imports Pelvera.ADChangeTracker.Common.Channel.BaseClasses

Namespace Channel

    ''' <summary>
    ''' Class to provide connection manager details.
    ''' </summary>
    Public Class ConnectionManagerDetails : Inherits UIADCConnection : Implements IConnectionManagerOtherDetails

#Region " Members "

        ' <summary>
        ''''' Denotes Tracking Scope.
        ' </summary>
        Dim mTrackingScope As String


        ' <summary>
        ''''' Denotes Created Date.
        ' </summary>
        Dim mCreatedDate As DateTime

        ' <summary>
        ''''' Denotes Modified Date.
        ' </summary>
        Dim mModifiedDate As DateTime

        ' <summary>
        ''''' Denotes GPOTracking.
        ' </summary>
        Dim mIsGPOTracking As Boolean


        ' <summary>
        ''''' Denotes ReadSecurityEventLogs.
        ' </summary>
        Dim mIsReadSecurityEventLogs As Boolean

        ' <summary>
        ''''' Denotes IsCredentialStored information.
        ' </summary>
        Dim mIsCredentialStored As Boolean

#End Region


#Region " Constructors "


        ' <summary>
        ''''' Constructor.
        ' </summary>
        Public Sub New()
        End Sub

        ' <summary>
        ''''' Constructor.
        ' </summary>
        ' <param name="HostName">HostName</param>
        ' <param name="DomainName">DomainName</param>
        ' <param name="UserName">UserName</param>
        ' <param name="Password">Password</param>
        ' <param name="DCInputOption">DCInputOption</param>
        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByVal DCInputOption As DomainControllerNameInputOptionEnum)
            ' Forwards to the UIADCConnection overload that sets the input option. DateRange,
            ' StartDate and EndDate therefore stay Nothing, and the extra fields keep their
            ' defaults (False, Nothing and DateTime.MinValue) until assigned.
            MyBase.New(HostName, DomainName, UserName, Password, DCInputOption)

        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Both dates default to DateTime.MinValue, and nothing in this class updates ModifiedDate
        ''' by itself, so callers set it when the details change.
        ''' </summary>
        Public Property CreatedDate() As DateTime Implements IConnectionManagerOtherDetails.CreatedDate
            Get
                Return mCreatedDate
            End Get
            Set(ByVal value As DateTime)
                mCreatedDate = value
            End Set
        End Property

        ''' <summary>
        ''' Only a flag; the password itself lives in ADCConnection, where its property is excluded
        ''' from XML serialization.
        ''' </summary>
        Public Property IsCredentialStored() As Boolean Implements IConnectionManagerOtherDetails.IsCredentialStored
            Get
                Return mIsCredentialStored
            End Get
            Set(ByVal value As Boolean)
                mIsCredentialStored = value
            End Set
        End Property

        Public Property IsGPOTracking() As Boolean Implements IConnectionManagerOtherDetails.IsGPOTracking
            Get
                Return mIsGPOTracking
            End Get
            Set(ByVal value As Boolean)
                mIsGPOTracking = value
            End Set
        End Property

        Public Property ModifiedDate() As DateTime Implements IConnectionManagerOtherDetails.ModifiedDate
            Get
                Return mModifiedDate
            End Get
            Set(ByVal value As DateTime)
                mModifiedDate = value
            End Set
        End Property

        Public Property TrackingScope() As String Implements IConnectionManagerOtherDetails.TrackingScope
            Get
                Return mTrackingScope
            End Get
            Set(ByVal value As String)
                mTrackingScope = value
            End Set
        End Property

        Public Property IsReadSecurityEventLogs() As Boolean Implements IConnectionManagerOtherDetails.IsReadSecurityEventLogs
            Get
                Return mIsReadSecurityEventLogs
            End Get
            Set(ByVal value As Boolean)
                mIsReadSecurityEventLogs = value
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' MemberwiseClone copies every field, including the private ones of ADCConnection and
        ''' UIADCConnection. All of them are strings, DateTime, Boolean or an enum, so assigning a
        ''' property on the copy leaves the original unchanged.
        ''' </summary>
        Public Function ShallowCopy() As ConnectionManagerDetails
            ' MemberwiseClone keeps the runtime type, so the DirectCast succeeds for this class
            ' and for any subclass.
            Return DirectCast(Me.MemberwiseClone, ConnectionManagerDetails)
        End Function

#End Region
    End Class

End Namespace
