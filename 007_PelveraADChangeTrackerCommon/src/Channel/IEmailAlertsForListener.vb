Imports System.Diagnostics

Namespace Channel
''' <summary>
''' StoreAndTriggerAlertDetails takes no arguments, so it reads its input from these three
''' properties. Set them before calling it.
''' </summary>
Public Interface IEmailAlertsForListener

    ''' <summary>
    ''' Stores the detailed(active directory) event related information
    ''' </summary>
    Property EventInfoSpecification As EventInfoSpecification


    ''' <summary>
    ''' Stores the basic eventlog record detail collected from eventlogreader
    ''' </summary>
    Property EventRecordDetail As Eventing.Reader.EventRecord

    ''' <summary>
    ''' Name of the log that is being watched and event records are retrieved.
    ''' </summary>
    Property LogPathName As String


    ''' <summary>
    ''' Store the activity and trigger alerts
    ''' </summary>
    Sub StoreAndTriggerAlertDetails()

End Interface
End Namespace
