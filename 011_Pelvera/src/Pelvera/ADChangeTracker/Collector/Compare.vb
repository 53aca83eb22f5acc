Imports System.Data.SqlClient
Imports System.IO
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Utilities

Namespace Pelvera.ADChangeTracker.Collector
''' <summary>
''' Compares the incremental snapshot (LatestRef) with the baseline (Latest) by objectguid and
''' writes the added, deleted and modified objects, with each changed property's old and new value,
''' into the change table (CH). Only LatestRef's objects are looked at: it holds what changed since
''' the baseline was taken.
''' </summary>
Public Class Compare
    Private Const strClassName As String = "Collector.Compare"

    Public Property DomainName As String
    Public Property HostName As String
    Public Property UserName As String
    Public Property Password As String

    ''' <summary>
    ''' Attributes that change without a change anyone made (logons, USNs, counters); the
    ''' configuration's default excluded properties. The user's own ones come from
    ''' ExcludedAttributes.xml.
    ''' </summary>
    Private Shared ReadOnly DefaultExcludedProperties As String() = {"adminCount", "authOrigBL", "badPasswordTime", "badPwdCount", "directReports", "lastLogoff", "lastLogon", "lastLogonTimestamp", "logonCount", "managedObjects", "memberOf", "modifiedCount", "msExchALObjectVersion", "sAMAccountType", "userParameters", "uSNCreated", "uSNChanged", "whenChanged"}

    Public Sub CompareSnapshots(ByVal eventHandler As OnCollectionChangeEventHandler, ByVal strLatestTable As String, ByVal strLatestRefTable As String, ByVal strTargetTable As String, ByVal reportGeneratedDate As DateTime)
        Dim conn As SqlConnection = Nothing
        Try
            eventHandler("Comparing Active Directory changes of the domain " & Quotes(DomainName.ToUpper) & "...", "")
            If Not Database.OpenSQLConnection(SQLDBName, conn, "CompareSnapshots", "") Then Exit Sub

            If Not Database.DoesTableExistsInDatabase(conn, strTargetTable) Then
                ' Same layout as the history copy ADCT_TS_D, which is filled from it by SELECT *.
                Database.ExecuteQuery("CREATE TABLE [" & strTargetTable & "]([Domain Name] nvarchar(25), [Host Name] nvarchar(255), [ReportGenerated Date] DateTime, [Object Name] nvarchar(255), [Object Path] nvarchar(4000), [Object Class] nvarchar(255), [Change Type] nvarchar(50),[Property Name] nvarchar(255),[Old Value] nvarchar(max),[New Value] nvarchar(max), [Change made by] nvarchar(255), [Change made on] DateTime)", conn, "CompareSnapshots")
            End If

            Dim excluded As New List(Of String)(DefaultExcludedProperties)
            excluded.AddRange(GetExcludedProperties())
            Dim multiValued As List(Of String) = mFunctions.GetAllSimpleMultiValuedFields()

            Dim dtChanges As DataTable = Database.OpenDataTableWithQuery("SELECT * FROM [" & strTargetTable & "] WHERE 1=2", conn, "CompareSnapshots")
            Dim dtLatest As DataTable = Database.OpenDataTableWithQuery("SELECT * FROM [" & strLatestTable & "]", conn, "CompareSnapshots")
            Dim dtLatestRef As DataTable = Database.OpenDataTableWithQuery("SELECT * FROM [" & strLatestRefTable & "]", conn, "CompareSnapshots")
            If dtChanges Is Nothing OrElse dtLatest Is Nothing OrElse dtLatestRef Is Nothing Then Exit Sub

            Dim baseline As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
            For Each dr As DataRow In dtLatest.Rows
                baseline(dr("objectguid").ToString()) = dr
            Next

            For Each drNew As DataRow In dtLatestRef.Rows
                Dim drOld As DataRow = Nothing
                baseline.TryGetValue(drNew("objectguid").ToString(), drOld)
                Dim isDeleted As Boolean = IsTrue(drNew, "isdeleted")
                Dim changeMadeOn As DateTime = If(IsDate(Value(drNew, "whenchanged")), CDate(Value(drNew, "whenchanged")), reportGeneratedDate)

                If drOld Is Nothing Then
                    ' New to the baseline; an object both created and deleted since then is not reported.
                    If Not isDeleted Then AddChange(dtChanges, drNew, ChangeAuditingTypeEnum.Added, "", "", "", reportGeneratedDate, changeMadeOn)
                ElseIf isDeleted Then
                    ' The tombstone's name and path are mangled, so the baseline's are reported.
                    If Not IsTrue(drOld, "isdeleted") Then AddChange(dtChanges, drOld, ChangeAuditingTypeEnum.Deleted, "", "", "", reportGeneratedDate, changeMadeOn)
                Else
                    eventHandler("", "Processing " & Value(drNew, "name"))
                    For Each col As DataColumn In dtLatestRef.Columns
                        Dim prop As String = col.ColumnName
                        If excluded.Exists(Function(s) String.Compare(s, prop, True) = 0) Then Continue For
                        Dim newValue As String = Value(drNew, prop), oldValue As String = Value(drOld, prop)
                        If newValue = oldValue Then Continue For
                        If multiValued.Exists(Function(s) String.Compare(s, prop, True) = 0) Then
                            ' Multi-valued attributes are compared value by value.
                            Dim oldValues As String() = oldValue.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                            Dim newValues As String() = newValue.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                            For Each v As String In newValues.Except(oldValues)
                                AddChange(dtChanges, drNew, ChangeAuditingTypeEnum.Modified, prop, "", v, reportGeneratedDate, changeMadeOn, mVariables.AuditTypeEnum.Added)
                            Next
                            For Each v As String In oldValues.Except(newValues)
                                AddChange(dtChanges, drNew, ChangeAuditingTypeEnum.Modified, prop, v, "", reportGeneratedDate, changeMadeOn, mVariables.AuditTypeEnum.Removed)
                            Next
                        Else
                            AddChange(dtChanges, drNew, ChangeAuditingTypeEnum.Modified, prop, oldValue, newValue, reportGeneratedDate, changeMadeOn)
                        End If
                    Next
                End If
            Next

            If dtChanges.Rows.Count > 0 Then
                Using bulkCopy As New SqlBulkCopy(conn)
                    bulkCopy.BatchSize = 50
                    bulkCopy.DestinationTableName = "[dbo].[" & strTargetTable & "]"
                    bulkCopy.WriteToServer(dtChanges)
                End Using
            End If
        Catch ex As Exception
            WriteToLog(strClassName, "CompareSnapshots", ex.Message, 0, "")
        Finally
            Database.CloseSQLCOnnection(conn)
        End Try
    End Sub

    ''' <summary>
    ''' One CH row. A Modified row with a value type reads, for example, "Modified ( Value Added)",
    ''' as the GPO changes do. [Change made by] stays empty until the event logs fill it in.
    ''' </summary>
    Private Sub AddChange(ByVal dtChanges As DataTable, ByVal drObject As DataRow, ByVal changeType As ChangeAuditingTypeEnum, ByVal propertyName As String, ByVal oldValue As String, ByVal newValue As String, ByVal reportGeneratedDate As DateTime, ByVal changeMadeOn As DateTime, Optional ByVal valueType As mVariables.AuditTypeEnum = mVariables.AuditTypeEnum.Unknown)
        Dim dr As DataRow = dtChanges.NewRow()
        dr("Domain Name") = DomainName
        dr("Host Name") = HostName
        dr("ReportGenerated Date") = reportGeneratedDate
        dr("Object Name") = Value(drObject, "name")
        dr("Object Path") = Value(drObject, "distinguishedname")
        dr("Object Class") = Value(drObject, "objectclass")
        dr("Change Type") = changeType.ToString() & If(valueType = mVariables.AuditTypeEnum.Unknown, "", " ( Value " & valueType.ToString() & ")")
        dr("Property Name") = propertyName
        dr("Old Value") = oldValue
        dr("New Value") = newValue
        dr("Change made by") = ""
        dr("Change made on") = changeMadeOn
        dtChanges.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' The column's text; "" when the table lacks the column or the value is NULL.
    ''' </summary>
    Private Shared Function Value(ByVal dr As DataRow, ByVal column As String) As String
        If Not dr.Table.Columns.Contains(column) Then Return ""
        Return dr(column).ToString()
    End Function

    Private Shared Function IsTrue(ByVal dr As DataRow, ByVal column As String) As Boolean
        Return String.Compare(Value(dr, column), "True", True) = 0
    End Function

    ''' <summary>
    ''' The "LDAP Name" column of the user's excluded properties (tblAttributes in
    ''' ExcludedAttributes.xml); empty when the file is missing.
    ''' </summary>
    Private Function GetExcludedProperties() As List(Of String)
        Dim names As New List(Of String)
        Try
            Dim strPath As String = Product.ApplicationSettingsPath(EXCLUDED_ATTRIBUTES_SETTINGS_FILE_NAME)
            If File.Exists(strPath) Then
                Dim ds As New DataSet
                ds.ReadXml(strPath)
                If ds.Tables.Contains("tblAttributes") Then
                    For Each dr As DataRow In ds.Tables("tblAttributes").Rows
                        names.Add(dr("LDAP Name").ToString())
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(strClassName, "GetExcludedProperties", ex.Message, 0, "")
        End Try
        Return names
    End Function
End Class
End Namespace
