' Runs long domain operations behind a progress display. CollectDomainList gathers the network's
' domains with their controllers. ValidateDomain resolves a controller's NETBIOS domain name and
' then tests the credentials. Each public method copies its arguments into member fields, starts a
' named process on ProcessStatus, and copies the fields back to its ByRef arguments once
' StartProcess returns, so it relies on that call returning only after the work is done.
' ProcessChanges handles ProcessStart and picks the worker by name, and status text goes through
' Me.Invoke onto the thread that owns this control's handle.
Imports Pelvera.ADChangeTracker.Manager
Imports System.DirectoryServices
Imports Pelvera.ADChangeTracker.Common

''' <summary>
''' Inherits Control so that it has a window handle to Invoke through.
''' </summary>
Public Class ProgressClass : Inherits System.Windows.Forms.Control
    Private Const MODULE_NAME As String = "ProgressClass"
    Private WithEvents ProcessStatus As Pelvera.Windows.Application.UI.ProcessStatusUpdater
    Private mobjDomainDetails As Dictionary(Of String, String())
    Private mobjDomainSelInfo As DomainSelectionInfo
    Private mstrErrorDescription As String
    Private mdtResult As DataTable
    Public Sub New()
        ProcessStatus = New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    End Sub

    Public Sub CollectDomainList(ByVal parent As System.Windows.Forms.Form, ByRef objDomainDetails As Dictionary(Of String, String()))
        ' The caller's dictionary is kept if no domains are found; when some are, it is replaced
        ' by a new dictionary rather than added to.
        mobjDomainDetails = objDomainDetails
        ProcessStatus.StartProcess(parent, "Collect All Domains", Nothing)
        objDomainDetails = mobjDomainDetails
    End Sub

    Private Sub ProcessChanges(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        ProcessStatus.CanCancel = False
        ' Control.Invoke fails unless a handle exists, so one is created before the first Invoke
        ' below.
        If IsHandleCreated = False Then CreateHandle()
        ' The names must match the strings passed to StartProcess exactly; any other name does
        ' nothing.
        Select Case CStr(e.ProcessName)
            Case "Collect All Domains"
                ' The domain list shows a marquee with no percentage. Validation turns it off and
                ' reports 25, then 50 after the NETBIOS lookup, then 75 after the credential
                ' check.
                ProcessStatus.MarqueeStyle = True
                Me.Invoke(New MethodInvoker(AddressOf ShowCollectingDomainsStatus))
                CollectAllDomains()
            Case "Validate Domain"
                ProcessStatus.MarqueeStyle = False
                Me.Invoke(New MethodInvoker(AddressOf ShowContactingStartedStatus))
                ' Cleared before any check, so an early exit or an exception leaves the selection
                ' marked invalid.
                mobjDomainSelInfo.IsDomainSelectionValid = False
                ValidateDomainInfo()
            Case "Export Reports"
        End Select
    End Sub
    Private Sub CollectAllDomains()
        Dim domains() As String
        Dim domainControllers() As String
        Dim network As Pelvera.Utilities.Network
        Dim result As Integer
        Dim domain As String
        Dim ex As Exception
        Try
            ReDim domains(-1)
            ReDim domainControllers(-1)
            network = New Pelvera.Utilities.Network()
            result = 0
            ' 0 is treated as success; any other result leaves mobjDomainDetails as the caller
            ' passed it.
            result = network.GetDomains(domains)
            If result = 0 Then
                If domains.Length > 0 Then
                    mobjDomainDetails = New Dictionary(Of String, String())
                    For Each domain In domains
                        ' The controller lookup's result is not checked; the domain is still added
                        ' with whatever array came back.
                        network.GetDomainControllersInDomain(domain, domainControllers)
                        ' A duplicate domain name makes Add throw; the exception is logged, and
                        ' the partly filled dictionary is what the caller receives. For example,
                        ' domains {"A","B"} yield two keys, each mapped to its own controller
                        ' array.
                        mobjDomainDetails.Add(domain, domainControllers)
                        ' Clearing the reference means the next lookup starts from Nothing rather
                        ' than from the array already stored for the previous domain.
                        domainControllers = Nothing
                    Next
                End If
            End If
        Catch ex
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(MODULE_NAME, "CollectAllDomains", ex.Message, 0, "")
        End Try
    End Sub
    Public Sub ValidateDomain(ByVal parent As System.Windows.Forms.Form, ByRef objDomainSelInfo As DomainSelectionInfo, ByRef ErrorDescription As String)
        mobjDomainSelInfo = objDomainSelInfo
        ' Reset so that an empty ErrorDescription after return means no message was recorded;
        ' exceptions are only logged and also leave it empty.
        mstrErrorDescription = ""
        ProcessStatus.StartProcess(parent, "Validate Domain", Nothing)
        objDomainSelInfo = mobjDomainSelInfo
        ErrorDescription = mstrErrorDescription
    End Sub
    Private Sub ValidateDomainInfo()
        Try
            Dim errorDescription As String
            Dim sNetBiosComputerName As String = ""
            Dim sNetBiosDomainName As String = ""
            errorDescription = ""
            'We first get the computer’s NETBIOS name from its FQDN, and then, the domain name to which it belongs.
            If GetNETBIOSComputerNameAndDomainName(mobjDomainSelInfo.DCName, mobjDomainSelInfo.UserName, mobjDomainSelInfo.AuthInfo, sNetBiosComputerName, sNetBiosDomainName, errorDescription) Then
                ' A successful lookup that yields a blank domain name still fails, with its own
                ' message.
                If String.IsNullOrEmpty(Trim(sNetBiosDomainName)) Then
                    mstrErrorDescription = "Unable to retrieve the domain name to which the computer belongs."
                    Exit Sub
                End If
                mobjDomainSelInfo.DomainName = sNetBiosDomainName
                ' Progress moves to 75 whether the credential check passed or not;
                ' IsDomainSelectionValid carries the outcome.
                ValidateDomainCredentials()
                Me.Invoke(New MethodInvoker(AddressOf ShowDomainValidatedStatus))
            Else
                mstrErrorDescription = "The following error occurred while connecting to " & mobjDomainSelInfo.DCName & ": " & vbCrLf & errorDescription
            End If
        Catch ex As Exception
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(MODULE_NAME, "ValidateDomainInfo", ex.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False with no error text when the controller name is empty or only spaces. The out
    ''' values start empty and are filled only on success. GetNetBiosName takes the domain name
    ''' before the computer name.
    ''' </summary>
    Private Function GetNETBIOSComputerNameAndDomainName(ByVal DCneme As String, ByVal UserName As String, ByVal AuthInfo As String, ByRef sNetBiosComputerName As String, ByRef sNetBiosDomainName As String, ByRef ErrorDescription As String) As Boolean
        Dim objAuditingInfo As AuditingInfoBase
        Dim errorNumber As Integer
        Dim netBiosComputerName As String = ""
        Dim netBiosDomainName As String = ""
        Try
            GetNETBIOSComputerNameAndDomainName = False
            sNetBiosComputerName = String.Empty
            sNetBiosDomainName = String.Empty

            If Not String.IsNullOrEmpty(Trim(DCneme)) Then
                objAuditingInfo = New AuditingInfoBase()
                If objAuditingInfo.GetNetBiosName(DCneme, UserName, AuthInfo, netBiosDomainName, netBiosComputerName, ErrorDescription) = True Then
                    'We will display the message here.
                    Me.Invoke(New MethodInvoker(AddressOf ShowNetBiosResolvedStatus))
                    sNetBiosComputerName = netBiosComputerName
                    sNetBiosDomainName = netBiosDomainName
                    GetNETBIOSComputerNameAndDomainName = True
                Else
                    GetNETBIOSComputerNameAndDomainName = False
                End If
            End If
            Exit Function
        Catch ex As Exception
            ' Err is filled from the caught exception, so this description matches ex.
            errorNumber = Err.Number
            ErrorDescription = Err.Description
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(MODULE_NAME, "GetNETBIOSComputerNameAndDomainName - " & DCneme, ex.Message, 0, "")
            GetNETBIOSComputerNameAndDomainName = False
        Finally
            objAuditingInfo = Nothing
        End Try


    End Function
    Private Sub ValidateDomainCredentials()
        Dim blnValidate As Boolean
        Dim dcName, domainName, userName As String
        Dim errorInfo As Object
        Dim ex As Exception
        Try
            errorInfo = Nothing
            ' IsDomainSelectionValid becomes True only when ADsOpenObject succeeds; every other
            ' path leaves it False.
            If Not mobjDomainSelInfo Is Nothing Then
                mobjDomainSelInfo.IsDomainSelectionValid = False
                blnValidate = True
                dcName = mobjDomainSelInfo.DCName
                domainName = mobjDomainSelInfo.DomainName
                userName = mobjDomainSelInfo.UserName
                Dim authInfo As String = mobjDomainSelInfo.AuthInfo
                Dim isFullVersion As Boolean = Pelvera.ADChangeTracker.Common.Product.IsFullVersion
                If blnValidate Then
                    'This call can not be executed on thread.
                    Me.Invoke(New MethodInvoker(AddressOf ShowContactingAndValidatingDc))
                    If Configuration.CommonFunctions.ADsOpenObject(domainName, dcName, userName, authInfo, False, True, errorInfo) = False Then
                        If Not IsNothing(errorInfo) Then
                            ' errorInfo is indexed late-bound, and element 1 holds the text shown.
                            ' This path reports through a message box, so mstrErrorDescription
                            ' stays empty.
                            MessageBox.Show("The following error occurred while connecting to " & Pelvera.ADChangeTracker.Common.Utilities.Quotes(dcName) & ":" & vbCrLf & errorInfo(1), "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            errorInfo = Nothing
                        End If
                    Else
                        mobjDomainSelInfo.IsDomainSelectionValid = True
                    End If
                End If
            End If
        Catch ex
            Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(MODULE_NAME, "ProgressClass", ex.Message, 0, "")
        End Try
    End Sub
    Private Sub ShowCollectingDomainsStatus()
        ProcessStatus.OnProcessStatusUpdate("Collecting domain list. Please wait...")
    End Sub
    ''' <summary>
    ''' The three "Contacting" updates differ only in percentage: 25 when validation starts, 50
    ''' after NETBIOS resolution and 75 after the credential check.
    ''' </summary>
    Private Sub ShowContactingStartedStatus()
        ProcessStatus.OnProcessStatusUpdate("Contacting " & mobjDomainSelInfo.DCName & ". Please wait...", 25)
    End Sub
    Private Sub ShowDomainValidatedStatus()
        ProcessStatus.OnProcessStatusUpdate("Contacting " & mobjDomainSelInfo.DCName & ". Please wait...", 75)
    End Sub
    Private Sub ShowNetBiosResolvedStatus()
        ProcessStatus.OnProcessStatusUpdate("Contacting " & mobjDomainSelInfo.DCName & ". Please wait...", 50)
    End Sub
    Private Sub ShowContactingAndValidatingDc()
        ProcessStatus.OnProcessStatusUpdate("Contacting and validating DC " & Pelvera.ADChangeTracker.Common.Utilities.Quotes(mobjDomainSelInfo.DCName) & ". Please wait...")
    End Sub
End Class
