Imports System.Data.SqlClient
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.Windows.Application.UI

Namespace Configuration
Friend Class ChangeReportsForm
    Inherits Control

    Private Const CLASS_NAME As String = "frmChangeReports"

    ''' <summary>
    ''' Prefix for the per-domain table names built in GetMissingDetails. It is set by
    ''' collectmissingData before the process starts.
    ''' </summary>
    Private DomainName As String = String.Empty
    ''' <summary>
    ''' Declared WithEvents so that ProcessStatus_ProcessStart runs when StartProcess raises
    ''' ProcessStart.
    ''' </summary>
    Private WithEvents ProcessStatus As ProcessStatusUpdater = New ProcessStatusUpdater(False)
    ''' <summary>
    ''' These four fields are overwritten for each grid row that is handled and hold only the
    ''' current row's values.
    ''' </summary>
    Private ObjectClass As String = String.Empty
    Private ObjectPath As String = String.Empty
    Private ChangeTime As String = String.Empty
    Private PropertyDisplayName As String = String.Empty
    Private oDataGrid As DataGridView

    ''' <summary>
    ''' Entry point: keeps the grid and domain for the handler, then starts the process named
    ''' "Search missing datas". That name must match the Case in ProcessStatus_ProcessStart, or no
    ''' row is handled.
    ''' </summary>
    Public Sub collectmissingData(ByVal parent As Form, ByVal grdData As DataGridView, ByVal strDomain As String)
        oDataGrid = grdData
        DomainName = strDomain
        ProcessStatus.StartProcess(parent, "Search missing datas", Nothing)
    End Sub

    Private Sub ProcessStatus_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        ProcessStatus.CanCancel = False
        ' Invoke on a control without a window handle throws, so a handle is created before the
        ' status update is marshalled.
        If Not IsHandleCreated Then
            CreateHandle()
        End If
        Dim oRows As DataGridViewRow
        Select Case e.ProcessName
            Case "Search missing datas"
                ProcessStatus.MarqueeStyle = True
                Invoke(New ProcessStatusCallback(Sub() ProcessStatus.OnProcessStatusUpdate("Refreshing data. Please wait...")))
                ' Only rows whose cell 7 is empty are looked up. Cells 1, 2, 4 and 8 supply the
                ' object path, class, property display name and change time for that row.
                For Each oRows In oDataGrid.Rows
                    If oRows.Cells(7).Value = String.Empty Then
                        ObjectPath = oRows.Cells(1).Value.ToString
                        ObjectClass = oRows.Cells(2).Value.ToString
                        PropertyDisplayName = oRows.Cells(4).Value.ToString
                        ' This text becomes the start of a one-second window. If it is T, the
                        ' queries match [Change made on] values from T up to, but not including, T
                        ' plus one second.
                        ChangeTime = frmChangeReports.GetChangeTimeText(oRows.Cells(8).Value)
                        GetMissingDetails(ObjectClass, ObjectPath, ChangeTime, PropertyDisplayName)
                    End If
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Resolves one change across three tables. Matching rows are moved from ADCT_Listener_Logs
    ''' into the domain's log dump table. If the dump table then holds matches, their "Change made
    ''' by" is written into the matching rows of the domain's ADCT_TS_D table.
    ''' </summary>
    Private Sub GetMissingDetails(ByVal strClass As String, ByVal strObjectpath As String, ByVal strChangedtime As String, ByVal strproperty As String)
        Dim oSQLDataReader As SqlDataReader = Nothing
        Dim oSQLDatatable As DataTable = Nothing

        Dim strSQLQuery As String = String.Empty

        Dim oCon As SqlConnection = Nothing
        Dim strTempQuery As String = String.Empty
        Dim strChangeDetails As String = ""
        Dim strErrFillter As String = ""
        Dim strBackUpTable As String = ""
        Dim strTableName As String = ""
        Dim strBackuptoquery As String = ""
        Dim oDatatable As DataTable
        Try
            If Database.OpenSQLConnection(Utilities.SQLDBName, oCon, "GetMissingDetails", "") Then
                ' The two path display names are searched in the logs under property "Name". Any
                ' other display name matches as a prefix, so "Description" matches every logged
                ' property name starting with "Description".
                If strproperty = "Object Path(ADS Path)" Or strproperty = "Distinguished Name" Then
                    strChangeDetails = " WHERE [Object Path]=" & Utilities.Quotes(strObjectpath) & _
                             " AND [Object Type]=" & Utilities.Quotes(strClass) & _
                             " AND [Property Name]=" & Utilities.Quotes("Name") & _
                             " AND ([Change made on]>=" & Utilities.Quotes(strChangedtime) & _
                             " AND [Change made on] < DATEADD(second,1," & Utilities.Quotes(strChangedtime) & "))"
                Else
                    strChangeDetails = " WHERE [Object Path]=" & Utilities.Quotes(strObjectpath) & _
                            " AND [Object Type]=" & Utilities.Quotes(strClass) & _
                            " AND [Property Name] like" & Utilities.Quotes(strproperty & "%") & _
                            " AND ([Change made on]>=" & Utilities.Quotes(strChangedtime) & _
                            " AND [Change made on] < DATEADD(second,1," & Utilities.Quotes(strChangedtime) & "))"
                End If

                ' With DomainName "corp" this gives [corp-ADCT_LogDumps]. The square brackets let
                ' the hyphen stand in a table name.
                strTableName = DomainName & "-ADCT_LogDumps"
                strTempQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] {2} ", strTableName, "ADCT_Listener_Logs", strChangeDetails)
                ' The delete runs only if the insert succeeded. If the insert fails, the listener
                ' rows stay in place.
                If Database.ExecuteQuery(strTempQuery, oCon, "") Then
                    Dim strlogslist As String = String.Format("DELETE FROM [{0}] {1}", "ADCT_Listener_Logs", strChangeDetails)
                    Database.ExecuteQuery(strlogslist, oCon, "")
                End If
                ' The dump table is read with the same filter, so rows moved there by earlier
                ' calls are found as well.
                strErrFillter = "SELECT * FROM [" & strTableName & "]" & strChangeDetails
                oSQLDataReader = Database.OpenDataReaderWithQuery(strErrFillter, oCon, "GetMissingDetails")
                If oSQLDataReader IsNot Nothing AndAlso oSQLDataReader.HasRows Then
                    strBackuptoquery = DomainName & "-ADCT_TS_D"
                    strErrFillter = "SELECT * FROM [" & strBackuptoquery & "] WHERE [Object Path]=" & Utilities.Quotes(strObjectpath) & _
                               " AND [Object Class]=" & Utilities.Quotes(strClass) & _
                               " AND [Property Name]=" & Utilities.Quotes(strproperty) & _
                               " AND ([Change made on]>=" & Utilities.Quotes(strChangedtime) & _
                               " AND [Change made on] < DATEADD(second,1," & Utilities.Quotes(strChangedtime) & "))"
                    ' ADCT_TS_D is filtered on [Object Class] and the exact property name, not on
                    ' [Object Type] and a prefix. The table is loaded once, before the loop.
                    oDatatable = Database.OpenDataTableWithQuery(strErrFillter, oCon, "GetMissingDetails")
                    ' The same UPDATE is repeated for each dump row. When several dump rows match,
                    ' the value from the last row read is the one that remains.
                    While oSQLDataReader.Read()
                        If oDatatable IsNot Nothing AndAlso oDatatable.Rows.Count > 0 Then
                            strTempQuery = "UPDATE [" & strBackuptoquery & "] SET [Change made by]=" & Utilities.Quotes(oSQLDataReader("Change made by").ToString()) & " WHERE [Object Path]=" & Utilities.Quotes(strObjectpath) & _
                                        " AND [Object Class]=" & Utilities.Quotes(strClass) & _
                                        " AND [Property Name]=" & Utilities.Quotes(strproperty) & _
                                        " AND ([Change made on]>=" & Utilities.Quotes(strChangedtime) & _
                                        " AND [Change made on] < DATEADD(second,1," & Utilities.Quotes(strChangedtime) & "))"
                            Database.ExecuteQuery(strTempQuery, oCon, "GetMissingDetails")
                        End If
                    End While
                End If
                strErrFillter = ""

            End If

        Catch ex As System.Exception
            ' Errors are logged and not rethrown, so the loop in ProcessStatus_ProcessStart goes
            ' on with the next row.
            Utilities.WriteToLog(CLASS_NAME, "GetMissingDetails", ex.Message, 0, "")
        Finally
            ' Runs on success and on error alike: the reader is closed first, then the connection
            ' is handed back to Database.CloseSQLCOnnection.
            If oSQLDataReader IsNot Nothing Then
                oSQLDataReader.Close()
            End If
            oSQLDataReader = Nothing
            Database.CloseSQLCOnnection(oCon)
        End Try
    End Sub
End Class
End Namespace
