Imports System.Xml.Serialization

Namespace Channel.BaseClasses

    ''' <summary>
    ''' Base for connection details: host, domain, user and password. Each value is stored exactly
    ''' as given, with no checks.
    ''' </summary>
    Public MustInherit Class ADCConnection : Implements IADCConnection

#Region " Constructors "

        ''' <summary>
        ''' Leaves all four values Nothing. Derived parameterless constructors and XmlSerializer
        ''' rely on it.
        ''' </summary>
        Public Sub New()
        End Sub

        ' <summary>
        ''''' Constructor.
        ''' 
        ''' Creates new instance of <see cref="ADCConnection"></see>.
        ''' </summary>
        ''' <param name="HostName">HostName</param>
        ''' 
        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)

            ' Calls the Object constructor. Values are then assigned through the properties, so
            ' setters in this class run.
            MyBase.New()

            Me.HostName = HostName
            Me.DomainName = DomainName
            Me.UserName = UserName
            Me.Password = Password

        End Sub

#End Region

#Region " Members "

        ' <summary>
        ''''' Denotes Domain Name.
        ' </summary>
        Dim mDomainName As String

        ' <summary>
        ''''' Denotes Domain Controller Name.
        ' </summary>
        ' <remarks></remarks>
        Dim mHostName As String

        ' <summary>
        ''''' Denotes User Name.
        ''' </summary>
        ''' <remarks></remarks>
        Dim mUserName As String

        Dim mPassword As String

#End Region

#Region " Properties "

        'Domain Name
        Public Property DomainName() As String Implements IADCConnection.DomainName
            Get
                Return mDomainName
            End Get
            Set(ByVal value As String)
                mDomainName = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or sets the current domain controller name.
        ' </summary>
        Public Property HostName() As String Implements IADCConnection.HostName
            Get
                Return mHostName
            End Get
            Set(ByVal value As String)
                mHostName = value
            End Set
        End Property

        ''' <summary>
        ''' Kept out of XML output. After an XmlSerializer round trip, Password is Nothing and must
        ''' be set again before connecting.
        ''' </summary>
        <XmlIgnore()> _
        Public Property Password() As String Implements IADCConnection.Password
            Get
                Return mPassword
            End Get
            Set(ByVal value As String)
                mPassword = value
            End Set
        End Property

        ' <summary>
        ''''' Gets or set the UserName
        ' </summary>
        Public Property UserName() As String Implements IADCConnection.UserName
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                mUserName = value
            End Set
        End Property

#End Region

    End Class

End Namespace
