Imports System.Xml.Serialization

Namespace Channel
''' <summary>
''' Class used to denote the alert settings of an event ID.
''' </summary>
''' <remarks></remarks>
Public Class EventInfoForAlerts

    ' <summary>
    ' Gets or sets the EventID
    ' </summary>
    Public EventID As String

    ' <summary>
    ' Gets or sets the EmailAlert Configured
    ' </summary>
    Public EmailAlertConfigured As String

    ' <summary>
    ' Gets or sets the SMTP ServerName
    ' </summary>
    Public SMTPServerName As String

    ' <summary>
    ' Gets or sets the Sender
    ' </summary>
    Public Sender As String

    ' <summary>
    ' Gets or sets the Recipients
    ' </summary>
    Public Recipients As String

    ' <summary>
    ' Gets or sets the alert trigger count
    ' </summary>
    Public AlertThreshold As Integer

    ' <summary>
    ' Gets or sets the EventID Description
    ' </summary>
    Public EventIDDescription As String

    ' <summary>
    ''''' Constructor.
    ' </summary>
    ' <param name="EventIDToListen">EventID</param>
    ' <param name="EmailConfigured">EmailAlert Configured</param>
    ' <param name="SMTPName">SMTP Server Name</param>
    ' <param name="SenderID">SenderID</param>
    ' <param name="RecipientsID">RecepientsID</param>
    ' <param name="AlertThresholdValue">AlertThresholdValue</param>
    ' <param name="EventIDDesc">EventIDDesc</param>
    Public Sub New(ByVal EventIDToListen As String, ByVal EmailConfigured As String, ByVal SMTPName As String, ByVal SenderID As String, ByVal RecipientsID As String, ByVal AlertThresholdValue As Integer, ByVal EventIDDesc As String)
        EventID = EventIDToListen
        EmailAlertConfigured = EmailConfigured
        SMTPServerName = SMTPName
        Sender = SenderID
        Recipients = RecipientsID
        AlertThreshold = AlertThresholdValue
        EventIDDescription = EventIDDesc
    End Sub
    Public Sub New()
    End Sub

End Class

''' <summary>
''' Class used to denote EventInfoSpecification.
''' </summary>
<Serializable()>
Public Class EventInfoSpecification : Inherits EventInfoForAlerts

    ''' <summary>
    ''' Gets or sets a value indicating whether IsEnhanceADChange.
    ''' </summary>
    <XmlIgnore()> _
    Public IsEnhanceADChange As Boolean

    ''' <summary>
    ''' Gets or sets a value indicating whether IsAlertChanges.
    ''' </summary>
    <XmlIgnore()> _
    Public IsAlertChanges As Boolean

    ''' <summary>
    ''''' Constructor.
    ''' </summary>
    ''' <param name="EnhanceADChange">EnhanceADChange</param>
    Public Sub New(ByVal EnhanceADChange As Boolean)
        ' Fixes the event ID to "4662" and leaves SMTP server, sender, recipients and description
        ' empty, with threshold 0. EmailAlertConfigured holds the text "False", and IsAlertChanges
        ' is always False.
        MyBase.New("4662", CStr(False), String.Empty, String.Empty, String.Empty, 0, String.Empty)
        IsEnhanceADChange = EnhanceADChange
        IsAlertChanges = False
    End Sub

    Public Sub New(ByVal EventIDToListen As String, ByVal EnhanceADChange As String, ByVal AlertChanges As String, ByVal SMTPName As String, ByVal SenderID As String, ByVal RecipientsID As String, ByVal AlertThresholdValue As Integer, ByVal EventIDDescription As String)
        ' The AlertChanges text is stored as EmailAlertConfigured as well as being used below to
        ' set IsAlertChanges.
        MyBase.New(EventIDToListen, AlertChanges, SMTPName, SenderID, RecipientsID, AlertThresholdValue, EventIDDescription)

        ' Only the exact, case-sensitive text "No" turns alerts off. Any other value, including
        ' "no", "False" or an empty string, sets IsAlertChanges True.
        If (AlertChanges = "No") Then
            ' CBool accepts "True", "False" or numeric text. Anything else throws
            ' InvalidCastException out of the constructor.
            IsEnhanceADChange = CBool(EnhanceADChange)
            IsAlertChanges = False
        Else
            IsEnhanceADChange = CBool(EnhanceADChange)
            IsAlertChanges = True
        End If


    End Sub

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor. IsEnhanceADChange and
    ''' IsAlertChanges are XmlIgnore, so after deserializing they keep their default False.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' Class used to denote server's info.
''' </summary>
Public Class ListenerMissionSettings : Inherits BaseClasses.UIADCConnection

    ''' <summary>
    ''' Nothing when built with the parameterless constructor, so callers must check it before
    ''' iterating.
    ''' </summary>
    Public EventIDInfo As Generic.List(Of EventInfoSpecification)

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Forwards to the base field. Getting or setting through either type reads and writes the same
    ''' stored value.
    ''' </summary>
    Public Overrides Property DCInputOption() As DomainControllerNameInputOptionEnum
        Get
            Return MyBase.DCInputOption
        End Get
        Set(value As DomainControllerNameInputOptionEnum)
            MyBase.DCInputOption = value
        End Set
    End Property
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="HostName">HostName</param>
    ''' <param name="DomainName">DomainName</param>
    ''' <param name="UserName">UserName</param>
    ''' <param name="EventIDDetails">Event IDs collection</param>
    ''' <param name="DCInputMode">DCInputMode</param>
    Public Sub New(ByVal HostName As String, _
                   ByVal DomainName As String, _
                   ByVal UserName As String, _
                   ByVal EventIDDetails As Generic.List(Of EventInfoSpecification), _
                   Optional ByVal DCInputMode As DomainControllerNameInputOptionEnum = DomainControllerNameInputOptionEnum.DCNameInputOptionUnknown)

        ' No password is passed, so Password on these settings stays Nothing unless set later.
        MyBase.New(HostName, DomainName, UserName, Nothing, DCInputMode)
        Me.EventIDInfo = EventIDDetails
        DCInputOption = DCInputMode

    End Sub
End Class

End Namespace
