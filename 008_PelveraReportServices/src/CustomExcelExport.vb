' Builds an Excel report workbook and opens it for streamed writing, while holding report settings
' such as headers, the target file name and state flags. StartReportProcessing creates the
' workbook file, calls GetRowsPerSheetInfo, and inserts one worksheet, or two when IsEval is set.
' It then reopens the file, picks the worksheet part at StartIndex and starts an OpenXmlWriter on
' it. The writer is left inside an open Worksheet and SheetData, so WriteHeadingRow and other row
' writers must run after it and before those elements are closed.
Imports System.Data.SQLite
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging

Partial Public Class CustomExcelExport
    ''' <summary>
    ''' Passed to WriteToLog as the source label for errors logged by this class.
    ''' </summary>
    Public Const MODULE_NAME As String = "Pelvera.ReportServices - CustomExcelExport"

    Private _IsRecordSetAdded As Boolean
    Private _ItemWriter As System.IO.StreamWriter
    Private _IsReportInitialized As Boolean
    Private _ReportHeaders As New Dictionary(Of String, String)
    Private _InputFileName As String = String.Empty
    Private _IsDataAvailable As Boolean = False
    Private _IsHeaderWritten As Boolean = False
    Private _IsProductInfoWritten As Boolean = False
    ''' <summary>
    ''' Starts at Excel's limit of 1,048,576 rows per worksheet.
    ''' </summary>
    Private _RowsPerPage As Long = 1048576
    ''' <summary>
    ''' Starts as True, so two worksheets are inserted unless a caller sets IsEval to False first.
    ''' </summary>
    Private _IsEval As Boolean = True
    Private _EvalLimiter As Boolean = False
    Private _ColumnCells As New Dictionary(Of String, String)

    Private Property IsHeaderWritten As Boolean
        Get
            Return _IsHeaderWritten
        End Get
        Set(value As Boolean)
            _IsHeaderWritten = value
        End Set
    End Property

    Private Property IsProductInfoWritten As Boolean
        Get
            Return _IsProductInfoWritten
        End Get
        Set(value As Boolean)
            _IsProductInfoWritten = value
        End Set
    End Property

    Public Property XLSVersion As String

    Private Property RowsPerPage As Long
        Get
            Return _RowsPerPage
        End Get
        Set(value As Long)
            _RowsPerPage = value
        End Set
    End Property

    Public Property Productname As String

    Public Property productVersion As String

    Public Property Reportname As String

    Public Property IsEval As Boolean
        Get
            Return _IsEval
        End Get
        Set(value As Boolean)
            _IsEval = value
        End Set
    End Property

    Private Property EvalLimiter As Boolean
        Get
            Return _EvalLimiter
        End Get
        Set(value As Boolean)
            _EvalLimiter = value
        End Set
    End Property

    Private Property ColumnCells As Dictionary(Of String, String)
        Get
            Return _ColumnCells
        End Get
        Set(value As Dictionary(Of String, String))
            _ColumnCells = value
        End Set
    End Property

    Public Sub AddReportHeader(HeaderName As String, HeaderValue As String)
        ' Dictionary.Add throws on a repeated or Nothing name, so each header name can be added
        ' only once.
        ReportHeaders.Add(HeaderName, HeaderValue)
    End Sub

    Public Property DataAvailable() As Boolean
        Get
            Return _IsDataAvailable
        End Get
        Set(ByVal Value As Boolean)
            _IsDataAvailable = Value
        End Set
    End Property

    Public Property InputFileName() As String
        Get
            Return _InputFileName
        End Get
        Set(ByVal Value As String)
            _InputFileName = Value
        End Set
    End Property

    Public Property IsRecordSetAdded() As Boolean
        Get
            Return _IsRecordSetAdded
        End Get
        Set(ByVal Value As Boolean)
            _IsRecordSetAdded = Value
        End Set
    End Property

    Public Property IsReportInitialized() As Boolean
        Get
            Return _IsReportInitialized
        End Get
        Set(ByVal Value As Boolean)
            _IsReportInitialized = Value
        End Set
    End Property

    Public Property ItemWriter() As System.IO.StreamWriter
        Get
            Return _ItemWriter
        End Get
        Set(ByVal Value As System.IO.StreamWriter)
            _ItemWriter = Value
        End Set
    End Property

    Public Property ReportHeaders() As Dictionary(Of String, String)
        Get
            Return _ReportHeaders
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            _ReportHeaders = Value
        End Set
    End Property

    Public Sub StartReportProcessing()
        ' Any exception in these steps is logged and not rethrown, so the caller gets no signal
        ' and the writer may be left unset.
        Try
            ' The workbook file must exist before worksheets are inserted into it and before it is
            ' reopened below.
            CreateSpreadsheetWorkbook(InputFileName)
            GetRowsPerSheetInfo(ReportFormat)
            If Not IsEval Then
                ' This loop runs exactly once, inserting a single worksheet.
                For i As Integer = 1 To 1
                    InsertWorksheet(InputFileName)
                Next
            Else
                For i As Integer = 1 To 2
                    InsertWorksheet(InputFileName)
                Next

            End If
            ' The file is reopened as editable so the worksheet parts just inserted can be written
            ' to.
            myDoc = SpreadsheetDocument.Open(InputFileName, True)
            workbookPart = myDoc.WorkbookPart
            ' The parts are copied into a list so one can be picked by position with StartIndex.
            Items = workbookPart.WorksheetParts.Select(Function(x) x).ToList()
            If Items.Count > 0 Then
                worksheetPartItem = Items.Item(CInt(StartIndex))
            End If
            ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)
            ExcelReportwriter.WriteStartElement(New Spreadsheet.Worksheet())
            ' In a worksheet, the Columns block must come before SheetData, so it is written here;
            ' when ExcelColumnCount is 0 no column widths are set.
            If ExcelColumnCount <> 0 Then
                ' Start Columns
                ExcelReportwriter.WriteStartElement(New Spreadsheet.Columns())
                ' A single column definition covers all of the columns.
                Dim attributes As New List(Of OpenXmlAttribute)()
                attributes.Add(New OpenXmlAttribute("min", Nothing, "1"))
                ' For example, ExcelColumnCount 4 gives min 1 and max 4, which is one col element
                ' setting width 25 for columns A to D.
                attributes.Add(New OpenXmlAttribute("max", Nothing, CStr(ExcelColumnCount)))
                attributes.Add(New OpenXmlAttribute("width", Nothing, "25"))
                attributes.Add(New OpenXmlAttribute("bestFit", Nothing, "1"))
                ExcelReportwriter.WriteStartElement(New Spreadsheet.Column(), attributes)
                ' The first call closes the Column element and the second closes Columns, leaving
                ' only Worksheet open.
                ExcelReportwriter.WriteEndElement()
                ExcelReportwriter.WriteEndElement()
            End If
            ' Worksheet and SheetData stay open so rows can be streamed into them, and each needs
            ' a matching WriteEndElement before the writer is closed.
            ExcelReportwriter.WriteStartElement(New SheetData())
        Catch ex As Exception
            WriteToLog(CStr(Err.Number), Err.Description, MODULE_NAME, "StartReportProcessing")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a sheet's heading row: each header in style 13, then "Highlight Comments" when
    ''' withComments is set, the only case in which a data row can end with a comment cell.
    ''' </summary>
    Private Sub WriteHeadingRow(ByVal Headers As List(Of String), ByVal withComments As Boolean)
        ' The caller's list is copied, so adding the comments heading does not change it.
        Dim headings As New List(Of String)(Headers)
        If withComments Then headings.Add("Highlight Comments")
        ExcelReportwriter.WriteStartElement(New Row())
        For Each header As String In headings
            ' CellValues.String stores the text in the cell itself rather than in a shared string
            ' table.
            Dim headingCell As New Cell With {.DataType = CellValues.String, .StyleIndex = 13}
            headingCell.Append(New CellValue(header))
            ExcelReportwriter.WriteElement(headingCell)
        Next
        ' This closes only the row, which lands inside the SheetData that StartReportProcessing
        ' left open.
        ExcelReportwriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' StartReportProcessing sets this writer and the properties below, and they hold the open
    ''' document and worksheet that row writing continues on.
    ''' </summary>
    Private Property ExcelReportwriter As OpenXmlWriter

    Private Property Items As List(Of WorksheetPart)

    Private Property worksheetPartItem As WorksheetPart

    Private Property myDoc As SpreadsheetDocument

    Private Property workbookPart As WorkbookPart

    Private Property StartIndex As Long

    Private Property AddedRowIndex As Long

    Private Property RemoveItems As List(Of WorksheetPart)

End Class
