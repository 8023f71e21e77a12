' Replacement for the Office interop assembly Microsoft.Office.Interop.Word: only the types,
' members and enum values that clsDFBOPs.CreateSELVEVELFaxCooperativeFactoring uses. The host
' program itself is stood in for by ApplicationClass (WordApplication.vb).

Namespace Microsoft.Office.Interop.Word

    ''' <summary>
    ''' Declares a small set of Word interop interfaces and enums, implemented in
    ''' WordApplication.vb, where a document serves as its own Bookmarks and Tables and a selection
    ''' serves as its own ParagraphFormat and Cells.
    ''' </summary>
    Public Interface _Application
        Property Visible As Boolean
        Property WindowState As WdWindowState
        ReadOnly Property Documents As Documents
        ReadOnly Property Selection As Selection
        Function CentimetersToPoints(Centimeters As Single) As Single
        Sub Quit(Optional SaveChanges As Object = Nothing)
    End Interface

    Public Interface Application
        Inherits _Application
    End Interface

    Public Interface Documents
        Function Add(Optional Template As Object = Nothing, Optional NewTemplate As Object = Nothing, Optional DocumentType As Object = Nothing, Optional Visible As Object = Nothing) As Document
    End Interface

    Public Interface _Document
        Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
    End Interface

    Public Interface Document
        Inherits _Document
        ReadOnly Property Bookmarks As Bookmarks
        ReadOnly Property Tables As Tables
        Sub Activate()
    End Interface

    ''' <summary>
    ''' Only enumeration and these two properties, unlike Word's Bookmarks, which also has Count,
    ''' Item and Exists.
    ''' </summary>
    Public Interface Bookmarks
        Inherits System.Collections.IEnumerable
        Property DefaultSorting As WdBookmarkSortBy
        Property ShowHidden As Boolean
    End Interface

    Public Interface Bookmark
        ReadOnly Property Name As String
        Sub [Select]()
    End Interface

    Public Interface Tables
        Function Add(Range As Range, NumRows As Integer, NumColumns As Integer, Optional DefaultTableBehavior As Object = Nothing, Optional AutoFitBehavior As Object = Nothing) As Table
    End Interface

    Public Interface Table
        Sub Delete()
    End Interface

    ''' <summary>
    ''' Has no members, unlike Word's Range.
    ''' </summary>
    Public Interface Range
    End Interface

    Public Interface Selection
        ReadOnly Property Range As Range
        ReadOnly Property ParagraphFormat As ParagraphFormat
        ReadOnly Property Cells As Cells
        Function [GoTo](Optional What As Object = Nothing, Optional Which As Object = Nothing, Optional Count As Object = Nothing, Optional Name As Object = Nothing) As Range
        Sub TypeText(Text As String)
        Sub SelectCell()
        Function MoveRight(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
        Function MoveLeft(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
        Function MoveDown(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
        Function MoveUp(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
    End Interface

    Public Interface ParagraphFormat
        Property Alignment As WdParagraphAlignment
    End Interface

    Public Interface Cells
        Property VerticalAlignment As WdCellVerticalAlignment
        Function Item(Index As Integer) As Cell
        Sub Merge()
    End Interface

    Public Interface Cell
        Property RightPadding As Single
    End Interface

    Public Enum WdWindowState
        wdWindowStateMaximize = 1
    End Enum

    Public Enum WdNewDocumentType
        wdNewBlankDocument = 0
    End Enum

    Public Enum WdGoToItem
        wdGoToBookmark = -1
    End Enum

    Public Enum WdBookmarkSortBy
        wdSortByName = 0
    End Enum

    Public Enum WdDefaultTableBehavior
        wdWord9TableBehavior = 1
    End Enum

    Public Enum WdAutoFitBehavior
        wdAutoFitFixed = 0
    End Enum

    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft = 0
        wdAlignParagraphCenter = 1
        wdAlignParagraphRight = 2
    End Enum

    Public Enum WdCellVerticalAlignment
        wdCellAlignVerticalCenter = 1
    End Enum

    Public Enum WdUnits
        wdCharacter = 1
        wdLine = 5
        wdCell = 12
    End Enum

    Public Enum WdMovementType
        wdExtend = 1
    End Enum

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
    End Enum

End Namespace
