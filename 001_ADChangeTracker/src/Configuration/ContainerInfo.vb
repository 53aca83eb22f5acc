' Holds one container's settings: its distinguished name, its domain name and whether
' subcontainers are included. The subcontainer flag is the only value with a default.
Option Strict Off
Option Explicit On

Namespace Configuration
Friend Class ContainerInfo

    Private myDistinguishedName As String
    Private myIncludeSubContainers As Boolean
    Private myDomainName As String

    Public Property DistinguishedName() As String
        Get
            DistinguishedName = myDistinguishedName
        End Get
        Set(ByVal Value As String)
            myDistinguishedName = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            DomainName = myDomainName
        End Get
        Set(ByVal Value As String)
            myDomainName = Value
        End Set
    End Property

    Public Property IncludeSubContainers() As Boolean
        Get
            IncludeSubContainers = myIncludeSubContainers
        End Get
        Set(ByVal Value As Boolean)
            myIncludeSubContainers = Value
        End Set
    End Property

    Public Sub New()
        ' A new instance reports IncludeSubContainers as True until a caller sets it to False; the
        ' string properties stay Nothing until assigned.
        myIncludeSubContainers = True 'By default
    End Sub

End Class
End Namespace
