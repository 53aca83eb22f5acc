' Declares two internal interfaces, each with the same single member returning a DataTable for an
' optional untyped argument.
Imports System.Data
Namespace TWKZN
Friend Interface IDetailsProvider

    Function GetDetailsTable(Optional ByVal ArgParams As Object = Nothing) As DataTable
End Interface

Friend Interface IDetailsSource
    Function GetDetailsTable(Optional ByVal ArgParams As Object = Nothing) As DataTable
End Interface

End Namespace
