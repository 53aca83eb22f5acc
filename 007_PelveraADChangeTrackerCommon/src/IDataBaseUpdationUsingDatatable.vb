''' <summary>
''' Loads data into a DataTable and sends the changes back to SQL.
''' </summary>
Public Interface IDataBaseUpdationUsingDatatable
    Function GetDataTable(Optional CallingFunction As String = "") As DataTable
    Function SendChangesToSQL(Optional CallingFunction As String = "") As Boolean
End Interface
