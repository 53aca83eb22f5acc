''' <summary>
''' Progress dialog that Main.ExportReportswithProgressBar shows: runs the SQL or SQLite export on a
''' background thread, shows ExportProgStatus.taskStatus and lets the user cancel.
''' </summary>
Public Class ProgressBarDiag
    Inherits Form
    Private ReadOnly objSet As ExportProgressSettings
    Private ReadOnly objExportMain As Main
    Private ReadOnly lblStatus As New Label With {.Dock = DockStyle.Top, .Height = 30, .Text = "Processing..."}
    Private ReadOnly prgBar As New ProgressBar With {.Dock = DockStyle.Top, .Style = ProgressBarStyle.Marquee}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}
    Private ReadOnly tmrStatus As New Timer With {.Interval = 300}
    Private WithEvents bgwExport As New ComponentModel.BackgroundWorker

    Public Sub New(ByVal objexportSet As ExportProgressSettings, ByVal ObjMain As Main)
        objSet = objexportSet
        objExportMain = ObjMain
        Text = mGlob.ProductShortName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ControlBox = False
        ClientSize = New Size(360, 90)
        Controls.AddRange(New Control() {btnCancel, prgBar, lblStatus})
        AddHandler tmrStatus.Tick, Sub() lblStatus.Text = ExportProgStatus.taskStatus
        AddHandler btnCancel.Click, Sub() ExportProgStatus.isTaskCancel = True
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ExportProgStatus.isTaskCancel = False
        ExportProgStatus.taskStatus = "Processing..."
        tmrStatus.Start()
        bgwExport.RunWorkerAsync()
    End Sub

    Private Sub bgwExport_DoWork(sender As Object, e As ComponentModel.DoWorkEventArgs) Handles bgwExport.DoWork
        With objSet
            If .isSQL Then
                objExportMain.ExportReportsInteractivewithSQL(.CustomformatObject, .SQLQuery, .DatabaseName_SQL, .SqlServername, .AuthenticationMode_SQL, .UserName, .Password, .IsHighlightNeeded, .ItemstoHighlightwithColor, .Columnkey, .ItemstoHiglight, .PermissionstoHighlight, .AccounttoHighlight, .IsCompareACLs, .ItemstoHighlightwithBackColor, .ColumnName, .grdDataTable)
            Else
                objExportMain.ExportReportsInteractivewithSQLite(.CustomformatObject, .ApplicationDBFilename, .StrSQliteQuery, .IsHighlightNeeded, .ItemstoHighlightwithColor, .Columnkey, .ItemstoHiglight, .PermissionstoHighlight, .AccounttoHighlight, .IsCompareACLs, .ItemstoHighlightwithBackColor, .ColumnName, .grdDataTable, .IncludeGrouping)
            End If
        End With
    End Sub

    Private Sub bgwExport_RunWorkerCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs) Handles bgwExport.RunWorkerCompleted
        tmrStatus.Stop()
        DialogResult = If(ExportProgStatus.isTaskCancel, DialogResult.Cancel, DialogResult.OK)
        Close()
    End Sub
End Class
