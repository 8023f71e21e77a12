' Stand-in for the Word program (ProgId "Word.Application"), found by the project's own
' CreateObject("Word.Application"). Documents.Add(template) opens the template as a plain text
' file in which a bookmark is written as [[Name]] (letters, digits and '_', starting with a
' letter). Bookmarks, the selection, typing, tables with their cells, merging and moving do what
' the fax code needs. While the program and a document are visible, the document is kept saved
' as a text file in the temporary folder (rewritten after every change, bookmarks left out, each
' table drawn as a text grid); the file's path is written to the console when it is first saved.

Namespace Microsoft.Office.Interop.Word

    ''' <summary>
    ''' The Word program with its open documents.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("Word.Application")>
    Public Class ApplicationClass
        Implements Application, Documents

        Private ReadOnly _Documents As New List(Of DocumentClass)
        Private _ActiveDocument As DocumentClass
        Private _Visible As Boolean

        Public Property WindowState As WdWindowState Implements _Application.WindowState

        ''' <summary>
        ''' Making the program visible saves every visible document.
        ''' </summary>
        Public Property Visible As Boolean Implements _Application.Visible
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                For Each Doc As DocumentClass In _Documents
                    Doc.Changed()
                Next
            End Set
        End Property

        Public ReadOnly Property Documents As Documents Implements _Application.Documents
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' The selection of the active document.
        ''' </summary>
        Public ReadOnly Property Selection As Selection Implements _Application.Selection
            Get
                Return _ActiveDocument.Selection
            End Get
        End Property

        Friend Sub Activate(Doc As DocumentClass)
            _ActiveDocument = Doc
        End Sub

        Friend Sub Close(Doc As DocumentClass)
            _Documents.Remove(Doc)
            If _ActiveDocument Is Doc Then _ActiveDocument = Nothing
        End Sub

        Public Function CentimetersToPoints(Centimeters As Single) As Single Implements _Application.CentimetersToPoints
            Return CSng(Centimeters * 72 / 2.54)
        End Function

        ''' <summary>
        ''' Closes all documents; files already saved stay.
        ''' </summary>
        Public Sub Quit(Optional SaveChanges As Object = Nothing) Implements _Application.Quit
            _Documents.Clear()
            _ActiveDocument = Nothing
            _Visible = False
        End Sub

        ''' <summary>
        ''' A new document holding the text of the template file (UTF-8); it becomes the active
        ''' document. A template that cannot be read throws.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing, Optional NewTemplate As Object = Nothing, Optional DocumentType As Object = Nothing, Optional Visible As Object = Nothing) As Document Implements Documents.Add
            Dim Doc As New DocumentClass(Me, IO.File.ReadAllText(CStr(Template)), Visible Is Nothing OrElse CBool(Visible))
            _Documents.Add(Doc)
            _ActiveDocument = Doc
            Doc.Changed()
            Return Doc
        End Function

    End Class

    ''' <summary>
    ''' A document: its text with the bookmark marks and one placeholder character per table.
    ''' </summary>
    Friend Class DocumentClass
        Implements Document, Bookmarks, Tables

        Private Const BookmarkPattern As String = "\[\[([A-Za-z][A-Za-z0-9_]*)\]\]"
        Private Const TableMark As Integer = &HE000

        Friend ReadOnly Text As System.Text.StringBuilder
        Friend ReadOnly Selection As SelectionClass
        Private ReadOnly _Application As ApplicationClass
        Private ReadOnly _Visible As Boolean
        Private ReadOnly _Tables As New List(Of TableClass)
        Private _FileName As String

        Friend Sub New(Application As ApplicationClass, Text As String, Visible As Boolean)
            _Application = Application
            Me.Text = New System.Text.StringBuilder(Text)
            _Visible = Visible
            Selection = New SelectionClass(Me)
        End Sub

        Public Property DefaultSorting As WdBookmarkSortBy Implements Bookmarks.DefaultSorting
        Public Property ShowHidden As Boolean Implements Bookmarks.ShowHidden

        Public ReadOnly Property Bookmarks As Bookmarks Implements Document.Bookmarks
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Tables As Tables Implements Document.Tables
            Get
                Return Me
            End Get
        End Property

        Public Sub Activate() Implements Document.Activate
            _Application.Activate(Me)
        End Sub

        ''' <summary>
        ''' Closes the document; a file already saved stays.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing) Implements _Document.Close
            _Application.Close(Me)
        End Sub

        ''' <summary>
        ''' The bookmarks marked in the text, in text order.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Dim List As New List(Of Bookmark)
            For Each Found As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(Text.ToString(), BookmarkPattern)
                List.Add(New BookmarkClass(Me, Found.Groups(1).Value))
            Next
            Return List.GetEnumerator()
        End Function

        ''' <summary>
        ''' The text position right behind the mark of the bookmark Name; -1 if there is none.
        ''' </summary>
        Friend Function BookmarkPosition(Name As String) As Integer
            Dim Mark As String = "[[" & Name & "]]"
            Dim Pos As Integer = Text.ToString().IndexOf(Mark, StringComparison.Ordinal)
            Return If(Pos < 0, -1, Pos + Mark.Length)
        End Function

        ''' <summary>
        ''' Inserts a table at the range's position; the selection moves into its first cell.
        ''' </summary>
        Public Function Add(Range As Range, NumRows As Integer, NumColumns As Integer, Optional DefaultTableBehavior As Object = Nothing, Optional AutoFitBehavior As Object = Nothing) As Table Implements Tables.Add
            Dim Table As New TableClass(Me, NumRows, NumColumns)
            Text.Insert(DirectCast(Range, RangeClass).Position, ChrW(TableMark + _Tables.Count))
            _Tables.Add(Table)
            Selection.EnterTable(Table)
            Changed()
            Return Table
        End Function

        ''' <summary>
        ''' Removes the table and its placeholder character; the tables after it move up.
        ''' </summary>
        Friend Sub Delete(Table As TableClass)
            Dim Index As Integer = _Tables.IndexOf(Table)
            Text.Remove(Text.ToString().IndexOf(ChrW(TableMark + Index)), 1)
            For Later As Integer = Index + 1 To _Tables.Count - 1
                Text.Replace(ChrW(TableMark + Later), ChrW(TableMark + Later - 1))
            Next
            _Tables.RemoveAt(Index)
            Changed()
        End Sub

        ''' <summary>
        ''' Saves the document while it and the program are visible; the first save writes the
        ''' file's path to the console.
        ''' </summary>
        Friend Sub Changed()
            If Not (_Visible AndAlso _Application.Visible) Then Return
            If _FileName Is Nothing Then
                _FileName = IO.Path.Combine(IO.Path.GetTempPath(), "Dokument_" & Date.Now.ToString("yyyyMMdd_HHmmss_fff") & ".txt")
                Console.WriteLine(_FileName)
            End If
            Dim Output As String = System.Text.RegularExpressions.Regex.Replace(Text.ToString(), BookmarkPattern, "")
            For Index As Integer = 0 To _Tables.Count - 1
                Dim Pos As Integer = Output.IndexOf(ChrW(TableMark + Index))
                Dim Grid As String = String.Join(Environment.NewLine, _Tables(Index).Render())
                If Pos > 0 AndAlso Output(Pos - 1) <> ControlChars.Lf Then Grid = Environment.NewLine & Grid
                If Pos + 1 < Output.Length AndAlso Output(Pos + 1) <> ControlChars.Cr AndAlso Output(Pos + 1) <> ControlChars.Lf Then Grid &= Environment.NewLine
                Output = Output.Remove(Pos, 1).Insert(Pos, Grid)
            Next
            IO.File.WriteAllText(_FileName, Output, System.Text.Encoding.UTF8)
        End Sub

    End Class

    ''' <summary>
    ''' A bookmark of a document, known by its name.
    ''' </summary>
    Friend Class BookmarkClass
        Implements Bookmark

        Private ReadOnly _Document As DocumentClass

        Friend Sub New(Document As DocumentClass, Name As String)
            _Document = Document
            Me.Name = Name
        End Sub

        Public ReadOnly Property Name As String Implements Bookmark.Name

        Public Sub [Select]() Implements Bookmark.Select
            _Document.Activate()
            _Document.Selection.GoTo(Name:=Name)
        End Sub

    End Class

    ''' <summary>
    ''' A position in a document's text.
    ''' </summary>
    Friend Class RangeClass
        Implements Range

        Friend ReadOnly Position As Integer

        Friend Sub New(Position As Integer)
            Me.Position = Position
        End Sub

    End Class

    ''' <summary>
    ''' A table cell; a merged cell covers the rows Row to LastRow and columns Col to LastCol.
    ''' </summary>
    Friend Class CellClass
        Implements Cell

        Friend Text As String = ""
        Friend Alignment As WdParagraphAlignment
        Friend VerticalAlignment As WdCellVerticalAlignment
        Friend Row, Col, LastRow, LastCol As Integer

        Public Property RightPadding As Single Implements Cell.RightPadding

        Friend ReadOnly Property Lines As String()
            Get
                Return Text.Split({ControlChars.VerticalTab, ControlChars.Cr, ControlChars.Lf})
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A table: Grid(Row, Col) (1-based) holds the cell at that place; all places of a merged
    ''' cell hold the same cell.
    ''' </summary>
    Friend Class TableClass
        Implements Table

        Friend ReadOnly Rows, Cols As Integer
        Friend ReadOnly Grid(,) As CellClass
        Private ReadOnly _Document As DocumentClass

        Friend Sub New(Document As DocumentClass, Rows As Integer, Cols As Integer)
            _Document = Document
            Me.Rows = Rows
            Me.Cols = Cols
            ReDim Grid(Rows, Cols)
            For Row As Integer = 1 To Rows
                For Col As Integer = 1 To Cols
                    Grid(Row, Col) = New CellClass With {.Row = Row, .Col = Col, .LastRow = Row, .LastCol = Col}
                Next
            Next
        End Sub

        Public Sub Delete() Implements Table.Delete
            _Document.Delete(Me)
        End Sub

        ''' <summary>
        ''' The next (Direction 1) or previous (-1) cell in reading order from the place (Row, Col),
        ''' as the place of its top left corner; the place itself at the table's ends.
        ''' </summary>
        Friend Function NextCell(Row As Integer, Col As Integer, Direction As Integer) As (Row As Integer, Col As Integer)
            Dim Index As Integer = (Row - 1) * Cols + Col - 1 + Direction
            Do While Index >= 0 AndAlso Index < Rows * Cols
                Dim Cell As CellClass = Grid(Index \ Cols + 1, Index Mod Cols + 1)
                If Cell.Row = Index \ Cols + 1 AndAlso Cell.Col = Index Mod Cols + 1 Then Return (Cell.Row, Cell.Col)
                Index += Direction
            Loop
            Return (Row, Col)
        End Function

        ''' <summary>
        ''' The table as a text grid: a cell's lines (split at line breaks) aligned as given, a
        ''' merged cell's lines running down over its rows.
        ''' </summary>
        Friend Function Render() As List(Of String)
            Dim Widths(Cols) As Integer
            Dim Heights(Rows) As Integer
            For Row As Integer = 1 To Rows
                Heights(Row) = 1
                For Col As Integer = 1 To Cols
                    Dim Cell As CellClass = Grid(Row, Col)
                    Widths(Col) = Math.Max(Widths(Col), Cell.Lines.Max(Function(L) L.Length))
                    If Cell.Row = Row AndAlso Cell.LastRow = Row Then Heights(Row) = Math.Max(Heights(Row), Cell.Lines.Length)
                Next
            Next
            For Row As Integer = 1 To Rows
                For Col As Integer = 1 To Cols
                    Dim Cell As CellClass = Grid(Row, Col)
                    If Cell.Row = Row AndAlso Cell.LastRow > Row Then
                        Dim Spanned As Integer = 0
                        For R As Integer = Row To Cell.LastRow
                            Spanned += Heights(R)
                        Next
                        Heights(Cell.LastRow) += Math.Max(0, Cell.Lines.Length - Spanned)
                    End If
                Next
            Next

            Dim Result As New List(Of String)
            For Row As Integer = 1 To Rows + 1
                ' The rule above the row: drawn where the cell above differs from the cell below.
                Dim Rule As New System.Text.StringBuilder()
                Dim LeftRuled As Boolean = False
                For Col As Integer = 1 To Cols
                    Dim Ruled As Boolean = Row = 1 OrElse Row > Rows OrElse Grid(Row - 1, Col) IsNot Grid(Row, Col)
                    Rule.Append(If(Ruled OrElse LeftRuled, "+", "|")).Append(New String(If(Ruled, "-"c, " "c), Widths(Col) + 2))
                    LeftRuled = Ruled
                Next
                Result.Add(Rule.Append(If(LeftRuled, "+", "|")).ToString())
                If Row > Rows Then Exit For

                For Line As Integer = 0 To Heights(Row) - 1
                    Dim Text As New System.Text.StringBuilder("|")
                    For Col As Integer = 1 To Cols
                        Dim Cell As CellClass = Grid(Row, Col)
                        Dim Index As Integer = Line
                        For R As Integer = Cell.Row To Row - 1
                            Index += Heights(R)
                        Next
                        Dim Value As String = If(Index < Cell.Lines.Length, Cell.Lines(Index), "")
                        Select Case Cell.Alignment
                            Case WdParagraphAlignment.wdAlignParagraphRight
                                Value = Value.PadLeft(Widths(Col))
                            Case WdParagraphAlignment.wdAlignParagraphCenter
                                Value = Value.PadLeft((Widths(Col) + Value.Length) \ 2).PadRight(Widths(Col))
                            Case Else
                                Value = Value.PadRight(Widths(Col))
                        End Select
                        Text.Append(" ").Append(Value).Append(" |")
                    Next
                    Result.Add(Text.ToString())
                Next
            Next
            Return Result
        End Function

    End Class

    ''' <summary>
    ''' The selection of a document: a position in its text, or, inside a table, the cell at
    ''' (Row, Col) with the insertion point at CellPos or the whole cell selected, and with
    ''' (AnchorRow, AnchorCol) as the other end of a selection extended over several cells.
    ''' </summary>
    Friend Class SelectionClass
        Implements Selection, ParagraphFormat, Cells

        Private ReadOnly _Document As DocumentClass
        Private _Pos As Integer
        Private _Table As TableClass
        Private _Row, _Col, _AnchorRow, _AnchorCol, _CellPos As Integer
        Private _CellSelected As Boolean

        Friend Sub New(Document As DocumentClass)
            _Document = Document
        End Sub

        Public ReadOnly Property Range As Range Implements Selection.Range
            Get
                Return New RangeClass(_Pos)
            End Get
        End Property

        Public ReadOnly Property ParagraphFormat As ParagraphFormat Implements Selection.ParagraphFormat
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Cells As Cells Implements Selection.Cells
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Goes to the bookmark Name (the only kind of target used); a missing bookmark throws.
        ''' </summary>
        Public Function [GoTo](Optional What As Object = Nothing, Optional Which As Object = Nothing, Optional Count As Object = Nothing, Optional Name As Object = Nothing) As Range Implements Selection.GoTo
            Dim Pos As Integer = _Document.BookmarkPosition(CStr(Name))
            If Pos < 0 Then Throw New System.Runtime.InteropServices.COMException("Die Textmarke " & CStr(Name) & " existiert nicht.")
            _Table = Nothing
            _Pos = Pos
            Return Range
        End Function

        Friend Sub EnterTable(Table As TableClass)
            _Table = Table
            _Row = 1
            _Col = 1
            Collapse(0)
        End Sub

        Private Sub Collapse(CellPos As Integer)
            _AnchorRow = _Row
            _AnchorCol = _Col
            _CellPos = CellPos
            _CellSelected = False
        End Sub

        ''' <summary>
        ''' Types at the insertion point; a selected cell's text is replaced.
        ''' </summary>
        Public Sub TypeText(Text As String) Implements Selection.TypeText
            If _Table Is Nothing Then
                _Document.Text.Insert(_Pos, Text)
                _Pos += Text.Length
            Else
                Dim Cell As CellClass = _Table.Grid(_Row, _Col)
                If _CellSelected Then
                    Cell.Text = ""
                    Collapse(0)
                End If
                Cell.Text = Cell.Text.Insert(_CellPos, Text)
                _CellPos += Text.Length
            End If
            _Document.Changed()
        End Sub

        Public Sub SelectCell() Implements Selection.SelectCell
            _AnchorRow = _Row
            _AnchorCol = _Col
            _CellSelected = True
        End Sub

        ''' <summary>
        ''' The cells of the selection, merged cells taken whole, in reading order.
        ''' </summary>
        Private Function SelectedCells() As List(Of CellClass)
            Dim Top As Integer = Math.Min(_Row, _AnchorRow)
            Dim Bottom As Integer = Math.Max(_Row, _AnchorRow)
            Dim Left As Integer = Math.Min(_Col, _AnchorCol)
            Dim Right As Integer = Math.Max(_Col, _AnchorCol)
            Dim Result As New List(Of CellClass)
            For Row As Integer = Top To Bottom
                For Col As Integer = Left To Right
                    If Not Result.Contains(_Table.Grid(Row, Col)) Then Result.Add(_Table.Grid(Row, Col))
                Next
            Next
            Return Result
        End Function

        Public Property Alignment As WdParagraphAlignment Implements ParagraphFormat.Alignment
            Get
                Return SelectedCells()(0).Alignment
            End Get
            Set(value As WdParagraphAlignment)
                For Each Cell As CellClass In SelectedCells()
                    Cell.Alignment = value
                Next
                _Document.Changed()
            End Set
        End Property

        Public Property VerticalAlignment As WdCellVerticalAlignment Implements Cells.VerticalAlignment
            Get
                Return SelectedCells()(0).VerticalAlignment
            End Get
            Set(value As WdCellVerticalAlignment)
                For Each Cell As CellClass In SelectedCells()
                    Cell.VerticalAlignment = value
                Next
            End Set
        End Property

        Public Function Item(Index As Integer) As Cell Implements Cells.Item
            Return SelectedCells()(Index - 1)
        End Function

        ''' <summary>
        ''' Merges the selected cells into the top left one (texts joined by line breaks), which
        ''' is then selected.
        ''' </summary>
        Public Sub Merge() Implements Cells.Merge
            Dim Merged As List(Of CellClass) = SelectedCells()
            Dim First As CellClass = Merged(0)
            First.Text = String.Join(ControlChars.Cr, Merged.Select(Function(C) C.Text).Where(Function(T) T <> ""))
            First.LastRow = Merged.Max(Function(C) C.LastRow)
            First.LastCol = Merged.Max(Function(C) C.LastCol)
            For Row As Integer = First.Row To First.LastRow
                For Col As Integer = First.Col To First.LastCol
                    _Table.Grid(Row, Col) = First
                Next
            Next
            _Row = First.Row
            _Col = First.Col
            SelectCell()
            _Document.Changed()
        End Sub

        Public Function MoveRight(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer Implements Selection.MoveRight
            Return Move(Unit, Count, Extend, 0, 1)
        End Function

        Public Function MoveLeft(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer Implements Selection.MoveLeft
            Return Move(Unit, Count, Extend, 0, -1)
        End Function

        Public Function MoveDown(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer Implements Selection.MoveDown
            Return Move(Unit, Count, Extend, 1, 0)
        End Function

        Public Function MoveUp(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer Implements Selection.MoveUp
            Return Move(Unit, Count, Extend, -1, 0)
        End Function

        ''' <summary>
        ''' Moves inside the table: by line to the cell above or below (same column), by cell to
        ''' the next or previous cell (its content selected), by character through the cell's
        ''' text and on into the next or previous cell (a selected cell collapses to its end).
        ''' With wdExtend only the moving end goes, the anchor stays. Returns the steps moved.
        ''' </summary>
        Private Function Move(Unit As Object, Count As Object, Extend As Object, RowStep As Integer, ColStep As Integer) As Integer
            Dim Extending As Boolean = Extend IsNot Nothing AndAlso CInt(Extend) = WdMovementType.wdExtend
            Dim Moved As Integer = 0
            For Steps As Integer = 1 To If(Count Is Nothing, 1, CInt(Count))
                Dim Cell As CellClass = _Table.Grid(_Row, _Col)
                Dim Target As (Row As Integer, Col As Integer) = (_Row, _Col)
                Dim CellPos As Integer = 0
                If RowStep <> 0 Then
                    Dim Row As Integer = If(RowStep > 0, Cell.LastRow + 1, Cell.Row - 1)
                    If Row < 1 OrElse Row > _Table.Rows Then Exit For
                    Target = (Row, _Col)
                    If Not Extending Then Target = (_Table.Grid(Row, _Col).Row, _Table.Grid(Row, _Col).Col)
                ElseIf Not Extending AndAlso Not _CellSelected AndAlso CInt(Unit) = WdUnits.wdCharacter AndAlso
                       _CellPos + ColStep >= 0 AndAlso _CellPos + ColStep <= Cell.Text.Length Then
                    CellPos = _CellPos + ColStep
                Else
                    Target = _Table.NextCell(_Row, _Col, ColStep)
                    If Target.Row = _Row AndAlso Target.Col = _Col Then Exit For
                    If ColStep < 0 Then CellPos = _Table.Grid(Target.Row, Target.Col).Text.Length
                End If
                _Row = Target.Row
                _Col = Target.Col
                If Not Extending Then
                    Collapse(CellPos)
                    If RowStep = 0 AndAlso CInt(Unit) = WdUnits.wdCell Then SelectCell()
                End If
                Moved += 1
            Next
            Return Moved
        End Function

    End Class

End Namespace
