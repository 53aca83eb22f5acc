' Stand-in for the COM server GPMgmt.GPM (the Group Policy Management Console, gpmgmt.dll) as 011 GroupPolicy and
' 001 frmDCSelection call it through 011's GPMGMTLib interfaces. The GPOs are the domain's groupPolicyContainer
' objects, read over LDAP as SECURITY_GPMC_USER / SECURITY_GPMC_PASSWORD (the Windows user the console runs as);
' a GPO's settings are its INI files (GPT.INI, GptTmpl.inf, ...) in the DC's sysvol, the folder SECURITY_GPMC_SYSVOL
' names. A backup is a copy of the GPO's files in a folder of the backup directory with a record, Backup.xml; the
' report is XHTML: a heading before each "container" div, per file and per section, and a table of its settings.
Imports System.Collections
Imports System.DirectoryServices
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace GPMgmt

    <ProgId("GPMgmt.GPM")>
    Public Class GPM
        Implements GPMGMTLib.GPM

        Public Function GetDomain(ByVal bstrDomain As String, ByVal bstrDomainController As String, ByVal lDCFlags As Integer) As GPMGMTLib.GPMDomain Implements GPMGMTLib.GPM.GetDomain
            ' lDCFlags is ignored here, and with no controller named the domain name itself is
            ' bound, which leaves the choice of DC to DNS; in GPMC those flags choose between the
            ' PDC and any DC.
            Return New GPMDomain(bstrDomain, If(String.IsNullOrEmpty(bstrDomainController), bstrDomain, bstrDomainController))
        End Function

        Public Function GetBackupDir(ByVal bstrBackupDir As String) As GPMGMTLib.GPMBackupDir Implements GPMGMTLib.GPM.GetBackupDir
            Return New GPMBackupDir(bstrBackupDir)
        End Function

        Public Function CreateSearchCriteria() As GPMGMTLib.GPMSearchCriteria Implements GPMGMTLib.GPM.CreateSearchCriteria
            Return New GPMSearchCriteria()
        End Function

        ''' <summary>The settings in the INI files under the folder: per file (its path in the folder) and section, a
        ''' table with a row of name and value for each setting.</summary>
        Friend Shared Function Report(ByVal folder As String) As String
            Dim body As New XElement("body")
            For Each file As String In Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Where(Function(f) {".ini", ".inf"}.Contains(Path.GetExtension(f).ToLowerInvariant())).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase)
                Dim sections As New XElement("div", New XAttribute("class", "container"))
                Dim settings As XElement = Nothing
                For Each line As String In System.IO.File.ReadAllLines(file).Select(Function(l) l.Trim()).Where(Function(l) l <> "" AndAlso Not l.StartsWith(";"))
                    If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                        settings = New XElement("table")
                        sections.Add(New XElement("h3", line.Substring(1, line.Length - 2)), New XElement("div", New XAttribute("class", "container"), settings))
                    ElseIf settings IsNot Nothing Then
                        Dim pair As String() = line.Split({"="c}, 2)
                        settings.Add(New XElement("tr", New XElement("td", pair(0).Trim()), New XElement("td", If(pair.Length > 1, pair(1).Trim(), ""))))
                    End If
                Next
                body.Add(New XElement("h2", file.Substring(folder.TrimEnd("/"c).Length + 1).Replace("/", "\")), sections)
            Next
            Return New XElement("html", body).ToString(SaveOptions.DisableFormatting)
        End Function
    End Class

    ''' <summary>
    ''' Holds no clauses, unlike GPMC's search criteria, whose Add builds a filter; SearchGPOs and
    ''' SearchBackups return everything.
    ''' </summary>
    Public Class GPMSearchCriteria
        Implements GPMGMTLib.GPMSearchCriteria
    End Class

    ''' <summary>A list of GPOs or of backups.</summary>
    Public Class GPMCollection
        Implements GPMGMTLib.GPMGPOCollection, GPMGMTLib.GPMBackupCollection
        Private ReadOnly _items As IList

        Public Sub New(ByVal items As IList)
            _items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class GPMDomain
        Implements GPMGMTLib.GPMDomain
        Private ReadOnly _domain, _server As String

        Public Sub New(ByVal domain As String, ByVal server As String)
            _domain = domain
            _server = server
        End Sub

        ''' <summary>Every GPO of the domain (the criteria given are empty).</summary>
        Public Function SearchGPOs(ByVal pIGPMSearchCriteria As GPMGMTLib.GPMSearchCriteria) As GPMGMTLib.GPMGPOCollection Implements GPMGMTLib.GPMDomain.SearchGPOs
            Dim policies As String = "LDAP://" & _server & "/CN=Policies,CN=System,DC=" & _domain.Replace(".", ",DC=")
            Using root As New DirectoryEntry(policies, Environment.GetEnvironmentVariable("SECURITY_GPMC_USER"), Environment.GetEnvironmentVariable("SECURITY_GPMC_PASSWORD")),
                  searcher As New DirectorySearcher(root, "(objectClass=groupPolicyContainer)", {"cn", "displayName", "distinguishedName", "whenChanged", "gPCFileSysPath"}, SearchScope.OneLevel)
                Return New GPMCollection(searcher.FindAll().Cast(Of SearchResult)().Select(Function(r) New GPMGPO(r.Properties)).ToList())
            End Using
        End Function
    End Class

    Public Class GPMGPO
        Implements GPMGMTLib.GPMGPO
        Private ReadOnly _id, _name, _path, _folder As String
        Private ReadOnly _changed As Date

        Public Sub New(ByVal gpc As ResultPropertyCollection)
            _id = CStr(gpc("cn")(0))
            _name = CStr(gpc("displayName")(0))
            _path = CStr(gpc("distinguishedName")(0))
            Dim changed As Object = gpc("whenChanged")(0)
            _changed = If(TypeOf changed Is Date, CDate(changed), Date.ParseExact(CStr(changed), "yyyyMMddHHmmss.0Z", CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal))
            ' \\domain\sysvol\<rest> is <rest> in the sysvol folder of the DC.
            _folder = IO.Path.Combine({Environment.GetEnvironmentVariable("SECURITY_GPMC_SYSVOL")}.Concat(CStr(gpc("gPCFileSysPath")(0)).TrimStart("\"c).Split("\"c).Skip(2)).ToArray())
        End Sub

        Public Property DisplayName As String Implements GPMGMTLib.IGPMGPO.DisplayName
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                ' GPMC renames the GPO when this property is set; the stub refuses instead.
                Throw New NotSupportedException("Renaming a GPO is not part of the GPMC stand-in.")
            End Set
        End Property

        Public ReadOnly Property Path As String Implements GPMGMTLib.IGPMGPO.Path
            Get
                Return _path
            End Get
        End Property

        Public ReadOnly Property ID As String Implements GPMGMTLib.IGPMGPO.ID
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property ModificationTime As Date Implements GPMGMTLib.IGPMGPO.ModificationTime
            Get
                Return _changed.ToLocalTime()
            End Get
        End Property

        ''' <summary>Copies the GPO's files into a new folder of the backup directory with the record of the backup; a
        ''' failure is the result's status.</summary>
        Public Function Backup(ByVal bstrBackupDir As String, ByVal bstrComment As String, Optional ByRef pvarGPMProgress As Object = Nothing, Optional ByRef pvarGPMCancel As Object = Nothing) As GPMGMTLib.GPMResult Implements GPMGMTLib.IGPMGPO.Backup
            ' The progress and cancel arguments are ignored, and the backup runs to its end before
            ' returning, where GPMC can report progress and be cancelled through them.
            Dim folder As String = IO.Path.Combine(bstrBackupDir, Guid.NewGuid().ToString("B").ToUpperInvariant())
            Try
                For Each source As String In Directory.GetFiles(_folder, "*", SearchOption.AllDirectories)
                    Dim target As String = folder & source.Substring(_folder.Length)
                    Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
                    File.Copy(source, target)
                Next
                Directory.CreateDirectory(folder)
                Dim record As New XElement("Backup", New XAttribute("GPOID", _id), New XAttribute("GPODisplayName", _name), New XAttribute("Comment", bstrComment))
                record.Save(IO.Path.Combine(folder, "Backup.xml"))
                Return New GPMResult(New GPMBackup(folder), Nothing)
            Catch ex As Exception
                Return New GPMResult(Nothing, ex)
            End Try
        End Function

        Public Function GenerateReport(ByVal GPMReportType As GPMGMTLib.GPMReportType, Optional ByRef pvarGPMProgress As Object = Nothing, Optional ByRef pvarGPMCancel As Object = Nothing) As GPMGMTLib.GPMResult Implements GPMGMTLib.IGPMGPO.GenerateReport
            ' The report type is ignored: every call returns the same XHTML listing of the INI
            ' files, where GPMC produces an HTML or an XML report as asked.
            Return New GPMResult(GPM.Report(_folder), Nothing)
        End Function
    End Class

    Public Class GPMBackupDir
        Implements GPMGMTLib.GPMBackupDir
        Private ReadOnly _folder As String

        Public Sub New(ByVal folder As String)
            _folder = folder
        End Sub

        ''' <summary>Every backup in the directory (the criteria given are empty).</summary>
        Public Function SearchBackups(ByVal pIGPMSearchCriteria As GPMGMTLib.GPMSearchCriteria) As GPMGMTLib.GPMBackupCollection Implements GPMGMTLib.GPMBackupDir.SearchBackups
            Return New GPMCollection(Directory.GetDirectories(_folder).Where(Function(d) File.Exists(Path.Combine(d, "Backup.xml"))).Select(Function(d) New GPMBackup(d)).ToList())
        End Function
    End Class

    Public Class GPMBackup
        Implements GPMGMTLib.GPMBackup
        Private ReadOnly _folder As String
        Private ReadOnly _record As XElement

        Public Sub New(ByVal folder As String)
            _folder = folder
            _record = XElement.Load(Path.Combine(folder, "Backup.xml"))
        End Sub

        Public ReadOnly Property GPOID As String Implements GPMGMTLib.IGPMBackup.GPOID
            Get
                Return _record.@GPOID
            End Get
        End Property

        Public ReadOnly Property GPODisplayName As String Implements GPMGMTLib.IGPMBackup.GPODisplayName
            Get
                Return _record.@GPODisplayName
            End Get
        End Property

        Public Function GenerateReport(ByVal GPMReportType As GPMGMTLib.GPMReportType, Optional ByRef pvarGPMProgress As Object = Nothing, Optional ByRef pvarGPMCancel As Object = Nothing) As GPMGMTLib.GPMResult Implements GPMGMTLib.IGPMBackup.GenerateReport
            Return New GPMResult(GPM.Report(_folder), Nothing)
        End Function
    End Class

    Public Class GPMResult
        Implements GPMGMTLib.GPMResult
        Private ReadOnly _result As Object
        Private ReadOnly _failure As Exception

        Public Sub New(ByVal result As Object, ByVal failure As Exception)
            _result = result
            _failure = failure
        End Sub

        Public ReadOnly Property Result As Object Implements GPMGMTLib.GPMResult.Result
            Get
                Return _result
            End Get
        End Property

        ''' <summary>Throws the operation's failure, if any.</summary>
        Public Sub OverallStatus() Implements GPMGMTLib.GPMResult.OverallStatus
            If _failure IsNot Nothing Then Throw New COMException(_failure.Message, _failure)
        End Sub
    End Class

End Namespace
