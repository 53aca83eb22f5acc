' Supports the change-tracker manager with database creation, a NetBIOS lookup of a remote
' machine, and fixed lists of object display names and report columns. GetNetBiosName calls
' NetWkstaGetInfo at level 100. When that call returns 5, it uses MapNetworkPath to open an IPC$
' connection with the given credentials and retries once, and UnMapNetworkPath cancels that
' connection afterwards. GetActiveDirectoryObjectNames and ConvertObjectNametoClassName share the
' same thirteen display names, so a name added to one needs a match in the other. Failures are
' logged through Utilities.WriteToLog under ClassName rather than thrown.
Imports Pelvera.ADChangeTracker.Common
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Pelvera.ADChangeTracker.Manager
Public Class AuditingInfoBase
    Private ClassName As String = "Pelvera.ADChangeTracker.AuditingInfoBase"


#Region "Code for Creation of DB"

    ''' <summary>
    ''' Returns True only when the database named by Utilities.SQLDBName was absent, was created,
    ''' and a connection to it then opened. If the database already exists, or creation or the
    ''' connection fails, flag keeps its False start value and False is returned. Exceptions are
    ''' logged and also give False.
    ''' </summary>
    Public Function CheckDB() As Boolean

        Try
            Dim flag As Boolean = False
            Dim cn As SqlClient.SqlConnection = Nothing

            If Database.DoesDatabaseExist(Utilities.SQLDBName) = False Then
                If Database.CreateDatabase(Utilities.SQLDBName) = False Then
                    Utilities.WriteToLog(ClassName, "CheckDB", "Failed to create SQL Database")
                    flag = False
                Else
                    ' The connection comes back in cn by reference and is closed only on this
                    ' path, after the table names are read.
                    If Database.OpenSQLConnection(Utilities.SQLDBName, cn, "CheckDB") Then
                        Dim names As List(Of String) = Database.GetAllTableNamesinDB(cn)
                        names.Clear()
                        cn.Close()
                        flag = True
                    End If
                End If
            End If

            Return flag
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "CheckDB", ex.Message)
            Return False
        End Try
    End Function

#End Region


#Region "Get Machine Netbios name"

    ''' <summary>
    ''' Managed copy of the level-100 workstation record. Field order and LPWStr marshalling must
    ''' match the native layout, because GetNetBiosName copies the returned buffer into it with
    ''' Marshal.PtrToStructure.
    ''' </summary>
    Private Structure WKSTA_INFO_100
        Public wki100_platform_id As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public wki100_computername As String
        <MarshalAs(UnmanagedType.LPWStr)> Public wki100_langroup As String
        Public wki100_ver_major As Integer
        Public wki100_ver_minor As Integer
    End Structure

    ''' <summary>
    ''' Both netapi32 calls are declared Unicode to match the LPWStr fields above. NetWkstaGetInfo
    ''' allocates the buffer it returns in BufPtr, which is released with NetApiBufferFree.
    ''' </summary>
    Private Declare Unicode Function NetWkstaGetInfo Lib "netapi32.dll" (ByVal Server As String, ByVal Level As Integer, ByRef BufPtr As IntPtr) As Integer
    Private Declare Unicode Function NetApiBufferFree Lib "netapi32.dll" (ByVal Buffer As IntPtr) As Long
    ''' <summary>
    ''' The mpr.dll calls are declared Auto, so NETRESOURCE uses LPTStr strings to follow the same
    ''' character set.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal name As String, ByVal flags As Integer, ByVal force As Boolean) As Integer
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hwndOwner As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUsername As String, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' Passed by reference to WNetAddConnection3, with the four enum fields first and the four
    ''' strings after, in the native field order.
    ''' </summary>
    Public Structure NETRESOURCE
        Public dwScope As ResourceScope
        Public dwType As ResourceType
        Public dwDisplayType As ResourceDisplayType
        Public dwUsage As ResourceUsage
        <MarshalAsAttribute(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAsAttribute(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAsAttribute(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAsAttribute(UnmanagedType.LPTStr)> Public pProvider As String
    End Structure

    Public Enum ResourceScope As Integer
        RESOURCE_CONNECTED = 1
        RESOURCE_GLOBALNET
        RESOURCE_REMEMBERED
        RESOURCE_RECENT
        RESOURCE_CONTEXT
    End Enum

    Public Enum ResourceType As Integer
        RESOURCETYPE_ANY
        RESOURCETYPE_DISK
        RESOURCETYPE_PRINT
        RESOURCETYPE_RESERVED
    End Enum

    Public Enum ResourceDisplayType As Integer
        RESOURCEDISPLAYTYPE_GENERIC
        RESOURCEDISPLAYTYPE_DOMAIN
        RESOURCEDISPLAYTYPE_SERVER
        RESOURCEDISPLAYTYPE_SHARE
        RESOURCEDISPLAYTYPE_FILE
        RESOURCEDISPLAYTYPE_GROUP
        RESOURCEDISPLAYTYPE_NETWORK
        RESOURCEDISPLAYTYPE_ROOT
        RESOURCEDISPLAYTYPE_SHAREADMIN
        RESOURCEDISPLAYTYPE_DIRECTORY
        RESOURCEDISPLAYTYPE_TREE
        RESOURCEDISPLAYTYPE_NDSCONTAINER
    End Enum

    Public Enum ResourceUsage As Integer
        RESOURCEUSAGE_CONNECTABLE = &H1
        RESOURCEUSAGE_CONTAINER = &H2
        RESOURCEUSAGE_NOLOCALDEVICE = &H4
        RESOURCEUSAGE_SIBLING = &H8
        RESOURCEUSAGE_ATTACHED = &H10
        ''' <summary>
        ''' Combines 1, 2 and &amp;H10 to give &amp;H13 (19); NOLOCALDEVICE and SIBLING are not
        ''' included.
        ''' </summary>
        RESOURCEUSAGE_ALL = (RESOURCEUSAGE_CONNECTABLE Or RESOURCEUSAGE_CONTAINER Or RESOURCEUSAGE_ATTACHED)
    End Enum

    ''' <summary>
    ''' On success, fills DomainName with the workgroup or domain and DCName with the computer name
    ''' reported by ServerName. UserName and Password are used only when the first query returns 5.
    ''' On a nonzero final result, ErrorMessage gets the Win32 text for that code and False is
    ''' returned.
    ''' </summary>
    Public Function GetNetBiosName(ByVal ServerName As String, ByRef UserName As String, ByRef Password As String, ByRef DomainName As String, ByRef DCName As String, ByRef ErrorMessage As String) As Boolean
        GetNetBiosName = False

        Try
            Dim target As WKSTA_INFO_100
            Dim buf As IntPtr = IntPtr.Zero
            ' Level 100 selects the WKSTA_INFO_100 layout, and buf receives a buffer allocated by
            ' the API.
            Dim ReturnValue As Integer = NetWkstaGetInfo(ServerName, 100, buf)
            Dim ShareErrorCode As Integer
            Dim Mapped As Boolean = False

            ' The mapping result in ShareErrorCode is not checked, so the retried query's return
            ' value alone decides the outcome.
            If ReturnValue = 5 Then
                Call MapNetworkPath(ServerName, UserName, Password, ShareErrorCode)
                Mapped = True
                ReturnValue = NetWkstaGetInfo(ServerName, 100, buf)
            End If

            If ReturnValue <> 0 Then
                Dim eax As New System.ComponentModel.Win32Exception(ReturnValue)
                ErrorMessage = eax.Message
                Utilities.WriteToLog(ClassName, "GetMachineNetBiosDomain", "Error occurred while binding to the computer: " & ServerName & "-" & eax.Message)
                eax = Nothing
                GetNetBiosName = False
            ElseIf ReturnValue = 0 Then
                ' Copies the native record, strings included, into a managed structure before the
                ' buffer is freed below.
                Dim pWkstaInfo100 As Object = Marshal.PtrToStructure(buf, GetType(WKSTA_INFO_100))
                target = CType(pWkstaInfo100, WKSTA_INFO_100)

                DomainName = target.wki100_langroup
                DCName = target.wki100_computername
                GetNetBiosName = True
            End If

            target = Nothing

            ' The IPC$ connection is cancelled after any success and after any mapping attempt,
            ' even when this call did not create it.
            If ReturnValue = 0 OrElse Mapped Then
                UnMapNetworkPath(ServerName, ShareErrorCode)
            End If

            If IntPtr.Zero <> buf Then
                NetApiBufferFree(buf)
                buf = Nothing
            End If
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "GetMachineNetBiosDomain", ex.Message)
            GetNetBiosName = False
        End Try
    End Function

    ''' <summary>
    ''' Connects to \\ServerName\IPC$ with the given credentials and puts the WNetAddConnection3
    ''' result in ErrorCode, or -1 if an exception is thrown.
    ''' </summary>
    Private Sub MapNetworkPath(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String, ByRef ErrorCode As Integer)
        Try
            Dim oNetResource As New NETRESOURCE
            Dim RemoteName As String = ""

            RemoteName = "\\" & ServerName & "\IPC$"
            'Code added for Delink the already connected path if any
            Dim resulttemp As Integer = WNetCancelConnection2(RemoteName, 0, False)

            oNetResource.dwScope = ResourceScope.RESOURCE_GLOBALNET
            oNetResource.dwType = ResourceType.RESOURCETYPE_ANY
            oNetResource.dwDisplayType = ResourceDisplayType.RESOURCEDISPLAYTYPE_SERVER
            oNetResource.dwUsage = ResourceUsage.RESOURCEUSAGE_CONNECTABLE
            oNetResource.lpLocalName = Nothing
            oNetResource.lpRemoteName = RemoteName
            oNetResource.pProvider = Nothing

            ' Window handle 0 and flags 0; in this API the password comes before the user name.
            Dim result As Integer = WNetAddConnection3(0, oNetResource, Password, UserName, 0)

            ErrorCode = result
        Catch ex As Exception
            ErrorCode = -1
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the \\ServerName\IPC$ connection without forcing it and reports the API result in
    ''' ErrorCode, or -1 if an exception is thrown.
    ''' </summary>
    Private Sub UnMapNetworkPath(ByVal ServerName As String, ByRef ErrorCode As Integer)
        Dim result As Integer
        Try
            Dim RemoteName As String = ""
            RemoteName = "\\" & ServerName & "\IPC$"
            result = WNetCancelConnection2(RemoteName, 0, False)
        Catch ex As Exception
            result = -1    'Generic Error
        End Try
        ErrorCode = result
    End Sub

#End Region

#Region "Get All Object Display Names"
    ''' <summary>
    ''' Returns a new list of the thirteen object display names in a fixed order; each has a
    ''' matching case in ConvertObjectNametoClassName.
    ''' </summary>
    Public Function GetActiveDirectoryObjectNames() As List(Of String)
        Dim temp As New List(Of String)

        temp.Add("Domain")
        temp.Add("Sites")
        temp.Add("Organizational Units")
        temp.Add("Computer Accounts")
        temp.Add("Users")
        temp.Add("Groups")
        temp.Add("Contacts")
        temp.Add("Foreign Security Principals")
        temp.Add("RSoP")
        temp.Add("Group Policy Objects")
        temp.Add("Starter GPOs")
        temp.Add("WMI Filters")
        temp.Add("Password Settings Objects")

        Return temp
    End Function


    'Get the '.objecttype' property from ActiveDirectoryAudit View from a ObjectDisplayName. 
    'This is to be used only by the operations of reports module
    Public Function ConvertObjectNametoClassName(ByVal ObjectDisplayName As String) As String
        ' For example, "Computer Accounts" gives "Computer"; any name not listed here gives an
        ' empty string.
        Select Case ObjectDisplayName
            Case "Computer Accounts"
                ConvertObjectNametoClassName = "Computer"
            Case "Contacts"
                ConvertObjectNametoClassName = "Contact"
            Case "Domain"
                ConvertObjectNametoClassName = "Domain"
            Case "Foreign Security Principals"
                ConvertObjectNametoClassName = "ForeignSecurityPrincipal"
            Case "Group Policy Objects"
                ConvertObjectNametoClassName = "GroupPolicyContainer"
            Case "Groups"
                ConvertObjectNametoClassName = "Group"
            Case "Organizational Units"
                ConvertObjectNametoClassName = "OrganizationalUnit"
            Case "Password Settings Objects"
                ConvertObjectNametoClassName = "PasswordSettingsObject"
            Case "RSoP"
                ConvertObjectNametoClassName = "RSoPReport"
            Case "Sites"
                ConvertObjectNametoClassName = "Site"
            Case "Starter GPOs"
                ConvertObjectNametoClassName = "StarterGPO"
            Case "Users"
                ConvertObjectNametoClassName = "User"
            Case "WMI Filters"
                ConvertObjectNametoClassName = "WMIFilter"
            Case Else
                ConvertObjectNametoClassName = ""
        End Select
    End Function

#End Region

#Region "Get All Display Fields"
    ''' <summary>
    ''' Returns the nine report column captions. Dim columns(8) gives indexes 0 through 8, so adding
    ''' a column means raising the bound as well.
    ''' </summary>
    Public Function GetAllDisplayFieldsList() As String()
        Dim columns(8) As String

        columns(0) = "Object Name"
        columns(1) = "Object Path"
        columns(2) = "Object Class"
        columns(3) = "Change Type"
        columns(4) = "Property Name"
        columns(5) = "Old Value"
        columns(6) = "New Value"
        columns(7) = "Change made by"
        columns(8) = "Change made on"

        Return columns
    End Function
#End Region
End Class
End Namespace
