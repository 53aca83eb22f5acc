' Holds the product's fixed names, file names and limits, together with shared license state and
' the logic that locates application data folders. Each path lookup calls RefreshConfigurationData
' to rebuild the shared paths: a fixed hidden folder under common application data, the
' configuration file inside it, and the data folder read from that configuration.
' ShowAboutScreenFromLicenseComponent hands these paths and two callbacks to the licensing
' component, then copies the license results into shared fields. When the data folder changes,
' OnAppDataFolderChange saves the new path and, after the user confirms, copies or moves the old
' contents with CopySettingsDirectory.
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml
Imports System.IO
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports Pelvera.Windows.Application
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.ServiceProcess.ServiceController

''' <summary>
'''     The Product class holds all the user-configurable properties of the product
''' These properties can be used from any UI or non UI component
''' </summary>
Public NotInheritable Class Product

    Private Const cModuleName As String = "Pelvera.ADChangeTracker.Common.Product"

    Public Const COMPANY_SHORT_NAME As String = "Pelvera"

    ''Banner Screen Texts
    Public Const PRODUCTLONGNAME As String = "Active Directory Change Tracker"
    Public Const PRODUCTSHORTNAME As String = "ADChangeTracker"
    Public Const PRODUCTLONGVERSION As String = "2.3.0.0"
    Public Const PRODUCTSHORTVERSION As String = "2.3"

    ''Product Configuration
    Public Const SERVICE_EVENT_LISTENER_PRODUCT_CODE As String = "{5F03ABC9-24D9-45DE-A70E-AEA509B3864C}"
    Public Const APP_DATA_FOLDER_VERSION As String = "2.x"

    Public Const DefaultCaption As String = "Active Directory Change Tracker (ADChangeTracker) v2.3"
    Public Const PRODUCT_TAG_LINE As String = "Change Auditing, Tracking and Analysis for Active Directory"

    ''Documentation
    Public Const HELPFILENAME As String = "ADChangeTracker.chm"

    ''Database Version
    Public Shared DBVersion As String


    ''Copyright and Contact Message
    Public Const COPYRIGHT As String = "Copyright © 2011-2013 Pelvera. All rights reserved."
    Public Const CONTACT As String = "Email: support@pelvera.example   Web: www.pelvera.example"

    ''Event Log Listener Service Constants
    ''Listener Service Properties
    Public Const SERVICE_EVENT_LISTENER_NAME As String = "ADCT Listener Service"
    Public Const SERVICE_EVENT_LISTENER_DESCRIPTION As String = "Listens to the security event logs of subscribed hosts, defined in Active Directory Change Tracker (ADChangeTracker)."

    ''Listener Service Deployment Properties
    Public Const SERVICE_EVENT_LISTENER_MSI_PACKAGE_NAME As String = "ADCTListenerService.msi"

    ''Bookmarks folder name
    Public Const EVENTLOG_BOOKMARK_EXTENSION As String = "bookmark.stream"
    Public Const BOOKMARK_FOLDER_NAME As String = "Bookmarks"

    Public Const MAX_EVALUATION_DOMAINS As Short = 1

    'Error log file name
    Public Const ERROR_LOG_FILE_NAME As String = "ADChangeTrackerErrorLog.Log"
    Public Const ERROR_LOG_BACKUP_FILE_NAME As String = "ADChangeTracker Backup ErrorLog.Log"

    'XML settings folder name
    Public Const XML_SETTINGS_FOLDER_NAME As String = "Settings"

    'Schedule Main Task name
    Public Const SCHEDULE_MAIN_TASK_NAME As String = "Auditing"

    'task folder name
    Public Const AUDITING_TASK_NAME As String = "ADChangeTracker-Auditing"

    ' RollBack constants
    Public Const GPO_BACKUP_LOCATION As String = "GPOs Backup"

    'Schedule Main Task .exe name
    Public Const SCHEDULE_EXE_NAME As String = "ADChangeTrackerReporter.Exe"

    ''Token Evaluator
    Public Const TOKEN_EVALUATOR_EXE_NAME As String = "ADChangeTrackerTokenEvaluator.exe"

#Region "Sevice Declarations"

    ''' <summary>
    ''' ApplicationName adds the evaluation suffix for Eval and NFRLicense only.
    ''' </summary>
    Enum EvalTypeEnum
        Expired = 0
        Eval = 1
        Full = 2
        NFRLicense = 3
        MultiServer = 4
    End Enum

#End Region


#Region "Product's Declarations for License Manager Static"
    'declarations for License Manager
    Public Shared EvalType As EvalTypeEnum
    Public Shared gIsEvalPeriodExpired As Boolean
    Public Shared LicenseType As String
    Public Shared LicenseDescription As String
    Public Shared LicenseDisplayName As String
    Public Shared LicenseCount As String
    Public Shared gstrCustomerName As String
    Public Shared gstrNumLicense As String
    Public Shared gstrTotalPeriod As String
    Public Shared gstrTotalNumberOfUnits As String
    Public Shared strUnitDisplayName As String
    Public Shared giCurrentEvalDay As Short
    ''' <summary>
    ''' Receives the raw integer from LicenseManagerInitialisation in
    ''' ShowAboutScreenFromLicenseComponent.
    ''' </summary>
    Public Shared giEvalFlag As Short
#End Region

#Region "Declarations for Product versions"
    Public Shared IsFullVersion As Boolean
    Public Shared IsEvalVersion As Boolean

    ''' <summary>
    ''' Stays empty until ShowAboutScreenFromLicenseComponent builds it from the evaluation period
    ''' and unit count.
    ''' </summary>
    Public Shared gstrPrintAlert As String = ""
#End Region

    ''Maximum Log File Size (in bytes) - 512 KB
    Public Const MAX_LOG_FILE_SIZE As Integer = 524288

#Region "Declaration for Local application data path"
    'Local application settings path
    Private Shared strAppSettingsPath As String
    'Local application data path
    Private Shared strApplicationDataPath As String
    'Configuration file name
    Private Shared strConfigFileName As String
    'Local current application data path
    Private Shared strAppDataPath As String
    'Hidden Local data path
    Public Shared hiddenAppDataPath As String
    'Application Data Folder Name
    Private Shared strAppName As String = "ADChangeTracker"
    'Application Configuration Changes
    Private Shared bReferesh As Boolean
#End Region

    'Old application data folder location
    Private strOldFolderLocation As String = ""

    ''' <summary>
    ''' Win32 call that RetrieveDataFromConfiguration uses to resolve a shell folder into the
    ''' supplied buffer when no configuration file exists.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHGetFolderPath")> _
    Private Shared Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As UInteger, <Out()> ByVal pszPath As StringBuilder) As Integer
    End Function

    Public Shared ReadOnly Property ApplicationName() As String
        Get
            ' Example: with EvalType NFRLicense the result is PRODUCTLONGNAME, " v",
            ' PRODUCTSHORTVERSION and " (Evaluation Version)"; Full, MultiServer and Expired get
            ' no suffix.
            Dim strApplicationSuffix As String = IIf(EvalType = EvalTypeEnum.Eval Or EvalType = EvalTypeEnum.NFRLicense, " (Evaluation Version)", String.Empty)

            Return String.Concat(PRODUCTLONGNAME, " v", PRODUCTSHORTVERSION, strApplicationSuffix)
        End Get
    End Property

    ''' <summary>
    ''' Reads an installer property from the serialized install state next to the executable. If the
    ''' file, the key or the property is missing or unreadable, it falls back to the common
    ''' application data folder plus PRODUCTSHORTNAME.
    ''' </summary>
    Public Shared Function RetrieveDataFromInstallState(ByVal propertyName As String) As String
        Dim strMessage As String
        Dim strProductDataPath As String = String.Empty
        Try
            strMessage = String.Empty
            ' Default result, kept when the install state holds no matching property.
            strProductDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), PRODUCTSHORTNAME)
            Dim strMSIFilePath As String = Path.Combine(Application.StartupPath, "ADChangeTrackerInstaller.InstallState")

            If File.Exists(strMSIFilePath) Then
                Dim streamMSIFile As Stream = Nothing
                Dim isInstallDirFound As Boolean = False
                Dim formatter As System.Runtime.Serialization.Formatters.Soap.SoapFormatter
                Dim msiTableEntries As Hashtable

                Try
                    ' FileShare.None asks for exclusive access, so the open fails while another
                    ' process holds the file; the inner catch then returns the default path.
                    streamMSIFile = New FileStream(strMSIFilePath, FileMode.[Open], FileAccess.Read, FileShare.None)
                    formatter = New System.Runtime.Serialization.Formatters.Soap.SoapFormatter()
                    msiTableEntries = DirectCast(formatter.Deserialize(streamMSIFile), Hashtable)

                    ' The install state is a Hashtable whose nested saved states form an array of
                    ' dictionaries; the first dictionary that contains propertyName supplies the
                    ' value.
                    If msiTableEntries IsNot Nothing And msiTableEntries.ContainsKey("_reserved_nestedSavedStates") Then
                        Dim idxEnum As System.Collections.IDictionary() = DirectCast(msiTableEntries("_reserved_nestedSavedStates"), System.Collections.IDictionary())
                        If idxEnum IsNot Nothing Then
                            For Each de As IDictionary In idxEnum
                                If de.Contains(propertyName) Then
                                    strProductDataPath = de(propertyName).ToString()
                                    isInstallDirFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If Not isInstallDirFound Then
                        strMessage = [String].Format("The INSTALLSTATE file '{0}' does not contain '{1}' information.", strMSIFilePath, propertyName)
                    End If

                Catch ex As Exception
                    strMessage = ex.Message
                    strProductDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), PRODUCTSHORTNAME)
                Finally
                    If streamMSIFile IsNot Nothing Then
                        streamMSIFile.Flush()
                        streamMSIFile.Close()
                        streamMSIFile = Nothing
                    End If
                    formatter = Nothing
                    msiTableEntries = Nothing
                End Try
                ' Leaving the outer Try here skips the not-found message and the reset below. The
                ' value found above, or the inner catch's fallback, is what gets returned.
                Exit Try
            End If

            ' Reached only when the install state file does not exist.
            strMessage = [String].Format("The INSTALLSTATE file '{0}' is not found in the installation folder.", strMSIFilePath)

            strProductDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), PRODUCTSHORTNAME)

        Catch ex As Exception
            strMessage = ex.Message
            strProductDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), PRODUCTSHORTNAME)
        End Try

        Return strProductDataPath
    End Function

    ''''''''''''''''''
    '' Program File Path
    ''''''''''''''''''
    Public Shared Function ProgramFilePath(ByRef FileName As String) As String
        ' Resolves against the executable's folder, not the data folder; an empty name yields that
        ' folder itself.
        Return IO.Path.Combine(Application.StartupPath, FileName)
    End Function
    ''''''''''''''''''

    ''''''''''''''''''
    ''Am Data File Path
    ''''''''''''''''''
    Public Shared Function CurrentPath(ByRef strFileName As String) As String
        ' Refreshing on each call means a changed data folder is picked up without a restart.
        RefreshConfigurationData() 'to get strAppDataPath
        Return IO.Path.Combine(strAppDataPath, strFileName)
    End Function

    ''''''''''''''''''
    ''Am Settings File Path
    ''''''''''''''''''
    Public Shared Function ApplicationSettingsPath(ByRef strFileName As String) As String
        Dim strXMLFolderName As String = Product.XML_SETTINGS_FOLDER_NAME
        ' Settings live in a subfolder of the current data folder, so their path moves along with
        ' it.
        strAppSettingsPath = Product.CurrentPath(strXMLFolderName)
        Return IO.Path.Combine(strAppSettingsPath, strFileName)
    End Function

    ''''''''''''''''''
    '' Local ADChangeTracker Path
    ''''''''''''''''''
    Public Shared Function HiddenApplicationDataPath(ByRef strFileName As String) As String
        RefreshConfigurationData() 'to get hiddenAppDataPath
        Return IO.Path.Combine(hiddenAppDataPath, strFileName)
    End Function


    Public Sub ShowAboutScreenFromLicenseComponent(ByRef OwnerForm As Object, _
                                    ByVal ISAtAtartUp As Boolean, _
                                    ByVal Productogo As Image)
        Try
            'declarations for License Manager
            Dim objLicenseManagerClientComponent As New Pelvera.Windows.Management.LicensingComponent()

            ' Paths are refreshed just before the call so the licensing component receives current
            ' values.
            bReferesh = True
            RefreshConfigurationData()
            ' The two AddressOf delegates let the licensing component report a data-folder change
            ' or a license activation back into this instance.
            objLicenseManagerClientComponent.ShowAboutScreenFromLicensingComponent(OwnerForm, ISAtAtartUp, Productogo, Product.ProgramFilePath(""), hiddenAppDataPath, strAppDataPath, strAppName, bReferesh, AddressOf OnAppDataFolderChange, AddressOf OnLicenseActivated)
            Dim iEvaltype As Integer = objLicenseManagerClientComponent.LicenseManagerInitialisation(Product.PRODUCTSHORTNAME, Product.PRODUCTSHORTVERSION, 1)
            ' Results 2 to 5 mark a non-evaluation copy and any other nonzero value an evaluation
            ' copy, while 0 leaves IsEvalVersion unchanged. For example, a result of 1 sets
            ' IsEvalVersion to True.
            If iEvaltype <> 0 Then
                If iEvaltype = 2 Or iEvaltype = 4 Then
                    Product.IsEvalVersion = False
                ElseIf iEvaltype = 3 Then
                    Product.IsEvalVersion = False
                ElseIf iEvaltype = 5 Then
                    Product.IsEvalVersion = False
                Else
                    Product.IsEvalVersion = True
                End If
            End If

            ' The raw result is stored even when it is 0.
            Product.giEvalFlag = CType(iEvaltype, Short)
            Product.gIsEvalPeriodExpired = objLicenseManagerClientComponent.LicenseVerificationCheck()
            Product.gstrCustomerName = objLicenseManagerClientComponent.GetCustomerName()
            Product.LicenseType = objLicenseManagerClientComponent.GetLicenseType()
            Product.LicenseDisplayName = objLicenseManagerClientComponent.GetDisplayName()
            Product.LicenseDescription = objLicenseManagerClientComponent.GetLicenseDescription()
            Product.gstrNumLicense = objLicenseManagerClientComponent.GetLicenseCount()
            Product.gstrTotalPeriod = objLicenseManagerClientComponent.TotalDaysInEval().ToString()
            Product.gstrTotalNumberOfUnits = objLicenseManagerClientComponent.NumberOfReports()
            Product.strUnitDisplayName = objLicenseManagerClientComponent.ReportToDisplay()
            Product.giCurrentEvalDay = objLicenseManagerClientComponent.CurrentDayInEval()
            ' Example: with gstrTotalPeriod "30", gstrTotalNumberOfUnits "10" and
            ' strUnitDisplayName "reports", the text reads as a 30-day evaluation copy that
            ' previews or prints only the first 10 reports.
            Product.gstrPrintAlert = "This is a " + Product.gstrTotalPeriod + "-day evaluation copy of Active Directory Change Tracker." + vbNewLine + "This evaluation version previews / prints only the first " + Product.gstrTotalNumberOfUnits + " " + Product.strUnitDisplayName + "."

        Catch ex As Exception
            ' Failures are only logged, so license fields assigned before the failure keep their
            ' new values and the rest keep their old ones.
            WriteToLog(cModuleName, "ShowAboutScreenFromLicenseComponent", ex.Message, 0L, "")
        End Try

    End Sub

    ''' <summary>
    ''' Method used to get Data from configuration 
    ''' </summary>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Shared Function RetrieveDataFromConfiguration() As String
        Dim strMessage As String = String.Empty
        Dim strProductDataPath As String = String.Empty
        Try
            ' strConfigFileName is set by RefreshConfigurationData. If that has not run yet, the
            ' name is Nothing, File.Exists returns False, and the shell-folder branch is used.
            If File.Exists(strConfigFileName) Then
                ProductConfiguration.ConfigurationManager.Deserialize()
                ' Example: a stored path of D:\Data becomes D:\Data\ plus PRODUCTSHORTNAME, while
                ' a path already ending in PRODUCTSHORTNAME, in any letter case, is used as is.
                If ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath.EndsWith(Product.PRODUCTSHORTNAME, StringComparison.InvariantCultureIgnoreCase) Then
                    strProductDataPath = ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath
                Else
                    strProductDataPath = Path.Combine(ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath, Product.PRODUCTSHORTNAME)
                End If
            Else
                ' CSIDL_COMMON_APPDATA selects the all-users application data folder, and the
                ' 300-character buffer receives the path.
                Const CSIDL_COMMON_APPDATA As Integer = 46
                Dim strPath As New StringBuilder(300)
                SHGetFolderPath(IntPtr.Zero, CSIDL_COMMON_APPDATA, IntPtr.Zero, 0, strPath)
                strProductDataPath = Path.Combine(strPath.ToString, PRODUCTSHORTNAME)
            End If
        Catch ex As Exception
            strMessage = ex.Message
            ' On error the result falls back to the user's documents folder, unlike the common
            ' application data fallback used in RetrieveDataFromInstallState.
            strProductDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), PRODUCTSHORTNAME)
        End Try
        Return strProductDataPath
    End Function

    ''' <summary>
    ''' Common method to get output folder path from Configuration xml file
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RefreshConfigurationData()
        ' The hidden folder is fixed under common application data, built from company, product
        ' and APP_DATA_FOLDER_VERSION segments; it does not follow the configured data folder.
        hiddenAppDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera\" + PRODUCTSHORTNAME + "\" + APP_DATA_FOLDER_VERSION)
        strConfigFileName = Path.Combine(hiddenAppDataPath, "ADChangeTrackerConfiguration.xml")
        ' Must follow the line above, because RetrieveDataFromConfiguration checks
        ' strConfigFileName.
        strAppDataPath = RetrieveDataFromConfiguration()
    End Sub

    ''' <summary>
    ''' Callback handed to the licensing component; only the Product value is logged, and other
    ''' values are ignored.
    ''' </summary>
    Private Sub OnLicenseActivated(ByVal objActiveProduct As LicenseManagerCompact.eventProductName)
        Try
            Select Case objActiveProduct
                Case LicenseManagerCompact.eventProductName.Product
                    WriteToLog(cModuleName, "OnLicenseActivated", "New license limit has been set", 0L, "")
            End Select

        Catch ex As Exception
            WriteToLog(cModuleName, "OnLicenseActivated", ex.Message, 0L, "")
        End Try
    End Sub

    Private Sub OnAppDataFolderChange(ByVal strOldFolder As String, ByVal strNewFolder As String)
        Try
            ' The new path is saved before refreshing, so RefreshConfigurationData reads it back
            ' and strAppDataPath gains the PRODUCTSHORTNAME ending when needed.
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath = strNewFolder
            ProductConfiguration.ConfigurationManager.Serialize()
            RefreshConfigurationData()

            If Not Directory.Exists(strAppDataPath) Then
                Directory.CreateDirectory(strAppDataPath)
            End If
            ' Setting the process current directory makes later relative paths resolve inside the
            ' new data folder.
            Environment.CurrentDirectory = strAppDataPath
            Dim diNewLocation As New DirectoryInfo(strAppDataPath)
            Dim isSubFolderCopy As Boolean
            Dim diOldLocation As New DirectoryInfo(strOldFolder)
            isSubFolderCopy = diNewLocation.FullName.StartsWith(diOldLocation.FullName + "\")

            WriteToLog(cModuleName, "OnAppDataFolderChange", "Old-" + diOldLocation.FullName, 0L, "")
            WriteToLog(cModuleName, "OnAppDataFolderChange", "New-" + diNewLocation.FullName, 0L, "")

            ' Copying runs only when the folders differ (ignoring case) and the old folder ends in
            ' a backslash plus PRODUCTSHORTNAME. Example: an old folder of C:\ProgramData\ plus
            ' PRODUCTSHORTNAME and a new folder of D:\Data give a new path of D:\Data\ plus
            ' PRODUCTSHORTNAME, so the prompt appears.
            If String.Compare(diOldLocation.FullName, diNewLocation.FullName, StringComparison.InvariantCultureIgnoreCase) <> 0 AndAlso _
               strOldFolder.EndsWith("\" + Product.PRODUCTSHORTNAME, StringComparison.InvariantCultureIgnoreCase) Then

                ' While a task process is running, only copying is offered, as a Yes or No
                ' question; moving is available only through the dialog branch.
                If EnsureApplicationInstanceRunning() Then
                    Dim result As DialogResult = MessageBox.Show("ADChangeTracker Task is currently running. You will be able to copy all contents that are available upto this instance. Do you wish to proceed?" + vbCrLf + vbCrLf + "Note: You can manually copy all application settings and data later from the old folder location to the new folder location.", "Copy data", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = DialogResult.Yes Then
                        strOldFolderLocation = diOldLocation.FullName
                        CopySettingsDirectory(diOldLocation, diNewLocation)
                    End If
                Else
                    Dim settingsCopierConfirmationDialog As New Dialogs.SettingsCopierConfirmationDialog()
                    If settingsCopierConfirmationDialog.ShowDialog() = DialogResult.OK Then
                        ' The dialog's choice decides whether files are moved or copied.
                        Dim isMoveSettings As Boolean = settingsCopierConfirmationDialog.SettingsCopierConfirmationDialogResult = Dialogs.SettingsCopierConfirmationType.MoveSettings
                        strOldFolderLocation = diOldLocation.FullName
                        CopySettingsDirectory(diOldLocation, diNewLocation, isMoveSettings)
                    Else
                        ' The new location gets its Settings folder, for the configuration file.
                        Directory.CreateDirectory(strAppDataPath + "\Settings")
                    End If
                End If
            Else
                WriteToLog(cModuleName, "OnAppDataFolderChange", "Move or Copy operation not triggered", 0L, "")
            End If

        Catch ex As Exception
            ' Failures are shown to the user and logged, but earlier steps, such as saving the
            ' configuration, are not undone.
            MessageBox.Show("The following error has occurred on changing Application Data Folder: " + vbCrLf + vbCrLf + ex.Message, PRODUCTSHORTNAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            WriteToLog(cModuleName, "OnAppDataFolderChange", ex.Message, 0L, "")
        End Try

    End Sub

    ''' <summary>
    ''' Walks the source tree depth first, copying or moving each file into the matching target
    ''' folder. A file that cannot be handled, such as one that already exists at the target when
    ''' copying, is logged and skipped.
    ''' </summary>
    Private Sub CopySettingsDirectory(ByVal diSource As DirectoryInfo, _
                                ByVal diTarget As DirectoryInfo, Optional ByVal isMoveSettings As Boolean = False)

        Try
            If isMoveSettings Then
                For Each fi As FileInfo In diSource.GetFiles()
                    Try
                        fi.MoveTo(Path.Combine(diTarget.FullName, fi.Name))
                    Catch ex As Exception
                        WriteToLog(cModuleName, "CopyDirectoryRecursively" + "-MoveFiles-" + fi.FullName + "-" + diTarget.FullName, ex.Message, 0L, "")
                    End Try
                Next
            Else
                For Each fi As FileInfo In diSource.GetFiles()
                    Try
                        fi.CopyTo(Path.Combine(diTarget.FullName, fi.Name))
                    Catch ex As Exception
                        WriteToLog(cModuleName, "CopyDirectoryRecursively" + "-CopyFiles-" + fi.FullName + "-" + diTarget.FullName, ex.Message, 0L, "")
                    End Try
                Next
            End If
            For Each diSourceSubDir As DirectoryInfo In diSource.GetDirectories()
                ' The new data folder is skipped when it lies inside the old one; otherwise the
                ' walk would descend into the target it is filling.
                If String.Compare(diSourceSubDir.FullName, New DirectoryInfo(strAppDataPath).FullName, StringComparison.InvariantCultureIgnoreCase) = 0 Then Continue For
                Try
                    ' CreateSubdirectory makes the matching target folder, or returns it if it
                    ' already exists, before recursing.
                    CopySettingsDirectory(diSourceSubDir, diTarget.CreateSubdirectory(diSourceSubDir.Name), isMoveSettings)
                Catch ex As Exception
                    WriteToLog(cModuleName, "CopyDirectoryRecursively" + "-Recursive-" + diSourceSubDir.FullName + "-" + diTarget.FullName, String.Empty, 0L, "")
                End Try
            Next
            ' In move mode the source folder is deleted only once it is empty; files or folders
            ' left by failed moves keep it in place and are logged.
            If isMoveSettings Then
                Try
                    Dim subdirectories As String() = Directory.GetDirectories(diSource.FullName)
                    If subdirectories.Length = 0 Then
                        Dim fileNames As String() = Directory.GetFiles(diSource.FullName)
                        If fileNames.Length = 0 Then
                            diSource.Delete()
                        Else
                            WriteToLog(cModuleName, "CopyDirectoryRecursively" + "-Delete empty directory-" + diSource.FullName, "The directory still contains some files", 0L, "")
                        End If
                    Else
                        WriteToLog(cModuleName, "CopyDirectoryRecursively" + "-Delete empty directory-" + diSource.FullName, "The directory still contains some sub-directories", 0L, "")
                    End If
                Catch ex As Exception
                    WriteToLog(cModuleName, "CopyDirectoryRecursively" + "-Delete empty directory-" + diSource.FullName + "-" + diTarget.FullName, ex.Message, 0L, "")
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to copy existing settings to the new location due to the following error" + vbCrLf + vbCrLf + ex.Message, PRODUCTSHORTNAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            WriteToLog(cModuleName, "CopyDirectoryRecursively" + "-" + diSource.FullName + "-" + diTarget.FullName, ex.Message, 0L, "")
        End Try
    End Sub

    ''See whether an instance of a main task is running from package manager
    Public Function EnsureApplicationInstanceRunning() As Boolean
        Dim bRunning As Boolean = False
        Dim aProcess As Process() = Nothing
        Try
            ' A running task cleaner or a running scheduler process each count as a running task,
            ' and the first match ends the check.
            aProcess = Process.GetProcessesByName("ADChangeTrackerTaskCleaner")
            If aProcess IsNot Nothing AndAlso aProcess.Length > 0 Then
                bRunning = True
                Exit Try
            End If
            aProcess = Nothing
            ' Process names exclude the extension, so .Exe is stripped from SCHEDULE_EXE_NAME.
            aProcess = System.Diagnostics.Process.GetProcessesByName(Path.GetFileNameWithoutExtension(Product.SCHEDULE_EXE_NAME))
            If aProcess IsNot Nothing AndAlso aProcess.Length > 0 Then
                bRunning = True
            End If
        Catch exInvalidOpr As InvalidOperationException
            ' Any error during the check counts as running, so the caller offers only the copy
            ' prompt.
            bRunning = True
            WriteToLog(cModuleName, "EnsureApplicationInstanceRunning", exInvalidOpr.Message, 0L, "")
        Catch ex As Exception
            bRunning = True
            WriteToLog(cModuleName, "EnsureApplicationInstanceRunning", ex.Message, 0L, "")
        End Try
        Return bRunning
    End Function

End Class
