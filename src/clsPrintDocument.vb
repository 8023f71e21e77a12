Imports System.Drawing.Printing


''' <summary>
''' Prints plain text held in a hidden TextBox, which serves as a virtual page. Each page gets a
''' title and page-number header, long lines are hard-wrapped, and a page range can be chosen.
''' </summary>
Friend Class clsPrintDocument


#Region "Klassenvariable"
    'Standardelemente 
    Private WithEvents PrintDocument1 As New System.Drawing.Printing.PrintDocument 'Dokumentobjekt
    ''' <summary>
    ''' Only the TextBox's Lines array is read for printing, so line breaks in the text decide where
    ''' print lines start.
    ''' </summary>
    Private WithEvents Textbox1 As New System.Windows.Forms.TextBox    'Das Textfeld wird als virtuelle Seite benutzt.
    Private PrintDialog1 As New System.Windows.Forms.PrintDialog       'Printerdialog zum Drucken
    Private PageSetUpDialog1 As New System.Windows.Forms.PageSetupDialog()
    Private WithEvents PrintPreviewDialog1 As New System.Windows.Forms.PrintPreviewDialog

    'Kopfzeilen
    Private initPrint As Boolean = False

    ''' <summary>
    ''' Two text rows at the top of each page are reserved for the header. They are subtracted from
    ''' the line count and used as the body's vertical offset.
    ''' </summary>
    Private Headlines As Integer = 2 'Kopfzeilen

    'Druckschrift
    Private fntText As New System.Drawing.Font("Courier New", 8)
    Private _Title As String = ""

    Private _PaperSize As PaperSize
#End Region

#Region "Konstruktor u. Destruktor"
    Friend Sub New()

        MyBase.New()

        _Title = ""

        ' Margins are in hundredths of an inch, so 47 is about 0.47 inch.
        With PrintDocument1.DefaultPageSettings.Margins
            .Left = 47
            .Right = 59
            .Top = 59
            .Bottom = 59
        End With
        PageSetUpDialog1.EnableMetric = True
        PageSetUpDialog1.Document = PrintDocument1

        'PrintDialog Einstellungen
        PrintDialog1.ShowNetwork = True
        PrintDialog1.Document = PrintDocument1

        'PrintPreview Einstellungen
        PrintPreviewDialog1.Document = PrintDocument1
        PrintPreviewDialog1.AutoSizeMode = AutoSizeMode.GrowAndShrink
        PrintPreviewDialog1.PrintPreviewControl.Zoom = 1.0 'gibt Roßfaktor von 1.0 bis 1.5 (100% bis 150%)

        'Papiergröße
        _PaperSize = PrintDocument1.DefaultPageSettings.PaperSize

        'Höhe und Breite kann man unserer Seitengröße anpassen
        Textbox1.Font = fntText

    End Sub

    Friend Sub Dispose()
        PageSetUpDialog1.Dispose()
        PrintDialog1.Dispose()
        PrintPreviewDialog1.Dispose()
        PrintDocument1.Dispose()
        Textbox1.Dispose()
        fntText.Dispose()
    End Sub
#End Region

#Region "Methoden"

    Friend Sub Print()
        PrintDialog1.AllowSomePages = True
        PrintDialog1.AllowSelection = False
        If PrintDialog1.ShowDialog() = DialogResult.OK Then
            ' The paper size chosen in PageSetup is written back before every print.
            PrintDocument1.DefaultPageSettings.PaperSize = _PaperSize
            PrintDocument1.Print()
        End If
    End Sub

    Friend Sub Preview()  'bricht mit OK und Cancel ab
        If PrintPreviewDialog1.ShowDialog() = DialogResult.OK Then
            'code zum drucken
            Me.PrintDocument1.Print()
            ' Cleared so the next run recounts its pages.
            Me.initPrint = False
        End If
    End Sub

    Friend Sub PageSetup()
        If PageSetUpDialog1.ShowDialog() = DialogResult.OK Then
            ' Only the paper size is remembered here. Print applies it again later.
            _PaperSize = PageSetUpDialog1.PageSettings.PaperSize
        End If
    End Sub


    'Hier der entscheidende Ablauf:
    Friend Sub DataSource(ByVal Text As String, ByVal ProtoColHeader As String)

        'Textbox soll wie eine zweite Datenquelle behandelt werden
        'Dazu ihre Daten/Seiteninhalt bereitstellen und festlegen
        'welche Werte aus der Datenquelle in Druck übernommen werden sollen.
        'Achtung: Texte segmentieren und die einzelnen drucken!

        Textbox1.Clear()

        'für Umbruch der Spaletten, die über die Seite hinausgehen:
        If ProtoColHeader.Length > 0 Then
            ' Text is appended right after the header, so the header must end with its own line
            ' break, or the first data line joins it.
            Textbox1.Text = ProtoColHeader
        End If
        Textbox1.Text &= Text 'Strings zusammenbauen

    End Sub


    Friend WriteOnly Property Size() As Rectangle
        Set(ByVal Value As Rectangle)
            ' Sets the position and size of the preview window.
            PrintPreviewDialog1.Bounds = Value
        End Set
    End Property

    Friend WriteOnly Property Title() As String
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property
#End Region

#Region "Druckhilfsfunktionen"

#Region "Events von Dokumentobjekt"

    ''' <summary>
    ''' Runs before every print and before every preview render. It resets the page count and
    ''' cancels when there is no text.
    ''' </summary>
    Private Sub PrintDocument1_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.BeginPrint
        '(so richtig erst vor jedem Druckvorgang, da reicht gelegentlich kein OnLoad)

        'Keine Druckdaten vorhanden?
        initPrint = False
        If Textbox1.Lines.Length = 0 Then
            MsgBox("Keine Druckdaten vorhanden!", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Hinweis")
            e.Cancel = True 'Druck defakto aussetzen
        End If

    End Sub

    ''' <summary>
    ''' State kept across PrintPage calls of one job. It is filled on the first page of each run.
    ''' </summary>
    Private PrintIntMaxLines As Integer
    Private PrintIntMaxCols As Integer
    Private PrintPageNr As Integer
    Private PrintMaxPages As Integer
    Private PrintPageRangeTo As Integer
    Private PrintIntStartLine As Integer
    Private PrintTextLines() As String

    ''' <summary>
    ''' On the first call the whole text is paginated in a dry run, recording each page's first
    ''' line. Every call then draws one page.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        '(hier wird wirklich jede Seite gedruckt)

        'Hier kommt das Drucklayout und der Textinhalt, der auf die Seiten verteilt wird...
        Dim grPrint As Graphics = e.Graphics         'Created the graphics context (like paper)
        Dim printrectf As RectangleF = e.MarginBounds 'To be the page size minus the margins
        Dim fntPrint As Font = Textbox1.Font             'Set to be the font used in the text object

        'Wird nur beim ersten Durchgang gemacht und dient vor allem dem Ermittlen der MaxSeiten
        If Not Me.initPrint Then
            'Fangen wir langsam an mit Penibelrechnerei und Längenaddierung
            PrintIntMaxLines = 0
            PrintIntMaxCols = 0
            PrintPageNr = 0
            PrintPageRangeTo = 0
            PrintIntStartLine = 0

            ' Index is the page number and the value is that page's first text line. Index 0 is
            ' only a filler.
            Dim PrintIntines As New ArrayList()
            Dim sizef As SizeF

            sizef = grPrint.MeasureString("W", fntPrint)
            ' Rows that fit, minus the header rows. For example, a height of 900 with a line
            ' height of 12.3 gives 73 rows, minus 2 leaves 71.
            PrintIntMaxLines = CInt(Int(printrectf.Height / sizef.Height)) - Headlines  'von wirklicher anzahl Zeilen Kopfzeilen abziehen

            ' Typographic measuring leaves out padding. With the fixed-width font this gives
            ' characters per line, e.g. 740 / 6.6 gives 112 columns.
            sizef = grPrint.MeasureString("W", fntPrint, 0, StringFormat.GenericTypographic)
            PrintIntMaxCols = CInt(Int(printrectf.Width / sizef.Width))

            Me.PrintTextLines = Me.Textbox1.Lines

            'Lass uns vorrechnen, wieviele Seiten und welche Zeilen aufs Blatt passen
            PrintPageNr = 0
            PrintIntines.Insert(0, 0) 'Startzeile von der jeden Seite

            'Maximale Seiten zählen und im Array die Startzeilen merken
            Do
                'Jupp, da passt noch was hin, eine Seite ausrechnen und merken, welche Zeile danach kommt
                PrintPageNr += 1
                PrintIntines.Insert(PrintPageNr, PrintIntStartLine)
                ' Dry run only. Each call consumes at least one line, so the loop always ends.
                PrintIntStartLine = Me.PrintOnePage(grPrint, fntPrint, printrectf, Me.PrintTextLines, PrintIntStartLine, PrintIntMaxLines, PrintIntMaxCols, False)
            Loop Until PrintIntStartLine >= Me.PrintTextLines.Length

            'Hier präzisiert man, welche Seiten gedruckt werden
            PrintMaxPages = PrintPageNr
            ' The requested range is clamped to the real page count, so a FromPage past the end
            ' prints the last page.
            If e.PageSettings.PrinterSettings.PrintRange = PrintRange.SomePages Then
                'Welche Seiten sollen gedruckt werden?
                PrintPageNr = e.PageSettings.PrinterSettings.FromPage
                PrintPageRangeTo = e.PageSettings.PrinterSettings.ToPage
                If PrintPageRangeTo > PrintMaxPages Then
                    PrintPageRangeTo = PrintMaxPages
                End If
                If PrintPageNr > PrintMaxPages Then
                    PrintPageNr = PrintMaxPages
                End If
                PrintIntStartLine = CInt(PrintIntines(PrintPageNr))
            Else
                PrintPageNr = 1
                PrintPageRangeTo = PrintMaxPages
                PrintIntStartLine = 0
            End If

            Me.initPrint = True
        End If

        'Wir holen unsere Druckdaten (wir brauchen aber nur die jeweilige Seite)
        Me.PrintHeadLine(grPrint, fntPrint, printrectf, PrintPageNr, PrintMaxPages) 'Kopfzeilen ausgeben
        ' Draws the page and keeps the line where the next page starts.
        PrintIntStartLine = Me.PrintOnePage(grPrint, fntPrint, printrectf, Me.PrintTextLines, PrintIntStartLine, PrintIntMaxLines, PrintIntMaxCols, True)

        'weiter fortfahren
        PrintPageNr += 1
        ' Stops once the range end is passed and releases the line array.
        If PrintPageNr <= PrintPageRangeTo Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            Me.PrintTextLines = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Forces pagination to run again, e.g. when printing after a preview.
    ''' </summary>
    Private Sub PrintDocument1_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.EndPrint
        Me.initPrint = False
    End Sub
#End Region

#Region "Seitendruckhilfe"

    Private Sub PrintHeadLine(ByVal gr As Graphics, ByVal fnt As Font, ByVal printrectf As RectangleF, ByVal pageNr As Integer, ByVal maxPageNr As Integer)
        'Text
        Dim fntb As New Font(fnt, FontStyle.Bold)
        Dim sf As New StringFormat(StringFormatFlags.NoWrap)
        gr.DrawString(Me._Title, fntb, System.Drawing.Brushes.Black, printrectf.X, printrectf.Y)
        'Pagenumber
        Dim strPage As String = "Seite " & pageNr & " / " & maxPageNr
        Dim sizef As SizeF = gr.MeasureString(strPage, fntb)
        sf.Alignment = StringAlignment.Far
        sf.Trimming = StringTrimming.EllipsisPath
        ' Right-aligns the page number in the space to the right of 1.2 times its own width. It is
        ' trimmed with an ellipsis if too narrow.
        Dim rectf As New RectangleF(printrectf.X + sizef.Width * 1.2F, printrectf.Y, printrectf.Width - sizef.Width * 1.2F, sizef.Height)
        gr.DrawString(strPage, fntb, System.Drawing.Brushes.Black, rectf, sf)

        ' A rule line is drawn 1.2 text heights below the top margin.
        Dim yIdx As Single = printrectf.Y + sizef.Height * 1.2F
        gr.DrawLine(System.Drawing.Pens.Black, printrectf.X, yIdx, printrectf.Right, yIdx)

        fntb.Dispose()
        sf.Dispose()

    End Sub

    Private Function PrintOnePage(ByVal gr As Graphics, ByVal fnt As Font, ByVal printrectf As RectangleF, ByVal txtLines() As String,
                                  ByVal startlineNr As Integer, ByVal linesPerPage As Integer, ByVal colsPerLine As Integer, ByVal reallyPrint As Boolean) As Integer
        Dim outstr As String
        Dim lineNr As Integer = startlineNr
        Dim xIdx, yIdx, lineHeight As Single 'X-/Y-Position für DrawString
        Dim sf As StringFormat = StringFormat.GenericTypographic
        Dim fntb As New Font(fnt, FontStyle.Bold)

        'xIdx/yIdx positionieren und versuchen die jeweilige Zeile drauf zu drucken...
        xIdx = printrectf.X
        ' The body starts Headlines rows below the top margin, under the header.
        yIdx = printrectf.Y + gr.MeasureString("W", fnt).Height * Headlines

        Do
            outstr = UnTabify(txtLines(lineNr))
            outstr = WrapLine(outstr, colsPerLine)

            ' The "W" prefix gives an empty line a full height. A wrapped line containing CrLf
            ' measures as several rows.
            lineHeight = gr.MeasureString("W" & outstr, fnt).Height

            ' The first line of a page is always taken, even if it is taller than the page, so
            ' progress is guaranteed.
            If (yIdx + lineHeight < printrectf.Bottom) Or (lineNr = startlineNr) Then
                If reallyPrint Then
                    gr.DrawString(outstr, fnt, System.Drawing.Brushes.Black, xIdx, yIdx, sf)
                End If
                yIdx += lineHeight
                lineNr += 1
            Else
                Exit Do
            End If

        Loop While lineNr < txtLines.Length

        fntb.Dispose()
        Return lineNr 'So ist die Seite gedruckt und PrintPage kann nachsehen, ob noch eine passt...
    End Function

    ''' <summary>
    ''' Cuts a line into cols-wide pieces and indents continuation lines by the leading-space count
    ''' plus two.
    ''' </summary>
    Private Function WrapLine(ByVal s As String, ByVal cols As Integer) As String
        'Gegebenenfalls neue Zeile anbrechen da, da für Blatt zu lang und erstmal checken ob 'ne Einrückung nötig,
        'vielleicht mit Prefix (oder besser nicht???)

        If Len(s) <= cols Then
            Return s
        End If

        Dim sb As New System.Text.StringBuilder
        Dim spaces, y, x As Integer

        y = Len(s)
        ' x stops at the first non-space, 1-based. "  abc" gives x = 3 and an indent of 4.
        For x = 1 To y   'Hier zählt eigentlich nur wieviele Spaces am Anfang sind
            If Mid(s, x, 1) <> " " Then Exit For
        Next x
        spaces = x + 1   'Ergibt einruckstiefe in Space
        ' The indent is capped at half the width, so each continuation still carries at least half
        ' a line of text.
        If spaces > cols / 2 Then spaces = cols / 2

        sb.Append(Left(s, cols))

        y = cols
        ' With length 250, cols 100 and indent 4, this yields chars 1-100, then 101-196, then
        ' 197-250.
        While y < Len(s)
            sb.Append(vbCrLf + Space(spaces) + Mid(s, y + 1, cols - spaces))
            y += (cols - spaces)
        End While

        Return sb.ToString()

    End Function

    'required für die Formatierung der Druckausgabe
    Private Function UnTabify(ByVal s As String) As String
        'Gegebenenfalls Tabs (Insatz für maximal 8 Zeichen) in Spaces umwandeln, die an dieser Stelle exakt das Zeichenfeld auffüllen
        Dim sOut As New System.Text.StringBuilder
        ' Output column counted from 0, used for the tab stops.
        Dim pos As Integer
        Dim len_space As Integer
        Dim y As Integer
        For y = 1 To Len(s)
            If Mid(s, y, 1) <> vbTab Then
                sOut.Append(Mid(s, y, 1))
                pos += 1
            Else
                'Hier passieren keine Überprüfungen, der String kann also beliebig lang werden !!!
                len_space = 8 - (pos Mod 8)
                sOut.Append(Space(len_space))
                pos += len_space
            End If
        Next y
        Return sOut.ToString
    End Function

#End Region

#End Region

End Class
