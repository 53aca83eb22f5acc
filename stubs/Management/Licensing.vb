' Stand-in for the maker's licence component (Pelvera.Windows.Management.LicensingComponent,
' LicenseManagerCompact, LicenseComponent.LicenseProvider). No licence server can be had here:
' this stand-in always refuses. It reports the product as not licensed and its evaluation as
' expired, with an empty licence type, and its about screen is a plain dialog.

Namespace Global.Pelvera.Windows.Management

    Public Class LicensingComponent

        Public Delegate Sub AppDataFolderChangeCallback(ByVal oldFolder As String, ByVal newFolder As String)
        Public Delegate Sub LicenseActivatedCallback(ByVal product As Global.Pelvera.Windows.Application.LicenseManagerCompact.eventProductName)

        Public Sub ShowAboutScreenFromLicensingComponent(ByVal owner As Object, ByVal atStartUp As Boolean, ByVal logo As System.Drawing.Image,
                                                         ByVal programPath As String, ByVal hiddenDataPath As String, ByVal dataPath As String,
                                                         ByVal appName As String, ByRef refresh As Boolean,
                                                         ByVal onFolderChange As AppDataFolderChangeCallback, ByVal onActivated As LicenseActivatedCallback)
            Global.LicenseComponent.LicenseProvider.ShowRefusal(owner, appName)
        End Sub

        Public Function LicenseManagerInitialisation(ByVal productName As String, ByVal version As String, ByVal mode As Integer) As Integer
            Return 0
        End Function

        Public Function LicenseVerificationCheck() As Boolean
            Return True
        End Function

        Public Function GetCustomerName() As String
            Return String.Empty
        End Function

        Public Function GetLicenseType() As String
            Return String.Empty
        End Function

        Public Function GetDisplayName() As String
            Return "Not licensed"
        End Function

        Public Function GetLicenseDescription() As String
            Return "No licence could be verified; the evaluation period has expired."
        End Function

        Public Function GetLicenseCount() As String
            Return "0"
        End Function

        Public Function TotalDaysInEval() As Integer
            Return 0
        End Function

        Public Function NumberOfReports() As String
            Return "0"
        End Function

        Public Function ReportToDisplay() As String
            Return "reports"
        End Function

        Public Function CurrentDayInEval() As Short
            Return 0
        End Function

    End Class

End Namespace

Namespace Global.Pelvera.Windows.Application

    Public Class LicenseManagerCompact
        Public Enum eventProductName
            Product
        End Enum
    End Class

End Namespace

Namespace Global.LicenseComponent

    ''' <summary>The older licence provider: refuses in the same way.</summary>
    Public Class LicenseProvider

        Friend Shared Sub ShowRefusal(ByVal owner As Object, ByVal appName As String)
            Dim text As String = "This copy is not licensed: the evaluation period has expired."
            System.Windows.Forms.MessageBox.Show(TryCast(owner, System.Windows.Forms.IWin32Window), text, "About " & appName)
        End Sub

        Public Sub ShowAboutScreen(ByVal owner As Object, ByVal atStartUp As Boolean, ByVal logo As System.Drawing.Image, ByVal programPath As String, ByVal dataPath As String)
            ShowRefusal(owner, "ADChangeTracker")
        End Sub

        Public Function CheckLicense(ByVal productName As String, ByVal version As String, ByVal mode As Integer) As Integer
            Return 0
        End Function

        Public Function CheckLicenseEventEx() As Boolean
            Return True
        End Function

        Public Function CustomerName() As String
            Return String.Empty
        End Function

        Public Function LicenseDisplayName() As String
            Return "Not licensed"
        End Function

        Public Function LicenseDescription() As String
            Return String.Empty
        End Function

        Public Function Licenses() As String
            Return "0"
        End Function

        Public Function LicensePeriod() As Integer
            Return 0
        End Function

        Public Function LicensedUnits() As String
            Return "0"
        End Function

        Public Function LicensedUnitsDisplayName() As String
            Return "reports"
        End Function

        Public Function LicenseEffectiveDate() As Short
            Return 0
        End Function

    End Class

End Namespace
