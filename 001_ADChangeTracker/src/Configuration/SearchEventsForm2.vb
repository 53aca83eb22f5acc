Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.Windows.Application.UI
Imports System.Data.SqlClient
Imports System.Text


Namespace Configuration
''' <summary>
''' Archives and then reads audit events for each selected domain and host. CollectTable stores the
''' caller's DataTable and connection, then starts a status process. Its ProcessStart handler runs
''' CheckandMoveData and then CollectData, in that order, so the read sees the rows just moved.
''' DomainNames is a "|"-separated list of "domain;host" entries. For each entry, GetSqlQuery builds
''' one WHERE clause, which is used first to copy and delete rows from ADCT_Listener_Logs and later
''' to select them from that domain's dump table. The fields logTableName, whereClause and sqlQuery
''' are overwritten for every entry.
''' </summary>
Class SearchEventsForm2
    Inherits Control

    ''' <summary>
    ''' WithEvents lets ProcessStatus_ProcessStart handle this updater's ProcessStart event.
    ''' </summary>
    Private WithEvents ProcessStatus As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' CollectTable replaces this with the caller's table, so the rows that Fill adds for every
    ''' domain end up in that same object.
    ''' </summary>
    Dim resultTable As DataTable = New DataTable()
    Dim sqlConnection As SqlConnection
    Dim moduleName As String = "frmSearchEventsReports"
    Dim searchSettings As ReportCriteria
    Dim logTableName As String
    Dim whereClause As String
    Dim sqlQuery As String

    Public Property SearchSettingsObject() As ReportCriteria
        Get
            Return searchSettings
        End Get
        Set(ByVal Value As ReportCriteria)
            searchSettings = Value
        End Set
    End Property
    ''' <summary>
    ''' After StartProcess returns, the ByRef argument is set back to resultTable, which is the
    ''' object the caller passed in.
    ''' </summary>
    Public Sub CollectTable(ByVal parent As Form, ByRef objTable As DataTable, ByVal SQlCon As SqlConnection)
        resultTable = objTable
        sqlConnection = SQlCon
        ProcessStatus.StartProcess(parent, "Search EventIDs", Nothing)
        objTable = resultTable
    End Sub

    Private Sub ProcessStatus_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        ProcessStatus.CanCancel = False
        ' Invoke needs a window handle, and a control that was never shown has none, so one is
        ' created first.
        If Not Me.IsHandleCreated Then
            Me.CreateHandle()
        End If
        Select Case e.ProcessName
            Case "Search EventIDs"
                ProcessStatus.MarqueeStyle = True
                Me.Invoke(Sub() ProcessStatus.OnProcessStatusUpdate("Collecting data from database. Please wait..."))
                ' Archiving runs before collecting because CollectData reads only from the
                ' per-domain dump tables.
                CheckandMoveData()
                CollectData()
        End Select
    End Sub
#Region "Archieve LogDump"
    Public Sub CheckandMoveData()
        If Not SearchSettingsObject Is Nothing Then
            If Not SearchSettingsObject.DomainNames Is Nothing Then
                If SearchSettingsObject.DomainNames.Length > 0 Then
                    Dim strArryDomains() As String = Nothing
                    Dim strQueryy As String
                    Dim deleteQuery As String
                    ' The connection is opened for this step and closed after the loop, and
                    ' CollectData opens it again.
                    If Database.OpenSQLConnection(Utilities.SQLDBName, sqlConnection, "", "") Then
                        strArryDomains = Me.SearchSettingsObject.DomainNames.Split("|"c)
                        For Each strDomain As String In strArryDomains
                            ' Each entry must contain ";". For example, "corp;dc01" gives the
                            ' table corp-ADCT_LogDumps.
                            logTableName = strDomain.Substring(0, strDomain.IndexOf(";")) + "-ADCT_LogDumps"
                            whereClause = GetSqlQuery(strDomain, searchSettings, sqlConnection)
                            strQueryy = String.Format("INSERT INTO {0} SELECT * FROM [{1}] {2}", BracketName(logTableName), "ADCT_Listener_Logs", whereClause)
                            ' The delete runs only when the clause is non-empty and the insert
                            ' succeeded. An empty clause would otherwise delete every listener
                            ' row, and a failed copy would lose rows. GetSqlQuery returns Nothing
                            ' on error, and IsNullOrEmpty covers that case too.
                            If Not String.IsNullOrEmpty(whereClause) AndAlso Database.ExecuteQuery(strQueryy, sqlConnection, Me.moduleName) Then
                                deleteQuery = String.Format("DELETE FROM [{0}] {1}", "ADCT_Listener_Logs", whereClause)
                                Database.ExecuteQuery(deleteQuery, sqlConnection, Me.moduleName)
                            End If
                            sqlQuery = ""
                        Next
                        Database.CloseSQLCOnnection(sqlConnection)
                    End If

                End If
            End If
        End If
    End Sub
#End Region

#Region "Collect Reports"
    Public Function CollectData() As DataTable
        Dim strArryDomains() As String = Nothing
        Dim da As SqlDataAdapter = Nothing
        Try

            ' If the connection cannot be opened, the function falls through and returns Nothing.
            If Database.OpenSQLConnection(Utilities.SQLDBName, sqlConnection, "", "") Then
                strArryDomains = searchSettings.DomainNames.Split("|"c)
                For Each strDomain As String In strArryDomains
                    logTableName = strDomain.Substring(0, strDomain.IndexOf(";")) + "-ADCT_LogDumps"
                    whereClause = GetSqlQuery(strDomain, searchSettings, sqlConnection)
                    sqlQuery = "SELECT [Domain Name], [Host Name], [ReportGenerated Date] AS [Report Generated Date], [Event ID], [Change made on], [Change made by], [Source], [Category],[User], [Computer], [Description]"
                    ' If GetSqlQuery failed and returned Nothing, whereClause.ToString throws, and
                    ' the Catch below handles it.
                    sqlQuery &= " FROM " & BracketName(logTableName) & " " & whereClause.ToString
                    da = New SqlDataAdapter(sqlQuery, sqlConnection)
                    ' Fill appends to resultTable, so the rows from every domain entry build up in
                    ' one table.
                    da.Fill(resultTable)
                    Utilities.WriteToLog(moduleName, "Collect Data", sqlQuery, 0, "")
                Next
                sqlQuery = ""
                Database.CloseSQLCOnnection(sqlConnection)
                Return resultTable
            End If
        Catch ex As Exception
            Utilities.WriteToLog(moduleName, "CollectData", ex.Message, 0, "")
            If da IsNot Nothing Then da.Dispose()
            If sqlConnection IsNot Nothing AndAlso sqlConnection.State <> System.Data.ConnectionState.Closed Then Database.CloseSQLCOnnection(sqlConnection)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a WHERE clause that filters on host and domain, optionally on a date range, and
    ''' always on the event IDs. On an exception, it logs the error and returns Nothing.
    ''' </summary>
    Public Function GetSqlQuery(ByVal strDomain As String, ByVal objSettings As ReportCriteria, ByVal SQLCon As SqlConnection) As String
        Try
            Dim strSQLQuery, strResult, strDomainName, strHostname As String
            strSQLQuery = ""
            strResult = ""
            Dim strEventID As New StringBuilder("")
            strDomainName = ""
            strHostname = ""
            strDomainName = strDomain.Substring(0, strDomain.IndexOf(";"))
            strHostname = strDomain.Substring(strDomain.IndexOf(";") + 1)

            With objSettings
                If .selectEntireDB Then
                    strEventID.Append("WHERE [Host Name]=" + Utilities.Quotes(strHostname) + " AND [Domain Name]=" + Utilities.Quotes(strDomainName))
                Else
                    ' The range starts at StartDate and ends before ToDate plus one day plus one
                    ' second. With a midnight ToDate, this includes the whole ToDate day and the
                    ' following midnight. Dates use the sortable "s" format.
                    strEventID.Append("WHERE ([ReportGenerated Date] >=" + Utilities.Quotes(.StartDate.ToString("s")) + " AND [ReportGenerated Date] < DATEADD(second,1," + Utilities.Quotes(.ToDate.AddDays(1).ToString("s")) + ")) AND [Host Name]=" + Utilities.Quotes(strHostname) + " AND [Domain Name]=" + Utilities.Quotes(strDomainName))
                End If
                strResult = strEventID.ToString

                ' EventIDs "1,2" becomes two elements, giving "AND ([Event ID]=… or [Event
                ' ID]=…)". A value without a comma is wrapped in a one-element array.
                If objSettings.EventIDs.Contains(",") Then
                    Dim arrString() As String = objSettings.EventIDs.Split(","c)
                    strSQLQuery = GetEventIDQuery(arrString)
                Else
                    Dim arrString(0) As String
                    arrString(0) = objSettings.EventIDs
                    strSQLQuery = GetEventIDQuery(arrString)
                End If
                strResult &= " AND (" + strSQLQuery.ToString + ")"

            End With
            Return strResult
        Catch ex As Exception
            Utilities.WriteToLog(moduleName, "GetSQlSearchQuery", ex.Message, 0, "")
            GoTo CleanUp
        End Try
CleanUp:
        Return Nothing
    End Function
    ''' <summary>
    ''' Joins one [Event ID] equality per element with " or ". It returns Nothing for an empty array
    ''' and an empty string on an exception.
    ''' </summary>
    Private Function GetEventIDQuery(ByVal arrval() As String) As String
        Try
            Dim strEventIdQuery As String = String.Empty
            Dim counter As Integer = 0
            If arrval.Length = 0 Then Return Nothing
            If arrval.Length = 1 Then
                strEventIdQuery &= "[Event ID]=" & Utilities.Quotes(arrval(0))
            ElseIf arrval.Length > 1 Then
                For counter = 0 To arrval.Length - 1
                    ' The last element gets no trailing " or ", so three IDs produce two
                    ' separators.
                    If counter = arrval.GetUpperBound(0) Then
                        strEventIdQuery &= "[Event ID]=" & Utilities.Quotes(arrval(counter))
                    Else
                        strEventIdQuery &= "[Event ID]=" & Utilities.Quotes(arrval(counter)) & " or "
                    End If
                Next
            End If
            Return strEventIdQuery
        Catch ex As Exception
            Utilities.WriteToLog(moduleName, "GetEventIDQuery", ex.Message, 0, "")
            GoTo CleanUp
        End Try
CleanUp:
        Return String.Empty
    End Function

    ''' <summary>
    ''' Doubles any "]" so the name stays one bracketed identifier. For example, "a]b" becomes
    ''' "[a]]b]".
    ''' </summary>
    Private Shared Function BracketName(ByVal name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function
#End Region
End Class
End Namespace
