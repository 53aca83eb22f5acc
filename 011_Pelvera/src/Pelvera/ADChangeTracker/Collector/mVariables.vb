' Shared enumerations, flag constants and a Win32 declaration the collector uses to interpret
' Active Directory values. Enum and constant values mirror the numeric codes that the directory
' and Windows return, so they are compared against or masked with raw attribute values rather than
' renumbered.
Imports System.Runtime.InteropServices
Imports System
Imports System.Data.SqlClient
Imports Pelvera.ADChangeTracker.Utility.ActiveDirectory


Namespace Pelvera.ADChangeTracker.Collector
Public Module mVariables

    ''' <summary>
    ''' Unknown is -1, so it cannot collide with the positive audit actions.
    ''' </summary>
    Public Enum AuditTypeEnum
        Changed = 1
        Added = 2
        Removed = 3
        Enabled = 4
        Disabled = 5
        Unknown = -1
    End Enum

    ''' <summary>
    ''' Values match the domainControllerFunctionality strings mapped in GetActiveDirectoryVersion;
    ''' there is no member for 1.
    ''' </summary>
    Public Enum ActiveDirectoryVersionEnum
        Unknown = -1
        DS_BEHAVIOR_WIN2000 = 0
        DS_BEHAVIOR_WIN2003 = 2
        DS_BEHAVIOR_WIN2008 = 3
        DS_BEHAVIOR_WIN2008R2 = 4
        DS_BEHAVIOR_WIN2012 = 5
    End Enum

    Public Enum GroupTypeEnum
        ''' <summary>
        ''' Bit flags: a group type combines a scope bit with SECURITY_ENABLED for security groups,
        ''' so test members with And.
        ''' </summary>
        ADS_GROUP_TYPE_GLOBAL_GROUP = &H2
        ADS_GROUP_TYPE_DOMAIN_LOCAL_GROUP = &H4
        ''' <summary>
        ''' Shares &amp;H4 with DOMAIN_LOCAL, so converting 4 back to a name cannot tell the two
        ''' apart.
        ''' </summary>
        ADS_GROUP_TYPE_LOCAL_GROUP = &H4
        ADS_GROUP_TYPE_UNIVERSAL_GROUP = &H8
        ''' <summary>
        ''' In VB, &amp;H80000000 is a negative Integer literal (-2147483648), the sign bit, so test
        ''' it with And rather than a greater-than comparison.
        ''' </summary>
        ADS_GROUP_TYPE_SECURITY_ENABLED = &H80000000
    End Enum

    ''' <summary>
    ''' Flags for userAccountControl; ADS_UF_SERVER_TRUST_ACCOUNT (&amp;H2000 = 8192) is the bit
    ''' that FindAllDomainControllers filters on.
    ''' </summary>
    Public Enum UserFlagEnum
        ADS_UF_SCRIPT = &H1
        ADS_UF_ACCOUNTDISABLE = &H2
        ADS_UF_HOMEDIR_REQUIRED = &H8
        ADS_UF_LOCKOUT = &H10
        ADS_UF_PASSWD_NOTREQD = &H20
        ADS_UF_PASSWD_CANT_CHANGE = &H40
        ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED = &H80
        ADS_UF_TEMP_DUPLICATE_ACCOUNT = &H100
        ADS_UF_NORMAL_ACCOUNT = &H200
        ADS_UF_INTERDOMAIN_TRUST_ACCOUNT = &H800
        ADS_UF_WORKSTATION_TRUST_ACCOUNT = &H1000
        ADS_UF_SERVER_TRUST_ACCOUNT = &H2000
        ADS_UF_DONT_EXPIRE_PASSWD = &H10000
        ADS_UF_MNS_LOGON_ACCOUNT = &H20000
        ADS_UF_SMARTCARD_REQUIRED = &H40000
        ADS_UF_TRUSTED_FOR_DELEGATION = &H80000
        ADS_UF_NOT_DELEGATED = &H100000
        ADS_UF_USE_DES_KEY_ONLY = &H200000
        ADS_UF_DONT_REQUIRE_PREAUTH = &H400000
        ADS_UF_PASSWORD_EXPIRED = &H800000
        ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION = &H1000000
        ADS_UF_PARTIAL_SECRETS_ACCOUNT = &H4000000
    End Enum


    Public Enum GPOActionToPerform
        BackupGPO = 1
        CompareGPO = 2
        ''' <summary>
        ''' ExportGPO aliases CompareGPO, so both have value 2 and a Select Case cannot separate
        ''' them.
        ''' </summary>
        ExportGPO = CompareGPO
    End Enum

    Public Const TRUST_ATTRIBUTE_NON_TRANSITIVE As Integer = &H1
    Public Const TRUST_ATTRIBUTE_UPLEVEL_ONLY As Integer = &H2
    Public Const TRUST_ATTRIBUTE_QUARANTINED_DOMAIN As Integer = &H4
    Public Const TRUST_ATTRIBUTE_FOREST_TRANSITIVE As Integer = &H8
    Public Const TRUST_ATTRIBUTE_CROSS_ORGANIZATION As Integer = &H10
    Public Const TRUST_ATTRIBUTE_WITHIN_FOREST As Integer = &H20
    Public Const TRUST_ATTRIBUTE_TREAT_AS_EXTERNAL As Integer = &H40
    Public Const TRUST_ATTRIBUTE_TRUST_USES_RC4_ENCRYPTION As Integer = &H80
    Public Const TRUST_ATTRIBUTE_TREE_PARENT As Integer = &H400000
    Public Const TRUST_ATTRIBUTE_TREE_ROOT As Integer = &H800000

    ''' <summary>
    ''' Direction values combine two bits: BIDIRECTIONAL 3 equals INBOUND 1 Or OUTBOUND 2, and
    ''' DISABLED 0 has neither.
    ''' </summary>
    Public Const TRUST_DIRECTION_DISABLED As Integer = &H0
    Public Const TRUST_DIRECTION_INBOUND As Integer = &H1
    Public Const TRUST_DIRECTION_OUTBOUND As Integer = &H2
    Public Const TRUST_DIRECTION_BIDIRECTIONAL As Integer = &H3

    Public Const DC_FLAG_USE_THIS_DC As Integer = &H0

    ''' <summary>
    ''' Looks up the name of the account for the SID on the specified system.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef systemName As String, ByVal psid() As Byte, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef accountName As String, ByRef cbAccount As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean


End Module
End Namespace
