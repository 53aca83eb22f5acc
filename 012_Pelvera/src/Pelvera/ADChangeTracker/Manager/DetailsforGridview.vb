Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Channel

Namespace Pelvera.ADChangeTracker.Manager

#Region "MustInherit Class DetailsForGridview"

    ''' <summary>
    ''' Implements MustInherit Class DetailsForGridView
    ''' </summary>
    ''' <remarks>Implements MustInherit Class DetailsForGridView</remarks>

    Public MustInherit Class DetailsforGridview
        Implements TWKZN.IDetailsSource

#Region "Variable Declaration"

        ''' <summary>
        ''' Stores the details type
        ''' </summary>
        Protected _detailType As Enumerations.DetailsTableEnum

#End Region

#Region "MustInherit Method - Public MustOverride Function GetDetailsTable"

        ''' <summary>
        ''' Returns Details as DataTable
        ''' </summary>
        ''' <remarks>Implements MustInherit Method to Return Details as DataTable</remarks>
        Public MustOverride Function GetDetailsTable(Optional ByVal ArgParams As Object = Nothing) As System.Data.DataTable Implements TWKZN.IDetailsSource.GetDetailsTable

#End Region

#Region "Class Constructor - Public New"

        ''' <summary>
        ''' Class Constructor
        ''' </summary>
        ''' <remarks>Implements the Class Constructor</remarks>
        Public Sub New(ByVal DetailType As Enumerations.DetailsTableEnum)

            ' Stored for subclasses, which branch on it to decide which table GetDetailsTable
            ' builds. It is set once, here, and no member of this class changes it afterward.
            Me._detailType = DetailType

        End Sub

#End Region

    End Class

#End Region


End Namespace
