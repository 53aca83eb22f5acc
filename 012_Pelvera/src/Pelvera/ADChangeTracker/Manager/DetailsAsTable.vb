' Abstract base for detail providers: the constructor records in DetailTable which detail table a
' subclass serves, and each subclass builds that DataTable in GetDetailsTable, which may take
' optional arguments.
Imports TWKZN
Imports Pelvera.ADChangeTracker.Common.Channel.Enumerations

Namespace Pelvera.ADChangeTracker.Manager
Public MustInherit Class DetailsAsTable
    Implements IDetailsProvider

#Region " Members "

    Protected DetailTable As Pelvera.ADChangeTracker.Common.Channel.Enumerations.DetailsTableEnum

#End Region ' Members

#Region " Functions "

    Public MustOverride Function GetDetailsTable(Optional ByVal ArgParams As Object = Nothing) As DataTable Implements IDetailsProvider.GetDetailsTable

#End Region ' Functions

#Region " Constructor "

    Sub New(ByVal DetailType As Pelvera.ADChangeTracker.Common.Channel.Enumerations.DetailsTableEnum)
        DetailTable = DetailType
    End Sub

#End Region ' Constructor

End Class
End Namespace
