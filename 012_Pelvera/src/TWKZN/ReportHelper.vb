' Sets the columns of a report DataTable according to a settings name, logging failures instead of
' throwing them.
Imports System.Data
Imports Pelvera.ADChangeTracker.Common

Namespace TWKZN
Friend Module ReportHelper
    Private Const MODULE_NAME As String = "Manager.Audit"

    ''' <summary>
    ''' ByRef lets an unrecognised name set the caller's variable to Nothing.
    ''' </summary>
    Public Sub SetReportHeader(ByVal SettingsName As String, ByRef SettingsDataTable As DataTable)
        Try
            If SettingsDataTable Is Nothing Then
                Utilities.WriteToLog(MODULE_NAME, "SetReportHeader", "DataTable is Nothing", 0L, "")
                Return
            End If

            ' Columns are cleared before the name is checked, so an unmatched name empties the
            ' table before the reference is set to Nothing.
            SettingsDataTable.Columns.Clear()
            Select Case SettingsName
                Case "Highest USN Settings"
                    ' Every column is typed as String, including the date and USN value.
                    SettingsDataTable.Columns.Add("Domain Name", GetType(String))
                    SettingsDataTable.Columns.Add("Host Name", GetType(String))
                    SettingsDataTable.Columns.Add("Date", GetType(String))
                    SettingsDataTable.Columns.Add("Highest USN Value", GetType(String))

                Case ""

                Case ""
                    ' Do nothing 
                Case Else
                    SettingsDataTable = Nothing
            End Select
        Catch ex As Exception
            ' After logging, the exception is swallowed, so the caller gets no error signal.
            Utilities.WriteToLog(MODULE_NAME, "SetReportHeader", ex.Message, 0L, "")
        End Try
    End Sub


End Module
End Namespace
