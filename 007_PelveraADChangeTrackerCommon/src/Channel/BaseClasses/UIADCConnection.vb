' Extends the stored host, domain, user and password with a domain controller input option and
' three date strings. The two constructors fill disjoint state: one sets only the input option,
' and the other sets only the date range, start and end, leaving the remaining fields at their
' defaults.
Namespace Channel.BaseClasses

    Public Class UIADCConnection : Inherits ADCConnection : Implements IDCInputOption

        ''' <summary>
        ''' Each field is read and written only through the Overridable properties below, which
        ''' subclasses such as ListenerMissionSettings may override.
        ''' </summary>
        Dim mDCInputOption As DomainControllerNameInputOptionEnum
        ''' <summary>
        ''' The dates are kept as plain strings; nothing here parses or validates them or checks
        ''' that the start comes before the end.
        ''' </summary>
        Dim mDateRange, mStartDate, mEndDate As String

#Region " Constructors "

        Public Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="HostName">HostName</param>
        ''' <param name="DomainName">DomainName</param>
        ''' <param name="UserName">Username</param>
        ''' <param name="Password">Password</param>
        ''' <param name="DCInputOption">DCInputOption</param>
        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByVal DCInputOption As DomainControllerNameInputOptionEnum)

            MyBase.New(HostName, DomainName, UserName, Password)

            Me.mDCInputOption = DCInputOption

        End Sub

        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByVal DateRange As String, ByVal StartDate As String, ByVal EndDate As String)

            MyBase.New(HostName, DomainName, UserName, Password)
            ' This overload never sets mDCInputOption, so DCInputOption stays at the enum's zero
            ' value.
            mDateRange = DateRange : mStartDate = StartDate : mEndDate = EndDate

        End Sub

#End Region

#Region " Properties "

        Public Overridable Property DateRange() As String
            Get
                Return mDateRange
            End Get
            Set(ByVal Value As String)
                mDateRange = Value
            End Set
        End Property

        Public Overridable Property StartDate() As String
            Get
                Return mStartDate
            End Get
            Set(ByVal Value As String)
                mStartDate = Value
            End Set
        End Property

        Public Overridable Property EndDate() As String
            Get
                Return mEndDate
            End Get
            Set(ByVal Value As String)
                mEndDate = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets DomainControllerNameInputOption.
        ''' </summary>
        Public Overridable Property DCInputOption() As DomainControllerNameInputOptionEnum _
            Implements IDCInputOption.DCInputOption
            Get
                ' Implements IDCInputOption, so code holding only the interface reads and writes
                ' this same field.
                Return Me.mDCInputOption
            End Get
            Set(ByVal Value As DomainControllerNameInputOptionEnum)
                Me.mDCInputOption = Value
            End Set
        End Property

#End Region

    End Class

End Namespace
