' Builds a fixed-width plain-text fax that offers the session's open items for purchase, and
' passes it to clsPrintDocument for printing or preview. The constructor keeps the list number and
' date, reaches the session through two Parent steps and builds the text once in CreateFaxText.
' Print and Preview reuse that text, so later changes to the session data do not appear in it. The
' header lists every obligo number, each tabDFBOPs row becomes one padded body line, and the rows
' are split into invoices and goods credits for two total lines.
Option Explicit On
Option Strict On

Friend Class clsSELVEVELMeldungsfaxKomfortFactoring
    Private _Session As clsSELVEVELSession = Nothing
    Private _SELVEVELOps As clsDFBOPs = Nothing
    Private _PresentationListNo As Integer = 0
    Private _PresentationListDate As Date
    Private _PrintDocument As clsPrintDocument = Nothing
    Private _PageHeader As String = ""
    Private _Text As String = ""

    Friend Sub New(ByVal DFBOPs As clsDFBOPs, ByVal PresentationlistNo As Integer, ByVal PresentationListDate As Date)

        'Argumente merken.

        _SELVEVELOps = DFBOPs
        _Session = DFBOPs.Parent.Parent
        _PresentationListNo = PresentationlistNo
        _PresentationListDate = PresentationListDate

        'PrintDocument fertig initiieren.

        _PrintDocument = New clsPrintDocument

        'Meldungsfax zusammenbauen.

        CreateFaxText()
    End Sub

    Friend Sub Print()
        ' Title and data source are set on every call, so Print and Preview each work without the
        ' other having run first.
        _PrintDocument.Title = "Einreichungsliste an die Deutsche Factoringbank"
        _PrintDocument.DataSource(_Text, _PageHeader)
        _PrintDocument.Print()
    End Sub

    Friend Sub Preview(ByVal Size As Rectangle)
        _PrintDocument.Title = "Einreichungsliste an die Deutsche Factoringbank"
        _PrintDocument.DataSource(_Text, _PageHeader)
        _PrintDocument.Size = Size
        _PrintDocument.Preview()
    End Sub

    Private Sub CreateFaxText()
        _PageHeader = ""
        _Text = ""

        'Zunächst die Obligonummern abholen.
        Dim ObligoNos As String = ""
        For Each dr As dtsSELVEVELSession.tabSELVEVELObligosRow In _Session.DataSet.tabSELVEVELObligos
            ' The separator is added only once a number is present, so obligos 12 and 345 give
            ' "12, 345".
            If ObligoNos.Trim.Length > 0 Then
                ObligoNos &= ", "
            End If
            ObligoNos &= dr.SELVEVELObligoNr.ToString
        Next
        ' Padding to 57 characters keeps the list-number label at a fixed column; a longer obligo
        ' list is cut off at 57 characters.
        ObligoNos = StringFillUp(ObligoNos, 57, False)

        'Dann die fixen Text zusammensetzen.
        _PageHeader = "Von: " & _Session.MandateSettings.MandateSettingsRow.MandateNamePresentationList & vbCrLf & vbCrLf & vbCrLf _
            & "Obligo-Nr.: " & ObligoNos & "Einreichungsliste lfd.- Nr.: " & StringFillUp(_PresentationListNo.ToString, 10, True) & vbCrLf _
            & "                                                                                           " _
            & "Datum: " & Format(_PresentationListDate, "dd.MM.yyyy") & vbCrLf _
            & "____________________________________________________________________________________________________________" & vbCrLf _
            & "Konto-Nr.        Rechnungs-/              Rechnungs-       Valuta-   Netto-           Betrag       WG" & vbCrLf _
            & "                Gutschrift-Nr.              Datum           Datum     Tage             EUR" & vbCrLf _
            & "____________________________________________________________________________________________________________" & vbCrLf _
            & vbCrLf

        'Jetzt die einzelnen Rechnungen hiermit zusammenbauen.
        Dim RechCount As Integer = 0
        Dim RechSum As Decimal = 0
        Dim WGCount As Integer = 0
        Dim WGSum As Decimal = 0
        ' Each row becomes one line with columns 16 (9-character account number plus 7 spaces),
        ' 21, 15, 15, 7 and 18 characters wide, plus the 10-character WG mark for goods credits.
        For Each dr As dtsSELVEVELSession.tabDFBOPsRow In _Session.DataSet.tabDFBOPs
            ' A non-EUR row ends the build with an exception that leaves the constructor, because
            ' amounts and totals are printed as EUR only.
            If dr.Waehrung_Code <> "EUR" Then
                Throw New ApplicationException("Das Meldungsfax unterstützt nur EUR!")
            End If

            'Zeile initialisieren.
            Dim Line As String = ""

            'Kontonummer.
            Dim column1 As String = StringFillUp(dr.DebitorenKontoNr.ToString, 9, True) & Space(7)

            'Belegnummer
            Dim column2 As String = StringFillUp(dr.Beleg_Nr, 21, False)

            'Belegdatum.
            Dim column3 As String = StringFillUp(Format(dr.Beleg_Datum, "dd.MM.yyyy"), 15, True)

            ' A blank 15-character gap sits under the Valuta-Datum heading; nothing is printed
            ' there.
            Dim column15 As String = Space(15)

            'Nettotage.
            Dim column4 As String = Space(7)
            ' A due date equal to Nothing (the default Date) leaves the net-days column blank.
            ' Otherwise it holds the day difference from document date to due date, e.g. day 1 to
            ' day 31 of one month gives "     30".
            If dr.Faelligkeit_Datum <> Nothing Then
                column4 = StringFillUp(DateDiff(DateInterval.Day, dr.Beleg_Datum, dr.Faelligkeit_Datum).ToString, 7, True)
            End If

            'Betrag.
            Dim column5 As String = StringFillUp(Format(dr.Betrag_Brutto, "###,###,##0.00"), 18, True)

            Dim column6 As String = ""
            ' Key 65 without the bonus flag counts as a goods credit, is marked "x" under WG and
            ' is summed separately. Every other row, including bonus credits with key 65, counts
            ' as an invoice.
            If dr.Buchungsschluessel = 65 And Not dr.Bonusgutschrift Then
                column6 = "         x"
                WGSum += dr.Betrag_Brutto
                WGCount += 1
            Else
                RechSum += dr.Betrag_Brutto
                RechCount += 1
            End If

            'Zeile zusammenbauen.
            Line = column1 & column2 & column3 & column15 & column4 & column5 & column6

            ' CrLf goes only between lines, so the body has no trailing break before the totals.
            If _Text.Length > 0 Then
                _Text &= vbCrLf
            End If
            _Text &= Line
        Next

        'Zum Schluss die Summenzeilen.
        Dim SumLine1 As String = StringFillUp(RechCount.ToString, 4, True)
        ' Both total lines come to 92 characters (38 + 11 + 4 + 21 + 18 and 49 + 4 + 21 + 18), so
        ' the two sums end in the same column.
        SumLine1 &= StringFillUp(" Rechnungen", 21, False)
        SumLine1 &= StringFillUp(Format(RechSum, "###,###,##0.00"), 18, True)
        SumLine1 = Space(38) & "Gesamt:    " & SumLine1
        Dim SumLine2 As String = StringFillUp(WGCount.ToString, 4, True)
        SumLine2 &= StringFillUp(" Warengutschriften", 21, False)
        SumLine2 = Space(49) & SumLine2 & StringFillUp(Format(WGSum, "###,###,##0.00"), 18, True)

        'Und Schlusstext.
        _Text &= vbCrLf & vbCrLf & SumLine1 & vbCrLf & SumLine2 & vbCrLf & vbCrLf _
            & "Wir bieten Ihnen die vorstehend aufgelisteten Rechnungen / Warengutschriften zum Ankauf an." & vbCrLf _
            & "Die Daten wurden bereits per Email übertragen." & vbCrLf & vbCrLf & vbCrLf & vbCrLf _
            & "                    ________________________________" & vbCrLf & "                           (Unterschrift)"
    End Sub

    ''' <summary>
    ''' Returns Text cut to its first NeededLength characters, or padded with spaces to that length.
    ''' Padding goes on the left (right-aligned) when FillFromLeft is True, else on the right; e.g.
    ''' ("42", 7, True) gives "     42". An empty Text yields only spaces.
    ''' </summary>
    Private Function StringFillUp(ByVal Text As String, ByVal NeededLength As Integer, ByVal FillFromLeft As Boolean) As String
        Dim ReturnValue As String = Text

        If ReturnValue.Length > NeededLength Then
            ReturnValue = ReturnValue.Substring(0, NeededLength)
        Else
            ' Space(Misfit) closes the whole gap at once, so the loop body runs a single time.
            Do While ReturnValue.Length < NeededLength
                Dim Misfit As Integer = NeededLength - ReturnValue.Length
                Dim Addition As String = Space(Misfit)
                If Not FillFromLeft Then
                    ReturnValue = ReturnValue & Addition
                Else
                    ReturnValue = Addition & ReturnValue
                End If
            Loop
        End If

        'Rückgabewert festlegen.
        StringFillUp = ReturnValue
    End Function

End Class
