' Supplies a DataTable of audit event reference rows through the details-source contract it
' inherits from DetailsforGridview. GetDetailsTable passes the call to GetAuditDisplayDetails,
' which checks the detail type fixed at construction. Only AuditDisplay leads on to
' AuditDisplayDetails. That method first has FillDetailsColumns define four string columns, then
' copies each entry from LoadAuditDisplay into a row. AuditDisplayColumns holds the column names,
' so the schema and the row writes use the same keys. Every call builds a new list and a new
' table, so rows are never shared between callers.
Imports Pelvera.ADChangeTracker.Common.Channel

Namespace Pelvera.ADChangeTracker.Manager
#Region " Class :  DisplayDetails "
    ''' <summary>
    ''' The detail type is chosen once in the constructor and never changes, so an instance made
    ''' with any value other than AuditDisplay always returns Nothing from GetDetailsTable.
    ''' </summary>
    Public Class DisplayDetails
        Inherits DetailsforGridview

#Region "Class Constructor"

        ''' <summary>
        ''' Class Constructor
        ''' </summary>
        Public Sub New(ByVal DetailType As Enumerations.DetailsTableEnum)
            ' The base constructor stores DetailType in _detailType, which both
            ' GetAuditDisplayDetails and FillDetailsColumns switch on.
            MyBase.New(DetailType)
        End Sub

#End Region


#Region "Overridden Method - Public Function GetDetailsTable"

        ''' <summary>
        ''' Returns Audit Display  Details in DataTable
        ''' </summary>
        ''' <remarks>Implements the Function to Return Audit Display Details 
        ''' This overridden function calls function GetAuditDisplayDetails to return the Audit Display Details as a Datatable</remarks>
        Public Overrides Function GetDetailsTable(Optional ByVal ArgParams As Object = Nothing) As System.Data.DataTable
            ' ArgParams is passed on but never read further down, so the result depends only on
            ' _detailType.
            Return GetAuditDisplayDetails(ArgParams)
        End Function

#End Region

#Region "Function - Private GetAuditDisplayDetails"

        ''' <summary>
        ''' Returns Audit Display Details
        ''' </summary>
        ''' <remarks>Implements the Function to Return Audit Display Details</remarks>
        Private Function GetAuditDisplayDetails(ByVal o As Object) As Data.DataTable

            ' For any detail type other than AuditDisplay no branch matches, and control falls
            ' through to the final Return Nothing, so callers must handle a null table.
            Select Case _detailType
                Case Enumerations.DetailsTableEnum.AuditDisplay

                    Return AuditDisplayDetails()

            End Select

            Return Nothing

        End Function

#End Region

#Region "Internal Class AuditDisplayColumns"

        ''' <summary>
        ''' Column names of the Audit Display Details table
        ''' </summary>
        Private Class AuditDisplayColumns

            ''' <summary>
            ''' Each shared string serves as a column name in FillDetailsColumns and as a row
            ''' indexer in AuditDisplayDetails, so changing one value changes the header text and
            ''' the lookup key together.
            ''' </summary>
            Friend Shared EventID As String = "Event ID"
            Friend Shared Category As String = "Category"
            Friend Shared SubCategory As String = "Sub Category"
            Friend Shared Description As String = "Description"

        End Class


#End Region


#Region "Function - Private AuditDisplayDetails"

        ''' <summary>
        ''' Fill Audit Display Details
        ''' </summary>
        ''' <remarks>Fill Audit Display Details</remarks>
        Private Function AuditDisplayDetails() As Data.DataTable

            Dim oTable As New Data.DataTable
            ' The columns must exist before NewRow is called, because NewRow takes the table's
            ' current schema and the named assignments below would fail on a missing column.
            FillDetailsColumns(oTable)


            Dim oRow As Data.DataRow
            For Each auditDisplayDetail As AuditDisplayDetail In LoadAuditDisplay()

                oRow = oTable.NewRow
                With auditDisplayDetail
                    ' Values are set by column name, so the order of these assignments need not
                    ' match the column order set in FillDetailsColumns (Category, Sub Category,
                    ' Event ID, Description).
                    oRow(AuditDisplayColumns.EventID) = .EventID
                    oRow(AuditDisplayColumns.Category) = .Category
                    oRow(AuditDisplayColumns.SubCategory) = .SubCategory
                    oRow(AuditDisplayColumns.Description) = .Description
                End With
                ' NewRow only creates a detached row, and Add attaches it, so each of the 26
                ' entries becomes one row in list order.
                oTable.Rows.Add(oRow)
            Next

            Return oTable

        End Function


#End Region


#Region "Function - Private LoadAuditDisplay"

        ''' <summary>
        ''' Contains the Audit Display Details
        ''' </summary>
        Private Function LoadAuditDisplay() As List(Of AuditDisplayDetail)

            ' A new list of 26 entries is built on every call. Entries are grouped by category and
            ' subcategory, and this order becomes the row order of the returned table; for
            ' example, the first row has Event ID "4662" and Category "DS Access".
            Dim auditDisplayDetails As New List(Of AuditDisplayDetail)
            With auditDisplayDetails
                .Add(New AuditDisplayDetail("4662", "DS Access", "Directory Service Access", "An operation was performed on an object."))
                .Add(New AuditDisplayDetail("5137", "DS Access", "Directory Service Changes", "A directory service object was created."))
                .Add(New AuditDisplayDetail("5139", "DS Access", "Directory Service Changes", "A directory service object was moved."))
                .Add(New AuditDisplayDetail("5141", "DS Access", "Directory Service Changes", "A directory service object was deleted."))
                .Add(New AuditDisplayDetail("4727", "Account Management", "Security Group Management", "A security-enabled global group was created."))
                .Add(New AuditDisplayDetail("4730", "Account Management", "Security Group Management", "A security-enabled global group was deleted."))
                .Add(New AuditDisplayDetail("4731", "Account Management", "Security Group Management", "A security-enabled local group was created."))
                .Add(New AuditDisplayDetail("4734", "Account Management", "Security Group Management", "A security-enabled local group was deleted."))
                .Add(New AuditDisplayDetail("4754", "Account Management", "Security Group Management", "A security-enabled universal group was created."))
                .Add(New AuditDisplayDetail("4758", "Account Management", "Security Group Management", "A security-enabled universal group was deleted."))
                .Add(New AuditDisplayDetail("4728", "Account Management", "Security Group Management", "A member was added to a security-enabled global group."))
                .Add(New AuditDisplayDetail("4729", "Account Management", "Security Group Management", "A member was removed from a security-enabled global group."))
                .Add(New AuditDisplayDetail("4732", "Account Management", "Security Group Management", "A member was added to a security-enabled local group."))
                .Add(New AuditDisplayDetail("4733", "Account Management", "Security Group Management", "A member was removed from a security-enabled local group."))
                .Add(New AuditDisplayDetail("4756", "Account Management", "Security Group Management", "A member was added to a security-enabled universal group."))
                .Add(New AuditDisplayDetail("4757", "Account Management", "Security Group Management", "A member was removed from a security-enabled universal group.     "))
                .Add(New AuditDisplayDetail("4720", "Account Management", "User Account Management", "A user account was created."))
                .Add(New AuditDisplayDetail("4726", "Account Management", "User Account Management", "A user account was deleted."))
                .Add(New AuditDisplayDetail("4724", "Account Management", "User Account Management", "An attempt was made to reset an account's password."))
                .Add(New AuditDisplayDetail("4722", "Account Management", "User Account Management", "A user account was enabled."))
                .Add(New AuditDisplayDetail("4725", "Account Management", "User Account Management", "A user account was disabled."))
                .Add(New AuditDisplayDetail("4740", "Account Management", "User Account Management", "A user account was locked out."))
                .Add(New AuditDisplayDetail("4767", "Account Management", "User Account Management", "A user account was unlocked."))
                .Add(New AuditDisplayDetail("4741", "Account Management", "Computer Account Management", "A computer account was created."))
                .Add(New AuditDisplayDetail("4742", "Account Management", "Computer Account Management", "A computer account was changed."))
                .Add(New AuditDisplayDetail("4743", "Account Management", "Computer Account Management", "A computer account was deleted."))

            End With

            Return auditDisplayDetails

        End Function

#End Region

#Region "Function - Private FillDetailsColumns"

        ''' <summary>
        ''' Fill Columns in Audit Display Details
        ''' </summary>
        Private Sub FillDetailsColumns(ByVal oTable As Data.DataTable)

            ' Only AuditDisplay adds columns, and any other type leaves the table with no columns.
            ' AuditDisplayDetails, the only caller, is reached only for AuditDisplay.
            Select Case _detailType

                Case Enumerations.DetailsTableEnum.AuditDisplay

                    ' The order of Add calls sets the column display order: Category comes first
                    ' and Event ID third, even though AuditDisplayDetail stores EventID first.
                    With oTable.Columns
                        .Add(AuditDisplayColumns.Category, GetType(String))
                        .Add(AuditDisplayColumns.SubCategory, GetType(String))
                        .Add(AuditDisplayColumns.EventID, GetType(String))
                        .Add(AuditDisplayColumns.Description, GetType(String))
                    End With

            End Select

        End Sub


#End Region

#Region "Class - AuditDisplayDetail"

        ''' <summary>
        ''' Audit Display Details Class
        ''' </summary>
        Private Class AuditDisplayDetail

            ''' <summary>
            ''' EventID is kept as a string and written to a String column, so sorting on it is
            ''' textual. Every ID in LoadAuditDisplay has four digits, so textual order matches
            ''' numeric order here.
            ''' </summary>
            Friend EventID As String
            Friend Category As String
            Friend SubCategory As String
            Friend Description As String
            ''' <summary>
            ''' The arguments map by position to EventID, Category, SubCategory and Description, and
            ''' LoadAuditDisplay passes them in that order.
            ''' </summary>
            Friend Sub New(ByVal eventIdValue As String, ByVal c As String, ByVal s As String, ByVal d As String)

                EventID = eventIdValue
                Category = c
                SubCategory = s
                Description = d

            End Sub

        End Class

#End Region


    End Class
#End Region

End Namespace
