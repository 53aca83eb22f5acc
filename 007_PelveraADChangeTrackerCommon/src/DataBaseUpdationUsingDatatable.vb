' Wraps a single SELECT statement so its rows can be loaded into an editable DataTable and the
' edits written back. The caller supplies an already opened connection and the query. GetDataTable
' must run first, because it creates the adapter and DataSet that SendChangesToSQL later reuses
' with a command builder. Errors are logged rather than thrown, so callers see Nothing or False.
' Dispose releases the ADO.NET objects built here but never touches the connection.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class DataBaseUpdationUsingDatatable
    Implements IDataBaseUpdationUsingDatatable, IDisposable

#Region "Declarations"
    Private Const cModuleName As String = "Common.DataBaseUpdationUsingDatatable"
    Dim SqlCon As SqlConnection
    Dim SqlSelectQuery As String
    Dim SqlDataAdapter1 As SqlDataAdapter = Nothing
    Dim SqlDSCat As DataSet = Nothing
    Dim sqlBuilder As SqlCommandBuilder = Nothing
    ''' <summary>
    ''' Points at the table inside SqlDSCat, which is the same object returned to the caller, so
    ''' edits made to the returned table are what SendChangesToSQL writes back.
    ''' </summary>
    Dim _ResultantTable As DataTable = Nothing
    Dim _ResultantTableName As String = "ResultantTable"
    Private disposed As Boolean
#End Region


    Sub New(ByVal SqlCon As SqlConnection, ByVal SqlSelectQuery As String)

        Me.SqlCon = SqlCon
        Me.SqlSelectQuery = SqlSelectQuery

    End Sub

    Function GetDataTable(Optional ByVal CallingFunction As String = "") As DataTable Implements IDataBaseUpdationUsingDatatable.GetDataTable
        Try
            ' A missing or closed connection skips loading and the method returns Nothing; it
            ' never opens the connection itself.
            If Not SqlCon Is Nothing AndAlso SqlCon.State = ConnectionState.Open Then
                'Fill the dataset fromt he adapter
                SqlDataAdapter1 = New SqlDataAdapter(SqlSelectQuery, SqlCon)
                'Binding the data to the dom
                SqlDSCat = New DataSet
                ' Loading the schema first gives the table the source's key columns, which
                ' SqlCommandBuilder needs to generate UPDATE and DELETE commands.
                SqlDataAdapter1.FillSchema(SqlDSCat, SchemaType.Source, _ResultantTableName)
                SqlDataAdapter1.Fill(SqlDSCat, _ResultantTableName)
                _ResultantTable = SqlDSCat.Tables(_ResultantTableName)
                Return _ResultantTable
            End If
        Catch ex As Exception
            WriteToLog(cModuleName, "GetDataTable." & _
            "Calling function - " & CallingFunction, ex.Message, 0L, "")
        End Try
        Return Nothing
    End Function

    Function SendChangesToSQL(Optional ByVal CallingFunction As String = "") As Boolean Implements IDataBaseUpdationUsingDatatable.SendChangesToSQL
        Try

            'Enable the data adapter to save the changes
            'back to the database
            sqlBuilder = New SqlCommandBuilder(SqlDataAdapter1)
            ' Sends the added, changed and deleted rows through commands the builder derives from
            ' the SELECT. Without a prior successful GetDataTable the adapter is Nothing, so the
            ' call fails, is logged, and the function returns the Boolean default False.
            SqlDataAdapter1.Update(SqlDSCat, _ResultantTableName)
            Return True
        Catch ex As Exception
            WriteToLog(cModuleName, "SendChangesToSQL." & _
            "Calling function - " & CallingFunction, ex.Message, 0L, "")
        End Try
    End Function

#Region "IDisposable Members"

    ''' <summary>
    ''' Managed objects are disposed only on an explicit Dispose call; the disposed flag turns any
    ''' repeat call into a no-op.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If SqlDSCat IsNot Nothing Then
                    SqlDSCat.Dispose()
                End If
                If SqlDataAdapter1 IsNot Nothing Then
                    SqlDataAdapter1.Dispose()
                End If
                If sqlBuilder IsNot Nothing Then
                    sqlBuilder.Dispose()
                End If
                If _ResultantTable IsNot Nothing Then
                    _ResultantTable.Dispose()
                End If
            End If

            SqlDSCat = Nothing
            SqlDSCat = Nothing
            sqlBuilder = Nothing
            _ResultantTable = Nothing
        End If
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
