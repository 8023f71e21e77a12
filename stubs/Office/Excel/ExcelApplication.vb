' Stand-in for the Excel program (ProgId "Excel.Application"), found by the project's own
' CreateObject("Excel.Application"). It keeps the cells, values, formats and borders it is given;
' when it is made visible it saves each sheet as a ';'-separated CSV file in the temporary folder
' and writes the file's path to the console.

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' The Excel program with its open workbooks.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class ApplicationClass
        Implements Application, Workbooks

        Private ReadOnly _Workbooks As New List(Of WorkbookClass)
        Private _Visible As Boolean

        Public ReadOnly Property Workbooks As Workbooks Implements Application.Workbooks
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' A new workbook with one empty sheet.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook Implements Workbooks.Add
            Dim Book As New WorkbookClass()
            _Workbooks.Add(Book)
            Return Book
        End Function

        ''' <summary>
        ''' Making the program visible saves every sheet as a CSV file and writes its path to the
        ''' console.
        ''' </summary>
        Public Property Visible As Boolean Implements Application.Visible
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                If value Then
                    For Each Book As WorkbookClass In _Workbooks
                        For Each Sheet As WorksheetClass In Book.Sheets
                            Console.WriteLine(Sheet.SaveAsCsv())
                        Next
                    Next
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A workbook and its sheets.
    ''' </summary>
    Friend Class WorkbookClass
        Implements Workbook, Sheets

        Friend ReadOnly Sheets As New List(Of WorksheetClass) From {New WorksheetClass()}

        Public ReadOnly Property Worksheets As Sheets Implements Workbook.Worksheets
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' The sheet with the 1-based number Index.
        ''' </summary>
        Public ReadOnly Property Item(Index As Object) As Object Implements Sheets.Item
            Get
                Return Sheets(CInt(Index) - 1)
            End Get
        End Property

        Public Sub Activate() Implements Workbook.Activate
        End Sub

    End Class

    ''' <summary>
    ''' A sheet: its cell values and every range that was given formats or borders.
    ''' </summary>
    Friend Class WorksheetClass
        Implements Worksheet, PageSetup

        Friend Const MaxRows As Integer = 1048576

        Friend ReadOnly Values As New Dictionary(Of (Row As Integer, Column As Integer), Object)
        Friend ReadOnly Ranges As New List(Of RangeClass)

        Public Property Orientation As XlPageOrientation Implements PageSetup.Orientation

        Public ReadOnly Property PageSetup As PageSetup Implements Worksheet.PageSetup
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' The whole column with the 1-based number Index.
        ''' </summary>
        Public ReadOnly Property Columns(Index As Integer) As Range Implements Worksheet.Columns
            Get
                Return New RangeClass(Me, 1, Index, MaxRows, Index)
            End Get
        End Property

        Public ReadOnly Property Cells(RowIndex As Integer, ColumnIndex As Integer) As Range Implements Worksheet.Cells
            Get
                Return New RangeClass(Me, RowIndex, ColumnIndex, RowIndex, ColumnIndex)
            End Get
        End Property

        ''' <summary>
        ''' One cell by its address ("A2"), or the block from the cell Cell1 to the cell Cell2.
        ''' </summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements Worksheet.Range
            Get
                If TypeOf Cell1 Is String Then
                    Dim Address As String = CStr(Cell1).ToUpperInvariant()
                    Dim Col As Integer = 0
                    Dim Pos As Integer = 0
                    Do While Char.IsLetter(Address(Pos))
                        Col = Col * 26 + (AscW(Address(Pos)) - AscW("A"c) + 1)
                        Pos += 1
                    Loop
                    Dim Row As Integer = CInt(Address.Substring(Pos))
                    Return New RangeClass(Me, Row, Col, Row, Col)
                End If
                Dim First As RangeClass = DirectCast(Cell1, RangeClass)
                Dim Last As RangeClass = DirectCast(If(Cell2, Cell1), RangeClass)
                Return New RangeClass(Me, First.Row1, First.Col1, Last.Row2, Last.Col2)
            End Get
        End Property

        Public Sub Activate() Implements Worksheet.Activate
        End Sub

        ''' <summary>
        ''' Writes the cells from A1 to the last filled row and column as a ';'-separated CSV file
        ''' (UTF-8) in the temporary folder and returns its path. Dates are written in their
        ''' number format.
        ''' </summary>
        Friend Function SaveAsCsv() As String
            Dim LastRow As Integer = 0
            Dim LastCol As Integer = 0
            For Each Cell In Values
                If Convert.ToString(Cell.Value) <> "" Then
                    LastRow = Math.Max(LastRow, Cell.Key.Row)
                    LastCol = Math.Max(LastCol, Cell.Key.Column)
                End If
            Next

            Dim Csv As New System.Text.StringBuilder()
            For Row As Integer = 1 To LastRow
                Dim Fields(LastCol - 1) As String
                For Col As Integer = 1 To LastCol
                    Dim Value As Object = Nothing
                    Values.TryGetValue((Row, Col), Value)
                    Dim Text As String = Convert.ToString(Value)
                    If TypeOf Value Is Date Then
                        For Each R As RangeClass In Ranges
                            If R.NumberFormat IsNot Nothing AndAlso R.Contains(Row, Col) Then Text = CDate(Value).ToString(R.NumberFormat)
                        Next
                    End If
                    If Text.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                        Text = """" & Text.Replace("""", """""") & """"
                    End If
                    Fields(Col - 1) = Text
                Next
                Csv.AppendLine(String.Join(";", Fields))
            Next

            Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "Mappe_" & Date.Now.ToString("yyyyMMdd_HHmmss_fff") & ".csv")
            IO.File.WriteAllText(FileName, Csv.ToString(), System.Text.Encoding.UTF8)
            Return FileName
        End Function

    End Class

    ''' <summary>
    ''' A block of cells from (Row1, Col1) to (Row2, Col2), with the formats and borders given to
    ''' it (its interior, font and borders are kept on the range itself).
    ''' </summary>
    Friend Class RangeClass
        Implements Range, Interior, Font, Borders

        Friend ReadOnly Sheet As WorksheetClass
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        Private ReadOnly _Borders As New Dictionary(Of XlBordersIndex, BorderClass)

        Friend Sub New(Sheet As WorksheetClass, Row1 As Integer, Col1 As Integer, Row2 As Integer, Col2 As Integer)
            Me.Sheet = Sheet
            Me.Row1 = Row1
            Me.Col1 = Col1
            Me.Row2 = Row2
            Me.Col2 = Col2
            Sheet.Ranges.Add(Me)
        End Sub

        Friend Function Contains(Row As Integer, Col As Integer) As Boolean
            Return Row >= Row1 AndAlso Row <= Row2 AndAlso Col >= Col1 AndAlso Col <= Col2
        End Function

        ''' <summary>
        ''' Setting a two-dimensional array fills the range from the array's first element on
        ''' (elements outside the range are dropped); any other value goes into every cell.
        ''' </summary>
        Public Property Value As Object Implements Range.Value
            Get
                Dim First As Object = Nothing
                Sheet.Values.TryGetValue((Row1, Col1), First)
                Return First
            End Get
            Set(value As Object)
                Dim Data As Array = TryCast(value, Array)
                For Row As Integer = Row1 To Row2
                    For Col As Integer = Col1 To Col2
                        If Data Is Nothing Then
                            Sheet.Values((Row, Col)) = value
                        ElseIf Row - Row1 <= Data.GetUpperBound(0) - Data.GetLowerBound(0) AndAlso Col - Col1 <= Data.GetUpperBound(1) - Data.GetLowerBound(1) Then
                            Sheet.Values((Row, Col)) = Data.GetValue(Data.GetLowerBound(0) + Row - Row1, Data.GetLowerBound(1) + Col - Col1)
                        End If
                    Next
                Next
            End Set
        End Property

        Public Property NumberFormat As String Implements Range.NumberFormat
        Public Property HorizontalAlignment As XlHAlign Implements Range.HorizontalAlignment
        Public Property ColorIndex As Integer Implements Interior.ColorIndex
        Public Property Bold As Boolean Implements Font.Bold

        Public ReadOnly Property Interior As Interior Implements Range.Interior
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Font As Font Implements Range.Font
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Borders As Borders Implements Range.Borders
            Get
                Return Me
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border Implements Borders.Item
            Get
                If Not _Borders.ContainsKey(Index) Then _Borders(Index) = New BorderClass()
                Return _Borders(Index)
            End Get
        End Property

        Public Function Resize(RowSize As Integer, ColumnSize As Integer) As Range Implements Range.Resize
            Return New RangeClass(Sheet, Row1, Col1, Row1 + RowSize - 1, Col1 + ColumnSize - 1)
        End Function

        ''' <summary>
        ''' Column widths do not exist in the CSV file, so there is nothing to fit.
        ''' </summary>
        Public Sub AutoFit() Implements Range.AutoFit
        End Sub

    End Class

    ''' <summary>
    ''' One border line of a range.
    ''' </summary>
    Friend Class BorderClass
        Implements Border

        Public Property LineStyle As XlLineStyle Implements Border.LineStyle
        Public Property Weight As XlBorderWeight Implements Border.Weight
    End Class

End Namespace
