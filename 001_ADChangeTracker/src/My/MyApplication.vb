' Checks at startup that the program's dependencies load, and reports any that fail. Each ProgID
' in a list is created with CreateObject. Each failure adds the library name, the error number in
' hex and the error description to a report. Next, one object from each of several managed
' libraries is constructed and checked for Nothing. If any check fails, the report is written to
' the log and shown in a warning box, and the function returns False; otherwise it returns True.
Option Strict Off
Option Explicit On

Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.ADChangeTracker.Collector
Imports Pelvera.ADChangeTracker.Utility
Imports Pelvera.Utilities

Namespace My
    Partial Friend Class MyApplication

        Public Function CheckRequiredDLLs() As Boolean

            ' Errors do not throw here; execution resumes at the next line. A failed New therefore
            ' leaves obj unchanged, and obj is reset to Nothing after every check, so the Nothing
            ' tests below detect the failure.
            On Error Resume Next

            Dim f As Boolean
            Dim i As Short
            Dim obj As Object
            Dim strDlls As String
            Dim CODLL() As String

            strDlls = String.Empty

            f = True

            ' Each entry is a COM ProgID; adding an entry here adds it to the registration check.
            CODLL = New String() {"ADCTSCHEDULEMGR.JobScheduler"}

            strDlls = "Date: " & Now & vbNewLine & "The following dll(s)/ocx(s) are not found/not registered properly" & vbNewLine & vbNewLine

            For i = 0 To UBound(CODLL)
                ' Clearing first keeps an earlier iteration's error from being reported against
                ' this ProgID.
                Err.Clear()
                obj = CreateObject(CODLL(i))
                If Not Err.Number = 0 Then
                    f = False
                    ' The library label is the text before the first dot plus "dll". For example,
                    ' "ADCTSCHEDULEMGR.JobScheduler" yields "ADCTSCHEDULEMGRdll - " followed by
                    ' the hex error number and its description.
                    strDlls = strDlls & CODLL(i).Substring(0, CODLL(i).IndexOf(".")) & "dll - " & Hex(Err.Number) & " - " & Err.Description & vbNewLine
                End If
                obj = Nothing
            Next

            ' From here on, each managed library is probed by constructing one of its types; obj
            ' was set to Nothing just before, so Nothing afterwards means the construction failed.
            obj = New LicenseComponent.LicenseProvider

            If obj Is Nothing Then
                strDlls &= "ZalvaVik.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If

            obj = New Pelvera.Utilities.Network

            If obj Is Nothing Then
                strDlls &= "Pelvera.Utilities.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If

            obj = New Pelvera.Windows.Application.Text.Cryptographer

            If obj Is Nothing Then
                strDlls &= "Pelvera.Windows.Application.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If

            obj = New Pelvera.DirectoryServices.RecipientSelectionInfo

            If obj Is Nothing Then
                strDlls &= " Pelvera.DirectoryServices.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If


            obj = New Pelvera.ADChangeTracker.Manager.Audit

            If obj Is Nothing Then
                strDlls &= " Pelvera.ADChangeTracker.Manager.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If

            obj = New Pelvera.ADChangeTracker.Collector.ADSnapshot

            If obj Is Nothing Then
                strDlls &= " Pelvera.ADChangeTracker.Collector.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If

            obj = New Pelvera.ADChangeTracker.Utility.ActiveDirectory

            If obj Is Nothing Then
                strDlls &= " Pelvera.ADChangeTracker.Utility.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If

            obj = New Pelvera.ADChangeTracker.Common.ProfileManagerBase

            If obj Is Nothing Then
                strDlls &= " Pelvera.ADChangeTracker.Common.dll - Automation Error " & vbNewLine
                f = False
            Else
                obj = Nothing
            End If

            ' The report is logged and shown only when at least one check failed; otherwise it is
            ' discarded silently.
            If Not f Then
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog("ApplicationEvents", "CheckRequiredDLLs", strDlls, 0, "")
                MessageBox.Show(strDlls, "ADChangeTracker - Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' The function returns True only when none of the checks above cleared the flag.
            CheckRequiredDLLs = f

        End Function

    End Class
End Namespace
