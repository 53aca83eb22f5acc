' Holds two parallel sets of string constants for thirteen kinds of directory object: a readable
' display name and a directory class name for each. Entries in the two regions pair up by the
' suffix after OBJECT_DISPLAY_NAME_ and OBJECT_CLASS_NAME_, so adding a kind means adding one
' constant to each region.
Namespace TWKZN
''' <summary>
''' Module members can be used unqualified anywhere in this namespace.
''' </summary>
Module ChangeTrackerConstants
#Region "Objects Display Name"


    ''' <summary>
    ''' Singular, unlike the other display names, and equal to its class-name counterpart.
    ''' </summary>
    Public Const OBJECT_DISPLAY_NAME_DOMAINS As String = "Domain"

    Public Const OBJECT_DISPLAY_NAME_ORGANIZATIONAL_UNITS As String = "Organizational Units"

    Public Const OBJECT_DISPLAY_NAME_COMPUTER_ACCOUNTS As String = "Computer Accounts"

    Public Const OBJECT_DISPLAY_NAME_SITES As String = "Sites"

    Public Const OBJECT_DISPLAY_NAME_USERS As String = "Users"

    Public Const OBJECT_DISPLAY_NAME_GROUPS As String = "Groups"

    Public Const OBJECT_DISPLAY_NAME_CONTACTS As String = "Contacts"

    Public Const OBJECT_DISPLAY_NAME_RSOP As String = "RSoP"

    Public Const OBJECT_DISPLAY_NAME_GPOS As String = "Group Policy Objects"

    Public Const OBJECT_DISPLAY_NAME_WMI_FILTERS As String = "WMI Filters"

    Public Const OBJECT_DISPLAY_NAME_PSOS As String = "Password Settings Objects"

    Public Const OBJECT_DISPLAY_NAME_STARTER_GPOS As String = "Starter GPOs"

    Public Const OBJECT_DISPLAY_NAME_FOREIGN_SECURITY_PRINCIPALS As String = "Foreign Security Principals"
#End Region

#Region "Objects Directory Class Name"

    ''' <summary>
    ''' Class names are single words with no spaces, unlike several display names.
    ''' </summary>
    Public Const OBJECT_CLASS_NAME_DOMAINS As String = "Domain"

    Public Const OBJECT_CLASS_NAME_ORGANIZATIONAL_UNITS As String = "OrganizationalUnit"

    Public Const OBJECT_CLASS_NAME_COMPUTER_ACCOUNTS As String = "Computer"

    Public Const OBJECT_CLASS_NAME_SITES As String = "Site"

    Public Const OBJECT_CLASS_NAME_USERS As String = "User"

    Public Const OBJECT_CLASS_NAME_GROUPS As String = "Group"

    Public Const OBJECT_CLASS_NAME_CONTACTS As String = "Contact"

    Public Const OBJECT_CLASS_NAME_RSOP As String = "RSoPReport"

    ''' <summary>
    ''' Display and class names differ here, so one cannot be derived from the other.
    ''' </summary>
    Public Const OBJECT_CLASS_NAME_GPOS As String = "GroupPolicyContainer"

    Public Const OBJECT_CLASS_NAME_WMI_FILTERS As String = "WMIFilter"

    Public Const OBJECT_CLASS_NAME_PSOS As String = "PasswordSettingsObject"

    Public Const OBJECT_CLASS_NAME_STARTER_GPOS As String = "StarterGPO"

    Public Const OBJECT_CLASS_NAME_FOREIGN_SECURITY_PRINCIPALS As String = "ForeignSecurityPrincipal"

#End Region

End Module


End Namespace
