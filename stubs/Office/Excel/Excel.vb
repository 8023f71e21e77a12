' Replacement for the Office interop assembly Microsoft.Office.Interop.Excel: only the types,
' members and enum values that clsUniversal.DataGridViewToExcel uses. The host program itself is
' stood in for by ApplicationClass (ExcelApplication.vb).

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Declares a small set of Excel interop interfaces and enums; the classes in
    ''' ExcelApplication.vb implement them, often returning themselves as sub-objects such as
    ''' Workbooks, PageSetup or Font.
    ''' </summary>
    Public Interface Application
        ReadOnly Property Workbooks As Workbooks
        Property Visible As Boolean
    End Interface

    Public Interface Workbooks
        Function Add(Optional Template As Object = Nothing) As Workbook
    End Interface

    Public Interface Workbook
        ReadOnly Property Worksheets As Sheets
        Sub Activate()
    End Interface

    Public Interface Sheets
        Default ReadOnly Property Item(Index As Object) As Object
    End Interface

    Public Interface Worksheet
        ReadOnly Property PageSetup As PageSetup
        ReadOnly Property Columns(Index As Integer) As Range
        ReadOnly Property Cells(RowIndex As Integer, ColumnIndex As Integer) As Range
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Sub Activate()
    End Interface

    Public Interface PageSetup
        Property Orientation As XlPageOrientation
    End Interface

    Public Interface Range
        Property Value As Object
        ''' <summary>
        ''' Typed String here; in Excel's interop assembly it is Object.
        ''' </summary>
        Property NumberFormat As String
        Property HorizontalAlignment As XlHAlign
        ReadOnly Property Interior As Interior
        ReadOnly Property Font As Font
        ReadOnly Property Borders As Borders
        Function Resize(RowSize As Integer, ColumnSize As Integer) As Range
        Sub AutoFit()
    End Interface

    Public Interface Interior
        Property ColorIndex As Integer
    End Interface

    Public Interface Font
        Property Bold As Boolean
    End Interface

    Public Interface Borders
        Default ReadOnly Property Item(Index As XlBordersIndex) As Border
    End Interface

    Public Interface Border
        Property LineStyle As XlLineStyle
        Property Weight As XlBorderWeight
    End Interface

    Public Enum XlPageOrientation
        xlLandscape = 2
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
    End Enum

End Namespace
