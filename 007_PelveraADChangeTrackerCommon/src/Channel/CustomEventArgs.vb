' Three EventArgs payloads for events raised elsewhere: a newly written event log record with its
' host and a total count, a subscription status message for a host, and a plain action message.
' Each class sets its private fields only in the constructor and exposes them through read-only
' properties, so handlers cannot change what they receive.
Imports System.Diagnostics.Eventing.Reader

Namespace Channel

    Public Class CustomEventLogWrittenArgs : Inherits EventArgs

        ''''''''''''''''''''''
        ' Members
        '''''''''''''''''''''''
        Private mHostName As String
        ''' <summary>
        ''' Holds the EventRecord reference as given; these args never dispose it, so disposal stays
        ''' with whoever created the record.
        ''' </summary>
        Private mEventRecord As EventRecord
        ''' <summary>
        ''' Stored exactly as passed; as a Long it holds counts far beyond the Integer range.
        ''' </summary>
        Private mTotalEvents As Long
        Public ReadOnly Property HostName() As String
            Get
                Return mHostName
            End Get
        End Property

        Public ReadOnly Property EventRecord() As EventRecord
            Get
                Return mEventRecord
            End Get
        End Property

        Public ReadOnly Property TotalEvents() As Long
            Get
                Return mTotalEvents
            End Get
        End Property


        ''''''''''''''''''''''''''''''
        ' Constructors
        ''''''''''''''''''''''''''''
        Public Sub New(ByVal HostName As String, ByVal EventRecord As EventRecord, ByVal TotalEvents As Long)
            mHostName = HostName
            mEventRecord = EventRecord
            mTotalEvents = TotalEvents
        End Sub

    End Class

    ''' <summary>
    ''' Carries the host together with the message, unlike CustomActionDenoterArgs, so handlers can
    ''' tell which host the status concerns.
    ''' </summary>
    Public Class CustomSubscriptionStatusArgs : Inherits EventArgs

        ''''''''''''''''''''''
        ' Members
        '''''''''''''''''''''''
        Private mMessage As String
        Private mHostName As String

        ''''''''''''''''''''''
        ' Properties
        '''''''''''''''''''''''
        Public ReadOnly Property Message() As String
            Get
                Return mMessage
            End Get
        End Property
        Public ReadOnly Property HostName() As String
            Get
                Return mHostName
            End Get
        End Property

        ''''''''''''''''''''''
        ' Constructors
        '''''''''''''''''''''''

        Public Sub New(ByVal HostName As String, ByVal SubscriptionMessage As String)
            mHostName = HostName
            ' The constructor's SubscriptionMessage argument becomes the Message property.
            mMessage = SubscriptionMessage
        End Sub

    End Class

    Public Class CustomActionDenoterArgs : Inherits EventArgs

        ''''''''''''''''''''''
        ' Members
        '''''''''''''''''''''''
        Private mMessage As String

        ''''''''''''''''''''''
        ' Properties
        '''''''''''''''''''''''
        Public ReadOnly Property Message() As String
            Get
                Return mMessage
            End Get
        End Property

        ''''''''''''''''''''''
        ' Constructors
        '''''''''''''''''''''''

        Public Sub New(ByVal Message As String)

            Me.mMessage = Message
        End Sub

    End Class

End Namespace
