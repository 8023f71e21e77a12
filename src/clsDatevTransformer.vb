' Turns the imported tabDatevOP booking rows and tabDatevDebtors master data of a session into
' SELVEVEL output rows, and logs each rejected item or debtor with a reason. For open items,
' TransformOPs calls GetDatevOPs. That method groups rows by debtor and document number into
' clsDatevOP objects, prunes tabDFBOPsSended for factoring type 1, sorts each item's rows and runs
' SetDatevOpSellableStatus. Valid items become tabDFBOPs rows, and rejected ones land in
' tabNotSellableDatevOPs through SetInvalid. For debtors, TransformDebtors validates master data
' and merges it into tabSELVEVELDebtors. SyncDebtors reads the tabDFBOPs and
' tabNotSellableDatevOPs rows the item pass writes, so its result depends on TransformOPs having
' run. SyncDebtorsToDelete flags debtors that disappeared from the master data.
Imports dekodiUniversal.DateTime
Partial Friend Class clsDatevTransformer
    ''' <summary>
    ''' Reference to Datev-Object
    ''' </summary>
    ''' <remarks></remarks>
    Private _Datev As clsDatev = Nothing
    ''' <summary>
    ''' Taken from the Datev object's Parent in the constructor. Every table read or written in this
    ''' class lives in _Session.DataSet.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    ''' <summary>
    ''' Country lookup that TransformDebtors uses to map national codes longer than two characters
    ''' to an ISO 3166 alpha-2 code.
    ''' </summary>
    Private _Countries As dekodiUniversal.Countries.Countries


    ''' <summary>
    ''' Datev must not be null and must have a Parent session, since both are dereferenced here.
    ''' Every method reads its switches through _Datev.DatevSettings.MandateSettingsRow.
    ''' </summary>
    Friend Sub New(ByVal Datev As clsDatev)
        _Datev = Datev
        _Session = _Datev.Parent
        _Countries = New dekodiUniversal.Countries.Countries
    End Sub

#Region "OPs"
    Friend Sub TransformOPs()
        ' ReferenceDate is never assigned, so it keeps the default Date and serves as the "no
        ' date" value compared against in the loop.
        Dim ReferenceDate As Date
        Dim DueToDate As Date

        ' GetDatevOPs returns every item, invalid ones included. The rows of rejected items were
        ' already logged in tabNotSellableDatevOPs.
        Dim DatevOPs As List(Of clsDatevOP) = Me.GetDatevOPs

        For Each DatevOP As clsDatevOP In DatevOPs
            ' Items rejected by SetDatevOpSellableStatus produce no output row.
            If DatevOP.IsValid Then
                ' The local due date receives the item's value only when the mandate wants due
                ' dates written. SetDatevOpSellableStatus fills DatevOP.DueToDate only for booking
                ' key 60.
                If _Datev.DatevSettings.MandateSettingsRow.SetDueToDate Then DueToDate = DatevOP.DueToDate
                ' For factoring type 1 with debtor export, a due date that merely equals the
                ' document date plus the SELVEVEL debtor's NettoTage is written as the default
                ' Date instead. Example: NettoTage 30 and a due date 30 days after the document
                ' date give an empty due date, while 45 days after keeps the date.
                If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 _
                    AndAlso _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport _
                    AndAlso DatevOP.DueToDate <> ReferenceDate Then
                    Dim DebtorsFilteredByKtoNr() As dtsSELVEVELSession.tabSELVEVELDebtorsRow
                    ' This expects at least one SELVEVEL debtor row for the account; indexing an
                    ' empty result raises an exception.
                    DebtorsFilteredByKtoNr = _Session.DataSet.tabSELVEVELDebtors.Select("KtoNr=" & clsUniversal.CutDebtorNo(DatevOP.DebitorNo, _Datev.DatevSettings.MandateSettingsRow.DebtorNoCutDirection).ToString)
                    ' Only a positive NettoTage is compared. Zero or a negative value leaves the
                    ' due date as it is.
                    If DebtorsFilteredByKtoNr(0).NettoTage > 0 Then
                        If DatevOP.DocDate.AddDays(DebtorsFilteredByKtoNr(0).NettoTage) = DueToDate Then
                            DueToDate = ReferenceDate
                        End If
                    End If
                End If

                ' Flags carried over from an earlier shadow entry for the same original document
                ' number and obligo. Both stay False when no shadow entry exists.
                Dim OpToShadowHasTakenBonusGutschrift As Boolean = False
                Dim OpToShadowHasBeenTakenToBelegZahlung As Boolean = False

                ' Quotes in the document number are doubled so the filter expression stays valid,
                ' for example A'1 becomes A''1.
                Using view As New DataView(_Session.DataSet.tabDFBOPsShadow, _
                    "Beleg_Nr_Original='" & DatevOP.DocNo.Replace("'", "''") & "' AND SELVEVELObligoNr=" & DatevOP.SELVEVELObligoNr.ToString, "", DataViewRowState.CurrentRows)

                    ' More than one shadow row for the same key aborts the whole run with an
                    ' exception rather than picking one of them.
                    If view.Count > 1 Then
                        Throw New ArgumentException("Zu der Beleg-Nr. " & DatevOP.DocNo & " gibt es mehrere Einträge! Die Datenbank ist inkonsistent!")
                    ElseIf view.Count = 1 Then
                        Dim CurrentRowView As DataRowView = view(0)
                        Dim CurrentOPsShadowRow As dtsSELVEVELSession.tabDFBOPsShadowRow
                        CurrentOPsShadowRow = CurrentRowView.Row
                        ' Through the two local flags, the shadow row's Reklamiert value ends up
                        ' in the new row's Reklamiert, and its Bonusgutschrift value in the new
                        ' row's Bonusgutschrift.
                        OpToShadowHasTakenBonusGutschrift = CurrentOPsShadowRow.Reklamiert
                        OpToShadowHasBeenTakenToBelegZahlung = CurrentOPsShadowRow.Bonusgutschrift
                    End If
                End Using

                ' The row is filled completely before it is added, so the table never holds a
                ' half-filled item.
                Dim DFBOPRow As dtsSELVEVELSession.tabDFBOPsRow = _Session.DataSet.tabDFBOPs.NewtabDFBOPsRow
                With DFBOPRow
                    ' The debtor number is cut with DebtorNoCutDirection, the same form
                    ' tabSELVEVELDebtors stores, so SyncDebtors can match written items to debtor
                    ' rows.
                    .DebitorenKontoNr = clsUniversal.CutDebtorNo(DatevOP.DebitorNo, _Datev.DatevSettings.MandateSettingsRow.DebtorNoCutDirection)
                    .Buchungsschluessel = DatevOP.BookingKey
                    .Reklamiert = OpToShadowHasTakenBonusGutschrift
                    ' Beleg_Nr gets the shortened form from FitDatevOpNr, while Beleg_Nr_Original
                    ' keeps the full number. The shadow lookup, OPHasBeenSold and
                    ' SyncSELVEVELSendedOPs all match on the original.
                    .Beleg_Nr = FitDatevOpNr(DatevOP.DocNo)

                    .Beleg_Nr_Original = DatevOP.DocNo
                    .Beleg_Datum = DatevOP.DocDate
                    ' ReferenzInfo is the trimmed self-billing number, followed by a space and the
                    ' date as ddMMyyyy when one was found. Example: number 123 gives "123 " plus
                    ' eight date digits. With an empty number, ReferenzInfo is left unset.
                    If DatevOP.SelfBillingNo <> "" Then
                        .ReferenzInfo = DatevOP.SelfBillingNo.Trim
                        If DatevOP.SelfBillingDate <> ReferenceDate Then .ReferenzInfo &= " " & Format(DatevOP.SelfBillingDate, "ddMMyyyy")
                    End If
                    ' An empty string when no row carried a "#GS" reserve value.
                    .Reserve = DatevOP.ReserveField

                    ' Fällig zum
                    .Faelligkeit_Datum = DueToDate
                    .Waehrung_Code = DatevOP.WKZ
                    .SELVEVELObligoNr = DatevOP.SELVEVELObligoNr
                    ' The amount is written without its sign. The direction travels in
                    ' Betrag_Vorzeichen, taken from BookingSign, and in the booking key. Example:
                    ' Sum -250.00 is written as 250.00.
                    .Betrag_Brutto = Math.Abs(DatevOP.Sum)
                    ' Limit-Überschreitung
                    .UeberLimit = False
                    ' Vorzeichen
                    .Betrag_Vorzeichen = DatevOP.BookingSign
                    .Bonusgutschrift = OpToShadowHasBeenTakenToBelegZahlung
                End With
                _Session.DataSet.tabDFBOPs.AddtabDFBOPsRow(DFBOPRow)
            End If
        Next 'DatevOP In DatevOPs
        ' Wenn alle brav geschrieben wurden, akzeptiere Änderungen
        _Session.DataSet.tabDFBOPs.AcceptChanges()

        ' Limit-Überschreitung ermitteln
        _Session.SELVEVEL.DFBOPs.SetUeberLimit()
    End Sub

    ''' <summary>
    ''' Groups the tabDatevOP rows into clsDatevOP items keyed by OPKtoNr and RGNr, then validates
    ''' each item. The inner loop compares each incoming row against the items built so far, so the
    ''' work grows with rows times items.
    ''' </summary>
    Private Function GetDatevOPs() As List(Of clsDatevOP)
        'Als erstes werden die im Datev-Konto enthaltenen OP's rekonstruiert
        Dim DatevOPs As New List(Of clsDatevOP)
        Dim DatevOPsHasBeenAdded As Boolean
        ' The table is walked in its stored order. The first row of a key creates the item with
        ' that row's date and currency, and later rows with the same key only append.
        For Each CurrentDatevOPRow As dtsSELVEVELSession.tabDatevOPRow In _Session.DataSet.tabDatevOP
            DatevOPsHasBeenAdded = False
            For Each DatevOP As clsDatevOP In DatevOPs
                ' When an item already exists to loop over, a row with a blank RGNr is logged to
                ' tabNotSellableDatevOPs as a missing document number on the first pass and counts
                ' as handled, so it joins no item.
                If CurrentDatevOPRow.RGNr.Trim.Length > 0 Then
                    ' RGNr is compared untrimmed and exactly with DocNo, so "123" and "123 " form
                    ' separate items.
                    If DatevOP.DebitorNo = CurrentDatevOPRow.OPKtoNr And DatevOP.DocNo = CurrentDatevOPRow.RGNr Then
                        ' Fremdwährung festgestellt
                        If _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies _
                            AndAlso DatevOP.WKZ <> "EUR" Then
                            Throw New ApplicationException("Beleg-Nr. " & CurrentDatevOPRow.RGNr & ", Debitor " & DatevOP.DebitorNo.ToString & " hat andere Währung als EUR (" & DatevOP.WKZ & ")")
                        End If

                        DatevOPsHasBeenAdded = True
                        Dim CurrentRowAddedToDatevOP As Boolean = False
                        ' A row whose ID is already in the item is skipped, so a source row is
                        ' never added to the same item twice.
                        For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                            If CurrentOPRow.ID = CurrentDatevOPRow.ID Then
                                ' Diese ID wurde schon hinzugefügt
                                CurrentRowAddedToDatevOP = True
                                Exit For
                            End If
                        Next
                        If CurrentRowAddedToDatevOP Then
                            ' Überspringen ! Diese ID wurde schon einmal hinzugefügt
                            Exit For
                        End If
                        DatevOP.OPRows.Add(CurrentDatevOPRow)

                        Exit For
                    End If
                Else

                    Dim NotSellableDatevOPRow As dtsSELVEVELSession.tabNotSellableDatevOPsRow = _Session.DataSet.tabNotSellableDatevOPs.NewtabNotSellableDatevOPsRow
                    NotSellableDatevOPRow.OPKtoNr = CurrentDatevOPRow.OPKtoNr
                    NotSellableDatevOPRow.RGNr = CurrentDatevOPRow.RGNr
                    NotSellableDatevOPRow.RGDate = CurrentDatevOPRow.RgDate
                    NotSellableDatevOPRow.UmsatzBasisW = CurrentDatevOPRow.UmsatzBasisW
                    NotSellableDatevOPRow.BuchText = CurrentDatevOPRow.BuchText
                    NotSellableDatevOPRow.Description = "Beleg-Nr. fehlt"

                    _Session.DataSet.tabNotSellableDatevOPs.AddtabNotSellableDatevOPsRow(NotSellableDatevOPRow)
                    DatevOPsHasBeenAdded = True
                    Exit For
                End If
            Next
            ' No existing item matched this row, so it opens a new item.
            If Not DatevOPsHasBeenAdded Then
                ' Wenn man bis hier herkommt, existiert bislang kein OP zur analysierten DatevOP-Position

                Dim DatevOPWKZ As String = CurrentDatevOPRow.EingegWaehr
                ' With IgnoreForeignCurrencies every item is labelled EUR whatever the row's
                ' entered currency. The sum step then uses UmsatzBasisW for such items.
                If _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then DatevOPWKZ = "EUR"

                Dim DatevOP As New clsDatevOP(CurrentDatevOPRow.OPKtoNr, _
                                CurrentDatevOPRow.RGNr, _
                                CurrentDatevOPRow.RgDate, _
                                DatevOPWKZ)
                DatevOP.OPRows.Add(CurrentDatevOPRow)
                DatevOPs.Add(DatevOP)
            End If
        Next
        ' For factoring type 1 the sent list is pruned first, because OPHasBeenSold, inside the
        ' checks below, reads tabDFBOPsSended.
        If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
            ' Synchronisierung der verkauften OPs
            Me.SyncSELVEVELSendedOPs(DatevOPs)
        End If

        ' Rows are sorted before the checks because the booking key is read from OPRows(0) and the
        ' due date from the first row carrying one. Sorting makes both the earliest row by RgDate,
        ' VorlaufYear, VorlaufMonth, VorlaufRunningNo and BSNr.
        For Each CurrentDatevOP As clsDatevOP In DatevOPs
            ' Sortieren der OPRows nach Rechnungsdatum, Vorlaufjahr, Vorlaufmonat und Zähler
            CurrentDatevOP.SortOPRows()
            Me.SetDatevOpSellableStatus(CurrentDatevOP)
        Next
        Return DatevOPs
    End Function

    ''' <summary>
    ''' Outcome of GetSelfBilingInfo. There are three states: Success with number and date; Success
    ''' False with ErrorText for an incomplete marker; Success False with empty ErrorText when the
    ''' text carries no marker at all.
    ''' </summary>
    Friend Structure GetSelfBilingInfoResult
        Dim Success As Boolean
        Dim ErrorText As String
        Dim SelfBillingNo As String
        Dim SelfBillingDate As Date
    End Structure

    ''' <summary>
    ''' Reads self-billing data from a booking text. The number follows "#LS" and an optional date
    ''' follows "#LSD", each running to the next "#" or the end of the text. Without "#LSD" the
    ''' invoice date is used. Example: "X #LS 123" gives number 123 and InvoiceDate.
    ''' </summary>
    Private Function GetSelfBilingInfo(ByVal BookingText As String, ByVal InvoiceDate As Date) As GetSelfBilingInfoResult
        Dim Result As GetSelfBilingInfoResult
        Result.Success = False
        Result.ErrorText = ""
        Result.SelfBillingNo = ""
        Result.SelfBillingDate = Nothing

        Dim AnalyseSelfBillingInfos As Boolean = True
        Dim ErrorsOccured As String = ""
        Dim SelfBillingNo As String = ""
        Dim SelfBillingDate As Date = Nothing
        Dim ItemizationStartIndex As Integer = -1
        Dim RevBookingKeyIndex As Integer = -1

        ' Buchungstext überprüfen (können sich Kleinbuchstaben ins Bild mogeln?)
        If BookingText.Trim.Length = 0 Then AnalyseSelfBillingInfos = False

        ' AnalyseSelfBillingInfos is reset here. It becomes True again only once the search finds
        ' a "#LS" that is not the start of "#LSD".
        If AnalyseSelfBillingInfos Then
            ' Selfbillinginfo extisitert
            AnalyseSelfBillingInfos = False
            ' The search is case-insensitive through ToUpper. The index found refers to the
            ' original text.
            RevBookingKeyIndex = BookingText.ToUpper.IndexOf("#LSD")

            ' With "#LSD" after the first character, everything after the last digit is dropped.
            ' The loop walks backwards but prepends, so the kept characters stay in their order.
            ' Example: "#LS 7 #LSD 5 xyz" becomes "#LS 7 #LSD 5". Only trailing characters go, so
            ' an index before the last digit stays valid.
            If RevBookingKeyIndex > 0 Then
                ' Storno- oder Umbuchungssatzhandling

                ' Text umdrehen
                Dim ReverseText As String = ""
                Dim FirstNumberHasBeenFound As Boolean = False
                For Index As Integer = BookingText.Length - 1 To 0 Step -1
                    Dim CurrentChar As String = BookingText.Substring(Index, 1)
                    Select Case CurrentChar
                        Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                            FirstNumberHasBeenFound = True
                    End Select
                    If FirstNumberHasBeenFound Then ReverseText = CurrentChar & ReverseText
                Next
                BookingText = ReverseText

            End If

            ' Skips a "#LS" match that is just the start of "#LSD" by moving the search start
            ' three characters at a time. Example: "#LSD" at index 10 with start 0 is found again
            ' from 0, 3, 6 and 9; from 12 on, only a later "#LS" can match.
            Dim ScanText As Boolean = True
            Dim SearchStartIndex As Integer = 0
            While ScanText
                ScanText = False
                ItemizationStartIndex = BookingText.ToUpper.IndexOf("#LS", SearchStartIndex)
                If ItemizationStartIndex >= 0 Then
                    AnalyseSelfBillingInfos = True

                    If ItemizationStartIndex = RevBookingKeyIndex Then
                        SearchStartIndex = SearchStartIndex + 3
                        ScanText = True
                    End If

                End If
            End While
            ' "#LSD" is present but the final search found no separate "#LS", so the number marker
            ' is reported as missing.
            If RevBookingKeyIndex >= 0 AndAlso ItemizationStartIndex < 0 Then
                ErrorsOccured = "Selfbillinginfo unvollständig: Kenner für Beleg-Nr. fehlt (#LS)"
            End If
        End If

        ' The number starts right after the three "#LS" characters, and the date right after the
        ' four "#LSD" characters.
        If AnalyseSelfBillingInfos Then
            ItemizationStartIndex = ItemizationStartIndex + 3
            SelfBillingNo = Me.GetSelfBillingInfoItem(BookingText, ItemizationStartIndex)
            If SelfBillingNo = "" Then
                ErrorsOccured = "Selfbillinginfo unvollständig: Beleg-Nr. fehlt"
                AnalyseSelfBillingInfos = False
            End If

            If RevBookingKeyIndex >= 0 Then
                RevBookingKeyIndex = RevBookingKeyIndex + 4
                Dim SelfBillingDateAsString As String = Me.GetSelfBillingInfoItem(BookingText, RevBookingKeyIndex)
                If SelfBillingDateAsString = "" Then
                    ErrorsOccured = "Selfbillinginfo unvollständig: Beleg-Datum fehlt"
                    AnalyseSelfBillingInfos = False
                Else
                    ' Date.TryParse uses the current culture, so the accepted date formats follow
                    ' the machine's regional settings.
                    If Date.TryParse(SelfBillingDateAsString, SelfBillingDate) = False Then
                        ErrorsOccured = "Selfbillinginfo unvollständig: Beleg-Datum ist fehlerhaft (" & SelfBillingDateAsString & ")"
                        AnalyseSelfBillingInfos = False
                    End If
                End If
            End If

            ' A default SelfBillingDate, meaning no "#LSD" date was read, falls back to the
            ' invoice date.
            If SelfBillingDate = Nothing Then SelfBillingDate = InvoiceDate
        End If

        If AnalyseSelfBillingInfos Then
            Result.Success = True
            Result.SelfBillingDate = SelfBillingDate
            Result.SelfBillingNo = SelfBillingNo
            Result.ErrorText = ""
        End If
        ' When nothing was found and no error text was set, Result keeps Success False and an
        ' empty ErrorText. SetDatevOpSellableStatus reads this as "no self-billing data" rather
        ' than as a defect.
        If Not AnalyseSelfBillingInfos And ErrorsOccured <> "" Then
            Result.Success = False
            Result.SelfBillingDate = Nothing
            Result.SelfBillingNo = ""
            Result.ErrorText = ErrorsOccured
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns the token after "#GS", found case-insensitively. Leading spaces are skipped, and the
    ''' first space after any content ends it. Example: "Text #GS  42 more" gives "42". Without
    ''' "#GS" the result is empty. Unlike GetSelfBillingInfoItem, it does not stop at "#".
    ''' </summary>
    Friend Function GetReserveField(ByVal Buchungstext As String) As String
        Dim ReserveField As String = ""

        Dim Startindex As Integer = Buchungstext.ToUpper.IndexOf("#GS")
        If Startindex <> -1 Then
            Startindex = Startindex + 3
            Dim ReserveFieldTMP As String = ""
            For CharCounter As Integer = Startindex To Buchungstext.Length - 1
                Dim CurrentChar As String = Buchungstext.Substring(CharCounter, 1)
                If CurrentChar = " " Then
                    If ReserveFieldTMP.Trim.Length > 0 Then
                        Exit For
                    Else
                        Continue For
                    End If
                End If
                ReserveFieldTMP &= CurrentChar
            Next
            ReserveField = ReserveFieldTMP.Trim
        End If
        Return ReserveField
    End Function

    ''' <summary>
    ''' Collects characters from Startindex up to, but not including, the next "#", then trims them.
    ''' A start on the last character or beyond gives an empty string. Example: "#LS 123 #X" from
    ''' index 3 gives "123".
    ''' </summary>
    Private Function GetSelfBillingInfoItem(ByVal BookingText As String, ByVal Startindex As Integer) As String
        Dim Result As String = ""

        If Startindex < BookingText.Length - 1 Then
            For CharCounter As Integer = Startindex To BookingText.Length - 1
                Dim CurrentChar As String = BookingText.Substring(CharCounter, 1)
                If CurrentChar = "#" Then Exit For
                Result &= CurrentChar
            Next
            Result = Result.Trim
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Clears CanBeDeleted on each sent row. It then deletes every tabDFBOPsSended row that has no
    ''' item with the same debtor number, document date and original document number in the current
    ''' import.
    ''' </summary>
    Private Sub SyncSELVEVELSendedOPs(ByVal DatevOps As List(Of clsDatevOP))
        ' Hinter diesem Schritt stecken verschiedene Überlegungen:
        ' a) SELVEVEL meldet, dass OPs zur SELVEVEL-Übermittlung bereitstehen
        ' b) auf Datev wird der Forderungs-Saldo in irgendeiner Form ausgeglichen
        ' c) die Änderung wird mit einer Saldenliste an SELVEVEL übermittelt.
        ' d) Die Buchungszeile wird dann nicht mehr übertragen
        ' e) Der Kunde erhält im Bescheid Nachricht
        ' f) Für die Verkaufstätigkeit dürfte bei d) ein Problem entstehen, deshalb muss der Kontenabstimmungsvorgang
        '    - auswerten, ob OPs bei SELVEVEL wieder eingestellt wurden und das entsprechend markieren
        '    - auch bei einem Bescheid genau prüfen, worum es sich eigentlich handelte
        ' Für die Sollstellung bedeutet das aber doch immer, dass die OP's mit Bezugsnummer FB weiterhin neu geschickt werden!

        ' Punkt b & c: Wenn sich keine Eintragungen mehr als "zu verkaufende" OPs 
        '              in der Datenbank befinden kann nicht sichergestellt werden, dass das Konto
        '              tatsächlich ausgebucht ist!

        ' -> Folge: Rückmeldungen, die ganz ohne Buchungszeilen einhergehen
        '           werden als Dateiname mit Rückmeldungssaldo versehen
        '           und haben als Anhang nur diesen Vorgang.


        ' Die von SELVEVEL als verkauft gemeldeten Buchungszeilen sollen nun aus der Verkaufsliste entfernt 
        ' werden, indem eine Kontoauszug mit den ausgebuchten Konten "nachmontiert" wird.
        ' --> Auf diesem Auszug finden sich jene Beträge wieder, die verkauft sind

        Dim CheckForExistingDatevOPByBelegNr = Function(e As dtsSELVEVELSession.tabDFBOPsSendedRow) _
            (From d As clsDatevOP In DatevOps Where _
                 d.DebitorNo = e.DebitorenKontoNr _
                 AndAlso e.Beleg_Datum = d.DocDate _
                 AndAlso e.Beleg_Nr_Original = d.DocNo Select d).Count = 0


        ' Each reset is committed at once, so the flag change does not remain as a pending
        ' modification.
        For Each CurrentSendedOp As dtsSELVEVELSession.tabDFBOPsSendedRow In _Session.DataSet.tabDFBOPsSended
            CurrentSendedOp.CanBeDeleted = False
            CurrentSendedOp.AcceptChanges()
        Next

        ' The matches are copied into a list first, so rows can be deleted without changing the
        ' table while it is being enumerated.
        Dim RemoveSendedOpsFromDatevList As List(Of dtsSELVEVELSession.tabDFBOPsSendedRow) = _
            (From entry In _Session.DataSet.tabDFBOPsSended Where _
                            CheckForExistingDatevOPByBelegNr(entry) Select entry).ToList
        ' a) Löschung der OP's auf Datev-Konto
        If Not RemoveSendedOpsFromDatevList Is Nothing _
            AndAlso RemoveSendedOpsFromDatevList.Count > 0 Then
            For Each RemoveableItem As dtsSELVEVELSession.tabDFBOPsSendedRow In RemoveSendedOpsFromDatevList
                RemoveableItem.Delete()
            Next
        End If
        ' Committing turns the deletions into real removals. OPHasBeenSold, which runs afterwards,
        ' no longer finds these rows.
        _Session.DataSet.tabDFBOPsSended.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order. A failing check writes the item's rows to
    ''' tabNotSellableDatevOPs through SetInvalid and sets IsValid False. Every later check is gated
    ''' by IsWrong and is skipped. HasError False marks deliberate exclusions: already sold, #AS,
    ''' exclusion lists and zero sum. HasError True marks data defects. On success the method fills
    ''' Sum, BookingKey, BookingSign, SELVEVELObligoNr, ReserveField and the self-billing fields.
    ''' Key 60 items also get DueToDate.
    ''' </summary>
    Private Sub SetDatevOpSellableStatus(ByVal DatevOP As clsDatevOP)
        ' Collects the signed row amounts. Only a non-zero total is copied to DatevOP.Sum.
        Dim OPSum As Decimal 'Wird übverflüssig und wird ins übergeordnete erhoben
        ' Never assigned, so it keeps the default Date. It acts as the "no date" value in the sold
        ' check and in the due-date step at the end.
        Dim DueToDate As Date
        ' The item's debtor number as the SELVEVEL debtors store it.
        Dim SELVEVELDebtorNo As Integer = clsUniversal.CutDebtorNo(DatevOP.DebitorNo, _Datev.DatevSettings.MandateSettingsRow.DebtorNoCutDirection)
        ' IsWrong is tested before each following check block, so a failure in one block skips the
        ' blocks after it.
        Dim IsWrong As Boolean = False
        Dim ErrorDescription As String = ""
        ' The item's obligo currency. The counter-account checks set it from the first accepted
        ' row, or to "EUR" when foreign currencies are ignored. The obligo lookup and the final
        ' currency test depend on it.
        Dim WKZ As String = ""
        ' The SELVEVELObligoNr of the matching inclusion row. A value of 0 means no inclusion
        ' match, and the obligo is then chosen by currency and date range.
        Dim UsedFibuReserve As Integer = 0

        ' Starts valid. Each failing step sets IsValid False itself, next to its SetInvalid call.
        DatevOP.IsValid = True
        ' Feststellen, ob vom Ursprungsobligo her eine Annahme bereits stattfand ?
        Dim FirstSellDate As Date
        ' For factoring type 1, an item found in tabDFBOPsSended with a non-default export date
        ' counts as sold and is excluded without HasError. The message shows that export date.
        If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
            FirstSellDate = Me.OPHasBeenSold(DatevOP)
            If FirstSellDate <> DueToDate Then
                IsWrong = True
                DatevOP.IsValid = False
                SetInvalid(DatevOP, -1, "Der OP wurde am " & Format(FirstSellDate, "dd.MM.yyyy") & " bereits verkauft.", False)
            End If
        End If

        ' Auswertung OP
        If IsWrong = False Then
            'Check, ob AS vorhanden
            If DatevOP.OPRows.Where(Function(e) e.BuchText.Contains("#AS")).Count > 0 Then
                IsWrong = True
                Me.SetInvalid(DatevOP, -1, "OP per Kenner #AS ausgeschlossen", False)
                DatevOP.IsValid = False
            End If
        End If

        Dim CurrentOPRowToDatevDebtorsRows() As dtsSELVEVELSession.tabDatevDebtorsRow
        ' With debtor export, each row's OPKtoNr is looked up in tabDatevDebtors. A single master
        ' row whose field evaluation says Exclude rejects the item. A missing master row is not an
        ' error here, and more than one master row aborts the run.
        If Not IsWrong AndAlso _Session.Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then

            If _Session.Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then
                ' Prüfung: Sind sämtliche OP-Nummern im Ausschluss ?
                For Each CurrentOPRowToCheck As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                    CurrentOPRowToDatevDebtorsRows = _
                        _Session.DataSet.tabDatevDebtors.Select("KtoNr=" & CurrentOPRowToCheck.OPKtoNr.ToString)
                    If Not CurrentOPRowToDatevDebtorsRows Is Nothing _
                        AndAlso CurrentOPRowToDatevDebtorsRows.Length = 1 Then
                        ' Entweder Debitor ist ausgeschlossen oder entsprechende Datevfelder anpassen -> Ausschluss
                        Dim DebtorsFieldsEvaluation As clsDatevDebtors.EvaluateDebtorFieldsResult _
                        = _Datev.DatevDebtors.EvaluateDebtorFields(CurrentOPRowToDatevDebtorsRows(0))

                        If DebtorsFieldsEvaluation.UseMode = clsDatevDebtors.DatevFieldUseMode.Exclude Then
                            IsWrong = True
                            ErrorDescription = DebtorsFieldsEvaluation.Remarks
                            Me.SetInvalid(DatevOP, -1, ErrorDescription, False)
                            DatevOP.IsValid = False
                        End If
                    End If
                    If Not CurrentOPRowToDatevDebtorsRows Is Nothing AndAlso CurrentOPRowToDatevDebtorsRows.Length > 1 Then
                        Throw New ApplicationException("Mehrfach vorkommende Stammdaten für Debitor " & CurrentOPRowToCheck.OPKtoNr.ToString)
                    End If
                Next
            End If
        End If

        'Check Konteneinschluss
        If Not IsWrong Then
            ' A non-empty inclusion list makes inclusion mandatory. The item passes when any row's
            ' OPKtoNr or GegenKto equals an IncludedAccountNo, and the first such inclusion row
            ' fixes UsedFibuReserve. Example: a row against counter-account 8400, listed under
            ' obligo 3, gives UsedFibuReserve 3. An empty list skips the check and leaves 0.
            If _Session.DataSet.tabIncludedAccounts.Count > 0 Then
                ' Annahme: Alle sind ausgeschlossen
                IsWrong = True
                For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                    For Each CurrentIncludedAccountsRow As dtsSELVEVELSession.tabIncludedAccountsRow In _Session.DataSet.tabIncludedAccounts
                        If CurrentOPRow.OPKtoNr = CurrentIncludedAccountsRow.IncludedAccountNo Then
                            ' OP-Konto-Nr. ist in Einschlussliste
                            IsWrong = False
                        End If
                        If CurrentOPRow.GegenKto = CurrentIncludedAccountsRow.IncludedAccountNo Then
                            ' Gegen-Konto-Nr. ist in Einschlussliste
                            IsWrong = False
                        End If

                        If Not IsWrong Then
                            UsedFibuReserve = CurrentIncludedAccountsRow.SELVEVELObligoNr
                            Exit For
                        End If
                    Next
                    If IsWrong = False Then Exit For
                Next
                If IsWrong Then
                    ' Wenn schon ein OP auf/nicht im Konteneinschluss gefunden wurde braucht es
                    ' das ganze Gelump nicht extra auszuwerten
                    ErrorDescription = "Konten sind nicht in der Konteneinschlussliste"
                    Me.SetInvalid(DatevOP, -1, ErrorDescription, False)
                    DatevOP.IsValid = False
                End If
            End If
        End If

        If Not IsWrong Then
            'Check Knockouts
            For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                For Each CurrentKnockOutsRow As dtsSELVEVELSession.tabKnockAccountsRow In _Session.DataSet.tabKnockAccounts
                    If CurrentOPRow.OPKtoNr = CurrentKnockOutsRow.KnockAccountNo Then
                        IsWrong = True
                        Dim DatevOPRowID As Integer = CurrentOPRow.ID
                        ErrorDescription = "Die OP-Konto-Nr. " & CurrentKnockOutsRow.KnockAccountNo.ToString & " ist von der Übertragung ausgeschlossen."
                        Exit For
                    ElseIf CurrentOPRow.GegenKto = CurrentKnockOutsRow.KnockAccountNo Then
                        IsWrong = True
                        Dim DatevOPRowID As Integer = CurrentOPRow.ID
                        ErrorDescription = "Die Gegenkonto-Nr. " & CurrentKnockOutsRow.KnockAccountNo.ToString & " ist von der Übertragung ausgeschlossen."
                        Exit For
                    End If
                Next
                If IsWrong Then Exit For
            Next
            If IsWrong Then
                ' Konto wird ausgeschlossen
                Me.SetInvalid(DatevOP, -1, ErrorDescription, False)
                DatevOP.IsValid = False
            End If
        End If

        'Checken: Sind alle Reserve-Felder gleich ?
        If Not IsWrong Then
            ' Rows without "#GS" are ignored, and all non-empty reserve values must match.
            ' Example: "#GS 5", a row without marker, and "#GS 5" give ReserveField 5. "#GS 5"
            ' together with "#GS 6" rejects the item with HasError.
            Dim LastReserveField As String = ""
            Dim TheFirstReserveFieldGotScanned As Boolean = True
            For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                Dim ReserveField As String = Me.GetReserveField(CurrentOPRow.BuchText)
                If ReserveField <> "" Then
                    If TheFirstReserveFieldGotScanned Then
                        TheFirstReserveFieldGotScanned = False
                        LastReserveField = ReserveField
                    Else
                        If LastReserveField <> ReserveField Then
                            IsWrong = True
                            ErrorDescription = "Der OP enthält unterschiedliche Reservefeld-Nummern"
                            Exit For
                        End If
                    End If
                End If
            Next
            If Not IsWrong Then
                ' An item without any "#GS" ends with an empty ReserveField.
                DatevOP.ReserveField = LastReserveField
            End If
            If IsWrong Then
                Me.SetInvalid(DatevOP, -1, ErrorDescription, True)
                DatevOP.IsValid = False
            End If

        End If

        If Not IsWrong Then ' Self-billing-infos 
            'Checken: Buchungssätze enthalten SELF-BILLING-Informationen ?

            Dim SelfBillingNo As String = ""
            Dim SelfBillingDate As Date = Nothing
            Dim TheFirstSelfBillingNoGotScanned As Boolean = True
            Dim SelfBillingInfoExists As Boolean = False
            ' Rows without a self-billing marker are skipped. A row with an incomplete marker
            ' rejects the item with its own error text. All rows that do carry data must agree on
            ' both number and date.
            For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                Dim SelfBillingInfos As GetSelfBilingInfoResult = _
                    Me.GetSelfBilingInfo(CurrentOPRow.BuchText, CurrentOPRow.RgDate)
                If Not SelfBillingInfos.Success And SelfBillingInfos.ErrorText <> "" Then
                    IsWrong = True
                    ErrorDescription = SelfBillingInfos.ErrorText
                    Exit For
                End If
                If SelfBillingInfos.Success Then
                    If TheFirstSelfBillingNoGotScanned Then
                        SelfBillingNo = SelfBillingInfos.SelfBillingNo
                        SelfBillingDate = SelfBillingInfos.SelfBillingDate
                        TheFirstSelfBillingNoGotScanned = False
                        SelfBillingInfoExists = True
                    Else
                        If SelfBillingNo <> SelfBillingInfos.SelfBillingNo Then
                            IsWrong = True
                            ErrorDescription = "Der OP enthält unterschiedliche Self-Billing-Nummern"
                            Exit For
                        Else
                            If SelfBillingDate <> SelfBillingInfos.SelfBillingDate Then
                                IsWrong = True
                                ErrorDescription = "Der OP enthält unterschiedliche Self-Datum"
                                Exit For
                            End If
                        End If

                    End If
                End If
            Next
            ' The self-billing fields are set only when at least one row carried data. Otherwise
            ' the constructor's empty number and default date remain, and TransformOPs writes no
            ' reference.
            If Not IsWrong And SelfBillingInfoExists Then
                DatevOP.SelfBillingNo = SelfBillingNo
                DatevOP.SelfBillingDate = SelfBillingDate
            End If
            If IsWrong Then
                ' Konto wird ausgeschlossen
                Me.SetInvalid(DatevOP, -1, ErrorDescription, True)
                DatevOP.IsValid = False
            End If
        End If
        ' Überprüfung der hinter dem OP befindlichen Datensätze
        If Not IsWrong AndAlso _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then

            'Checken: Gibt es zur Kontonummer einen EXP-Eintrag im SELVEVEL-Debitoren-Ausschnitt
            For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                ' Each row is checked in this order. A debtor already listed as not sellable
                ' fails. A SELVEVEL debtor never exported, whose LastExportDate is still the
                ' default Date, fails. Datev master data is required only when no SELVEVEL debtor
                ' exists.
                Dim SELVEVELDebtorHasBeenInvalidated As Boolean = False

                ' Eine vorhandene Markierung im Debitor zeigt, dass bereits ein Fehler vorliegt.
                Using view As New DataView(_Session.DataSet.tabNotSellableDatevDebtors, "KtoNr=" & CurrentOPRow.OPKtoNr.ToString, "", DataViewRowState.CurrentRows)
                    ' Any row for the account in tabNotSellableDatevDebtors, with or without
                    ' HasError, fails the check. TransformDebtors writes these rows, including
                    ' those for deliberately excluded debtors.
                    If Not view Is Nothing AndAlso view.Count > 0 Then
                        SELVEVELDebtorHasBeenInvalidated = True
                        IsWrong = True
                        Dim DatevOPRowID As Integer = CurrentOPRow.ID
                        ErrorDescription = "Stammdaten für Debitoren-Nr. " & CurrentOPRow.OPKtoNr.ToString & " sind fehlerhaft."
                    End If
                End Using

                If Not IsWrong Then
                    ' tabSELVEVELDebtors holds cut numbers, so OPKtoNr is cut for this lookup. The
                    ' not-sellable and Datev lookups use it uncut.
                    Using view As New DataView(_Session.DataSet.tabSELVEVELDebtors, "KtoNr=" & clsUniversal.CutDebtorNo(CurrentOPRow.OPKtoNr, _Datev.DatevSettings.MandateSettingsRow.DebtorNoCutDirection).ToString, "", DataViewRowState.CurrentRows)
                        If Not view Is Nothing AndAlso view.Count > 0 Then
                            Dim CurrentSELVEVELDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = view(0).Row
                            ' A SELVEVEL debtor counts as master data being present, so the Datev
                            ' lookup below is skipped.
                            SELVEVELDebtorHasBeenInvalidated = True
                            If CurrentSELVEVELDebtor.LastExportDate = Nothing Then
                                IsWrong = True
                                Dim DatevOPRowID As Integer = CurrentOPRow.ID
                                ErrorDescription = "Für die Debitoren-Nr. " & CurrentOPRow.OPKtoNr.ToString & " wurden die Stammdaten noch nicht an SELVEVEL übermittelt."
                            End If
                        End If
                    End Using
                End If

                ' The Datev master-data lookup runs only when no SELVEVEL debtor row was found for
                ' the account.
                If Not IsWrong And Not SELVEVELDebtorHasBeenInvalidated Then
                    Using view As New DataView(_Session.DataSet.tabDatevDebtors, "KtoNr=" & CurrentOPRow.OPKtoNr.ToString, "", DataViewRowState.CurrentRows)
                        If view Is Nothing OrElse view.Count = 0 Then
                            IsWrong = True
                            Dim DatevOPRowID As Integer = CurrentOPRow.ID
                            ErrorDescription = "Für die Debitoren-Nr. " & CurrentOPRow.OPKtoNr.ToString & " sind keine Stammdaten vorhanden."
                        End If
                    End Using
                End If

                If IsWrong Then
                    Exit For
                End If

            Next
            If IsWrong Then
                ' Konto wird ausgeschlossen
                Me.SetInvalid(DatevOP, -1, ErrorDescription, True)
                DatevOP.IsValid = False
            End If
        End If

        'Checken: Haben alle Buchungen ein Erlöskonto ?
        If Not IsWrong Then

            ' Under factoring type 1, every row's GegenKto must be a revenue account. OpHasError
            ' turns True when a match is found, so a row left False stops the loop and rejects the
            ' item. WKZ is taken once, from the first matching row, or set to "EUR" when foreign
            ' currencies are ignored.
            If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
                For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                    ' Annahme: Sachkonto benötigt kein Obligo !
                    Dim OpHasError As Boolean = False

                    For Each CurrentRevAccountRow As dtsSELVEVELSession.tabRevenueAccountsRow In _Session.DataSet.tabRevenueAccounts

                        If CurrentOPRow.GegenKto = CurrentRevAccountRow.RevAccountNo Then
                            ' Sachkonto gefunden

                            If WKZ = "" Then
                                If Not _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then
                                    WKZ = CurrentOPRow.EingegWaehr
                                End If
                                ' bei Ignorierung von Fremdwährungen wird immer EUR verwendet
                                If _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then WKZ = "EUR"
                            End If

                            OpHasError = True

                        End If
                    Next

                    If Not OpHasError Then
                        ' oh -> kein Sachkonto gefunden
                        IsWrong = True
                        Exit For
                    End If

                Next

                If IsWrong Then
                    ' Konto wird auf nicht verkaufbar gesetzt.
                    Me.SetInvalid(DatevOP, -1, "OP hat Buchungen ohne Erlöskonto.", True)
                    DatevOP.IsValid = False
                End If
            End If
        End If

        ' Prüfung der Gegenkonten (Bank, Kassa, ...)
        If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 0 _
            AndAlso Not IsWrong Then
            For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                IsWrong = True
                For Each CurrentRevAccountRow As dtsSELVEVELSession.tabRevenueAccountsRow In _Session.DataSet.tabRevenueAccounts
                    If CurrentOPRow.GegenKto = CurrentRevAccountRow.RevAccountNo Then
                        ' Sachkonto gefunden
                        If WKZ = "" Then
                            If Not _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then
                                WKZ = CurrentOPRow.EingegWaehr
                            End If
                            ' Bei Ignorierung von Fremdwährungen wird immer EUR angenommen
                            If _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then WKZ = "EUR"
                        End If
                        IsWrong = False
                        Exit For
                    End If
                Next
                If IsWrong Then
                    For Each CurrentBankAccount As dtsSELVEVELSession.tabBankAccountsRow In _Session.DataSet.tabBankAccounts
                        If CurrentOPRow.GegenKto = CurrentBankAccount.BankAccountNo Then
                            IsWrong = False
                            Exit For
                        End If
                    Next
                End If
                If IsWrong Then
                    For Each CurrentCashAccount As dtsSELVEVELSession.tabCashAccountsRow In _Session.DataSet.tabCashAccounts
                        If CurrentOPRow.GegenKto = CurrentCashAccount.CashAccountNo Then
                            IsWrong = False
                            Exit For
                        End If
                    Next
                End If
                If IsWrong AndAlso _Datev.DatevSettings.MandateSettingsRow.ScontoAccount > 0 _
                    AndAlso CurrentOPRow.GegenKto = _Datev.DatevSettings.MandateSettingsRow.ScontoAccount Then
                    ' Skonto-Konto nur bei Kooperativ
                    IsWrong = False
                End If
                If Not IsWrong AndAlso WKZ = "" Then
                    ' Gegenkonto wurde gefunden, WKZ ist noch nicht gesetzt
                    If Not _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then
                        WKZ = CurrentOPRow.EingegWaehr
                    End If
                    ' Bei Ignorierung von Fremdwährungen wird immer EUR angenommen 
                    If _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then WKZ = "EUR"
                End If
                ' The first row with an unknown counter-account ends the loop, and its account
                ' number goes into the message.
                If IsWrong Then
                    ' Gegenkonto wurde nicht gefunden
                    ErrorDescription = "Gegenkonto " & CurrentOPRow.GegenKto.ToString & " ist unbekannt. Geschäftsvorfall kann nicht ermittelt werden."
                    Exit For
                End If

            Next
            If IsWrong Then
                ' Konto wird auf nicht verkaufbar gesetzt.
                Me.SetInvalid(DatevOP, -1, ErrorDescription, True)
                DatevOP.IsValid = False
            End If
        End If

        ' OP-Summenberechnung
        If Not IsWrong Then
            ' Amounts: with foreign currencies honoured, an EUR item adds UmsatzBasisW and a
            ' foreign one adds EingegUmsatz; with them ignored, UmsatzBasisW is used. Rows with
            ' SollHaben "H" are negated. Example: S 100.00 and H 40.00 give Sum 60.00. S 100.00
            ' and H 100.00 give 0, which excludes the item without HasError.
            OPSum = 0
            For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                ' Summabilität checken
                Dim CurrentOPRowBetrag As Decimal = 0
                If Not _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then
                    ' Summanden umwandeln, wenn Obligo-Währung EUR und die einzelne
                    ' Buchungszeile aber ein Fremdwährungsbetrag enthält
                    If DatevOP.WKZ = "EUR" Then CurrentOPRowBetrag = CurrentOPRow.UmsatzBasisW

                    ' Summanden umwandeln, wenn Obligo-Währung Fremdwährung ist
                    If DatevOP.WKZ <> "EUR" Then CurrentOPRowBetrag = CurrentOPRow.EingegUmsatz
                Else
                    ' Fremde Betrinnis egal, da nur EUR-OPs in die DB geschrieben werden
                    CurrentOPRowBetrag = CurrentOPRow.UmsatzBasisW
                End If
                If CurrentOPRow.SollHaben = "H" Then CurrentOPRowBetrag = CurrentOPRowBetrag * -1
                OPSum = OPSum + CurrentOPRowBetrag
            Next
            If OPSum = 0 Then
                IsWrong = True
                Me.SetInvalid(DatevOP, -1, "Summe des OP = 0", False)
                DatevOP.IsValid = False
            Else
                DatevOP.Sum = OPSum
            End If
        End If

        ' Ermittlung der Belegnummer (Rechnungsnummer)
        Dim DocNo As String = ""
        If Not IsWrong Then
            ' Only an RGNr that is empty or exactly "0" fails, so a value such as "00" passes.
            For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                If CurrentOPRow.RGNr.Length = 0 _
                    Or CurrentOPRow.RGNr = "0" Then
                    ErrorDescription = "Rechnungs-Nr. leer oder 0!"
                    IsWrong = True
                    Exit For
                End If
            Next
            If Not IsWrong Then
                If DocNo.Length > 0 Then
                    ' Für diesen OP wurde eine Rechnungsnummer gefunden
                    DatevOP.DocNo = DocNo
                End If
            End If
            If IsWrong Then
                ' Konto wird ausgeschlossen
                Me.SetInvalid(DatevOP, -1, ErrorDescription, True)
                DatevOP.IsValid = False
            End If
        End If

        ' Keeps its freshly constructed state when the factoring type is neither 0 nor 1, because
        ' neither rule set runs then.
        Dim SELVEVELBookingKey As New SELVEVEL.GetSELVEVELBookingKeyResult

        ' Ermittlung Buchungskennzeichen
        If Not IsWrong Then
            ' The booking key comes from the first sorted row under the rules of the mandate's
            ' factoring type.
            Select Case _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID
                Case 0 ' Coop
                    SELVEVELBookingKey = Me.GetBookingKey_CooperativeFactoring(DatevOP)
                Case 1 ' Comfort
                    SELVEVELBookingKey = Me.GetBookingKey_ComfortFactoring(DatevOP)
            End Select
            ' A key of 0 means the rule set found no known counter-account. Its error text is
            ' logged with HasError.
            If SELVEVELBookingKey.BookingKey = 0 Then
                IsWrong = True
                DatevOP.IsValid = False
                Me.SetInvalid(DatevOP, -1, SELVEVELBookingKey.Errortext, True)
            End If

            ' For type 0 the key and the sign of the sum must agree. Key 60 needs a Sum of 0 or
            ' more, and key 65 a Sum of 0 or less; keys 10 and 20 are not tested. Example: key 60
            ' with Sum -15.00 is rejected as an overpaid invoice.
            If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 0 _
            AndAlso Not IsWrong Then
                ' Wird bei Comfort erst bestimmt
                Select Case SELVEVELBookingKey.BookingKey
                    Case 60
                        If DatevOP.Sum >= 0 Then
                        Else
                            IsWrong = True
                            DatevOP.IsValid = False
                            Me.SetInvalid(DatevOP, -1, "Die Rechnung wurde überbezahlt.", True)
                        End If
                    Case 65
                        If DatevOP.Sum <= 0 Then
                        Else
                            IsWrong = True
                            DatevOP.IsValid = False
                            Me.SetInvalid(DatevOP, -1, "Die Gutschrift  wurde überbezahlt.", True)
                        End If
                End Select
            End If
        End If

        If Not IsWrong Then
            ' Both setters validate: BookingKey accepts only 60, 65, 10 and 20, and BookingSign
            ' only "+" or "-". An unexpected result therefore throws instead of being stored.
            DatevOP.BookingKey = SELVEVELBookingKey.BookingKey
            DatevOP.BookingSign = SELVEVELBookingKey.Sign
        End If

        '=== Ausbuchung checken ===
        If Not IsWrong AndAlso WKZ = "" Then
            IsWrong = True
            DatevOP.IsValid = False
            Me.SetInvalid(DatevOP, -1, "Die Obligo-Währung des OP´s konnte nicht ermittelt werden!", True)
        End If

        '=== Sonderauswertung: Wenn Konteneinschluss, Obligo = Fixwert ===
        If Not IsWrong Then
            ' An inclusion match fixes the obligo, which is then only checked for currency. With
            ' foreign currencies ignored the obligo must be EUR; otherwise it must equal
            ' CurrencyCode, which throws if the rows mix entered currencies. The obligo is
            ' expected to exist in tabSELVEVELObligos.
            If UsedFibuReserve <> 0 Then
                ' Wenn es einen Konteneinschluss gab, gilt das eingeschlossene Konto als Fixum
                ' Es wird überprüft, ob das Obligo plausibel ist bzw. ob nicht ein Währungskonflikt besteht

                Dim CurrentSELVEVELObligosRow As dtsSELVEVELSession.tabSELVEVELObligosRow = _
                    _Session.DataSet.tabSELVEVELObligos.FindBySELVEVELObligoNr(UsedFibuReserve)
                Dim HasForeignCurrencyIssue As Boolean = False
                If _Datev.DatevSettings.MandateSettingsRow.IgnoreForeignCurrencies Then
                    If CurrentSELVEVELObligosRow.CurrencyCode <> "EUR" Then
                        HasForeignCurrencyIssue = True
                    End If
                Else
                    If CurrentSELVEVELObligosRow.CurrencyCode <> DatevOP.CurrencyCode Then
                        HasForeignCurrencyIssue = True
                    End If
                End If
                If HasForeignCurrencyIssue Then
                    IsWrong = True
                    DatevOP.IsValid = False
                    Me.SetInvalid(DatevOP, -1, "Das im Konteneinschluss zugewiesene Obligo hat eine andere Währung als der offene Posten.", True)
                End If

                ' The number is stored even when the currency test failed. The item is already
                ' marked invalid in that case.
                DatevOP.SELVEVELObligoNr = UsedFibuReserve
            End If
        End If

        If Not IsWrong Then
            ' Without an inclusion match, the candidates are obligos whose trimmed CurrencyCode
            ' equals WKZ, ignoring case, and whose OPFrom to OPTo range, both ends inclusive,
            ' holds the document date. No candidate rejects the item, and exactly one is taken.
            If UsedFibuReserve = 0 Then
                Dim CurrentSELVEVELObligosRows As List(Of dtsSELVEVELSession.tabSELVEVELObligosRow) = _
                    (From entry In _Session.DataSet.tabSELVEVELObligos Where _
                                    entry.CurrencyCode.ToLower.Trim = WKZ.ToLower _
                                    AndAlso (DatevOP.DocDate >= entry.OPFrom _
                                    And DatevOP.DocDate <= entry.OPTo) _
                                 Select entry).ToList

                If CurrentSELVEVELObligosRows Is Nothing OrElse _
                    CurrentSELVEVELObligosRows.Count = 0 Then
                    IsWrong = True
                    DatevOP.IsValid = False
                    Me.SetInvalid(DatevOP, -1, "Für die Währung " & WKZ & " fehlt ein gültiges Obligo.", True)
                End If

                If Not CurrentSELVEVELObligosRows Is Nothing AndAlso CurrentSELVEVELObligosRows.Count = 1 Then
                    DatevOP.SELVEVELObligoNr = CurrentSELVEVELObligosRows(0).SELVEVELObligoNr
                End If
                ' Several candidates are resolved only with debtor export. The item's debtor must
                ' have exactly one SELVEVEL row with a non-zero obligo, and that obligo must be
                ' among the candidates. Example: candidates 3 and 4 with a debtor row on obligo 4
                ' give obligo 4. A debtor row on obligo 5 leaves the item rejected.
                If Not CurrentSELVEVELObligosRows Is Nothing AndAlso CurrentSELVEVELObligosRows.Count > 1 Then
                    IsWrong = True
                    If _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then
                        Dim CurrentSELVEVELDebtorsRows As List(Of dtsSELVEVELSession.tabSELVEVELDebtorsRow) = _
                           (From entry In _Session.DataSet.tabSELVEVELDebtors Where _
                                           entry.KtoNr = SELVEVELDebtorNo _
                                        AndAlso entry.SELVEVELObligoNr <> 0 _
                                                        Select entry).ToList

                        If Not CurrentSELVEVELDebtorsRows Is Nothing AndAlso CurrentSELVEVELDebtorsRows.Count = 1 Then
                            Dim CurrentSELVEVELDebtorsRow As dtsSELVEVELSession.tabSELVEVELDebtorsRow = CurrentSELVEVELDebtorsRows(0)

                            Dim CurrentSELVEVELObligosRowsForDebtors As List(Of dtsSELVEVELSession.tabSELVEVELObligosRow) = _
                                (From entry In CurrentSELVEVELObligosRows Where _
                                            entry.SELVEVELObligoNr = CurrentSELVEVELDebtorsRow.SELVEVELObligoNr _
                                         Select entry).ToList

                            If Not CurrentSELVEVELObligosRowsForDebtors Is Nothing AndAlso CurrentSELVEVELObligosRowsForDebtors.Count = 1 Then
                                DatevOP.SELVEVELObligoNr = CurrentSELVEVELObligosRowsForDebtors(0).SELVEVELObligoNr
                                IsWrong = False
                            End If
                        End If
                    End If
                    If IsWrong Then
                        DatevOP.IsValid = False
                        Me.SetInvalid(DatevOP, -1, "Für den OP konnte kein Obligo ermittelt werden (mehrere Obligos vorhanden!)", True)
                    End If
                End If
            End If
        End If

        ' Check: Sind für einen Obligo alle Debitoren (LastExportDate <> '')
        If Not IsWrong AndAlso _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then
            ' At least one SELVEVEL debtor must carry the chosen obligo, and the OP's own debtor
            ' row among them must already have been exported.
            Using view As New DataView(_Session.DataSet.tabSELVEVELDebtors, "SELVEVELObligoNr=" & DatevOP.SELVEVELObligoNr.ToString, "", DataViewRowState.CurrentRows)
                If view.Count = 0 Then
                    IsWrong = True
                    DatevOP.IsValid = False
                    Me.SetInvalid(DatevOP, -1, "Debitor mit Obligo für Obligo-Nr." & DatevOP.SELVEVELObligoNr.ToString & " fehlt.", True)
                ElseIf view.Cast(Of DataRowView).Select(Function(v) CType(v.Row, dtsSELVEVELSession.tabSELVEVELDebtorsRow)).Any(Function(row) row.KtoNr = SELVEVELDebtorNo AndAlso row.LastExportDate = Nothing) Then
                    IsWrong = True
                    DatevOP.IsValid = False
                    Me.SetInvalid(DatevOP, -1, "Für die Debitoren-Nr. " & DatevOP.DebitorNo.ToString & " (Obligo " & DatevOP.SELVEVELObligoNr.ToString & ") wurden die Stammdaten noch nicht an SELVEVEL übermittelt.", True)
                End If
            End Using
        End If

        'Setzen des DueToDate
        If Not IsWrong AndAlso _
            DatevOP.BookingKey = 60 Then
            ' Only booking key 60 items get a due date. It starts as the default Date and takes
            ' the Faelligkeit of the first sorted row whose value differs from the default.
            DatevOP.DueToDate = DueToDate
            For Each CurrentOPRowItem As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows
                If CurrentOPRowItem.Faelligkeit <> DueToDate Then
                    Try
                        DatevOP.DueToDate = CurrentOPRowItem.Faelligkeit
                        Exit For
                    Catch ex As Exception
                        ' Ignorieren (ist beim TS-Import der Fall)
                    End Try
                End If
            Next

            ' A due date before the document date rejects the item. The default due date is exempt
            ' from this test.
            If DatevOP.DueToDate <> DueToDate _
                AndAlso DatevOP.DueToDate < DatevOP.DocDate Then
                IsWrong = True
                DatevOP.IsValid = False
                Me.SetInvalid(DatevOP, -1, "Fälligkeitsdatum liegt vor dem Rechnungsdatum!", True)
            End If

            ' Factoring type 0 requires a due date, so an item whose rows carry none is rejected.
            If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 0 _
                AndAlso DatevOP.DueToDate = DueToDate Then
                IsWrong = True
                DatevOP.IsValid = False
                Me.SetInvalid(DatevOP, -1, "Fälligkeitsdatum fehlt!", True)
            End If

            ' For type 1, a due date equal to the document date plus the debtor's DebFaelligTage
            ' is dropped back to the default, and the computed date must then lie more than one
            ' day after the document date. Example: 14 days gives an empty due date and NettoTage
            ' 14, which passes; 1 day gives NettoTage 1 and a rejection. A due date that does not
            ' match is kept without this length test.
            If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 _
                AndAlso DatevOP.DueToDate <> DueToDate Then
                ' Check: Fälligkeitstage Datev = netto ?
                '        Exportiertes Datum = Belegdatum + Netto-Tage => DueToDate = Nothing
                Dim DueToDateToCheck As Date = DatevOP.DueToDate
                Dim DatevDebtorsFilteredByKtoNr() As dtsSELVEVELSession.tabDatevDebtorsRow

                ' tabDatevDebtors is queried with the uncut number here as elsewhere in this
                ' class, while tabSELVEVELDebtors is queried with cut numbers.
                DatevDebtorsFilteredByKtoNr = _Session.DataSet.tabDatevDebtors.Select("KtoNr=" & DatevOP.DebitorNo.ToString)
                If Not DatevDebtorsFilteredByKtoNr Is Nothing AndAlso DatevDebtorsFilteredByKtoNr.Length > 0 AndAlso DatevDebtorsFilteredByKtoNr(0).DebFaelligTage > 0 Then
                    Dim RechnungsDatumPlusDebFaelligTage As Date = DatevOP.DocDate.AddDays(DatevDebtorsFilteredByKtoNr(0).DebFaelligTage)
                    If DatevOP.DueToDate = RechnungsDatumPlusDebFaelligTage Then
                        ' DueToDate entfällt, geprüft wird der berechnete Termin
                        DatevOP.DueToDate = DueToDate
                        DueToDateToCheck = RechnungsDatumPlusDebFaelligTage
                    End If
                End If
                Dim NettoTage As Long = DateDiff(DateInterval.Day, DatevOP.DocDate, DueToDateToCheck)
                If NettoTage <= 1 AndAlso DatevOP.DueToDate = DueToDate Then
                    ' Kugel, da zu wenig Fälligkeitstage
                    IsWrong = True
                    DatevOP.IsValid = False
                    Me.SetInvalid(DatevOP, -1, "Nettofälligkeit zu kurz (" & NettoTage.ToString & ")!", True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Logs every row of the item to tabNotSellableDatevOPs, copying each column by name except ID,
    ''' Description and HasError. Description goes only to the row whose ID equals InValidRowID, or
    ''' to every row when it is -1, which is what each call in this class passes.
    ''' </summary>
    Friend Sub SetInvalid(ByVal DatevOP As clsDatevOP, ByVal InValidRowID As Integer, ByVal InvalidDescription As String, ByVal HasError As Boolean)
        Dim NotSellableDatevOPRow As dtsSELVEVELSession.tabNotSellableDatevOPsRow

        For Each CurrentDatevOPRow As dtsSELVEVELSession.tabDatevOPRow In DatevOP.OPRows

            NotSellableDatevOPRow = _Session.DataSet.tabNotSellableDatevOPs.NewtabNotSellableDatevOPsRow

            ' Copying by name means every other column of tabNotSellableDatevOPs must also exist
            ' in tabDatevOP. A missing one makes the row indexer throw.
            For Each currentColumns As DataColumn In _Session.DataSet.tabNotSellableDatevOPs.Columns
                Select Case currentColumns.ColumnName
                    Case "ID"
                    Case "Description"
                        If CurrentDatevOPRow.ID = InValidRowID Or InValidRowID = -1 Then
                            NotSellableDatevOPRow.Description = InvalidDescription
                        End If
                    Case "HasError"
                        NotSellableDatevOPRow.HasError = HasError
                    Case Else
                        NotSellableDatevOPRow.Item(currentColumns.ColumnName) = CurrentDatevOPRow.Item(currentColumns.ColumnName)
                End Select
            Next
            _Session.DataSet.tabNotSellableDatevOPs.AddtabNotSellableDatevOPsRow(NotSellableDatevOPRow)
            ' Each logged row is committed at once, so it is not left as a pending addition.
            NotSellableDatevOPRow.AcceptChanges()
        Next
    End Sub

    ''' <summary>
    ''' Derives the booking key from the first sorted row only, and its SollHaben side is flipped
    ''' when UmsatzBasisW is negative. A revenue counter-account gives 60 for S and 65 for H.
    ''' Otherwise a bank, cash or non-zero ScontoAccount counter-account gives 10 for H and 20 for
    ''' S. The sign stays "+". Example: a first row S with -100.00 against a bank account flips to H
    ''' and yields 10.
    ''' </summary>
    Private Function GetBookingKey_CooperativeFactoring(ByVal DatevOP As clsDatevOP) As SELVEVEL.GetSELVEVELBookingKeyResult
        Dim Result As New SELVEVEL.GetSELVEVELBookingKeyResult
        Result.BookingKey = 0
        Result.Sign = "+"
        Result.Errortext = ""

        Dim BookingKey As Integer = 0
        Dim Errortext As String = ""

        ' An item without rows returns key 0 with an empty error text.
        If Not DatevOP.OPRows Is Nothing And DatevOP.OPRows.Count > 0 Then

            ' Numerischer OP -> Konto Soll?
            Dim GlobalSuccess As Boolean = True
            Dim TypeOfCredit As String = DatevOP.OPRows(0).SollHaben

            If DatevOP.OPRows(0).UmsatzBasisW < 0 Then
                If TypeOfCredit = "H" Then
                    TypeOfCredit = "S"
                Else
                    TypeOfCredit = "H"
                End If
            End If

            Dim GegenKtoHasBeenFound As Boolean = False
            For Each CurrentRevAccountRow As dtsSELVEVELSession.tabRevenueAccountsRow In _Session.DataSet.tabRevenueAccounts
                If DatevOP.OPRows(0).GegenKto = CurrentRevAccountRow.RevAccountNo Then
                    GegenKtoHasBeenFound = True
                    Exit For
                End If
            Next

            If Not GegenKtoHasBeenFound Then
                GlobalSuccess = False
            End If

            ' RETOUREN AUSWERTEN 

            If GlobalSuccess = True Then
                If TypeOfCredit = "S" Then BookingKey = 60
                If TypeOfCredit = "H" Then BookingKey = 65
            End If

            ' ZAHLUNGEN AUSWERTEN

            If BookingKey = 0 Then
                GlobalSuccess = True
                GegenKtoHasBeenFound = False
                For Each CurrentBankAccount As dtsSELVEVELSession.tabBankAccountsRow In _Session.DataSet.tabBankAccounts
                    If DatevOP.OPRows(0).GegenKto = CurrentBankAccount.BankAccountNo Then
                        GegenKtoHasBeenFound = True
                        Exit For
                    End If
                Next
                If Not GegenKtoHasBeenFound Then
                    For Each CurrentCashAccount As dtsSELVEVELSession.tabCashAccountsRow In _Session.DataSet.tabCashAccounts
                        If DatevOP.OPRows(0).GegenKto = CurrentCashAccount.CashAccountNo Then
                            GegenKtoHasBeenFound = True
                            Exit For
                        End If
                    Next
                End If

                ' Prüfung über Skonto-Konto ????
                If _Datev.DatevSettings.MandateSettingsRow.ScontoAccount <> 0 _
                    AndAlso DatevOP.OPRows(0).GegenKto = _Datev.DatevSettings.MandateSettingsRow.ScontoAccount Then
                    GegenKtoHasBeenFound = True
                End If

                If Not GegenKtoHasBeenFound Then
                    GlobalSuccess = False
                End If

                If GlobalSuccess = True Then
                    ' Zahlungen werden invertiert ?
                    If TypeOfCredit = "H" Then BookingKey = 10
                    If TypeOfCredit = "S" Then BookingKey = 20
                End If
            End If

            ' Key 0 after both tests means the counter-account is on none of the known lists, and
            ' the error names it.
            If BookingKey = 0 Then
                Errortext = "Buchungsschlüssel konnte nicht ermittelt werden. Das Konto " & DatevOP.OPRows(0).GegenKto.ToString & " ist unbekannt."
            End If
        End If

        Result.BookingKey = BookingKey
        Result.Errortext = Errortext
        Return Result
    End Function

    ''' <summary>
    ''' Also decided by the first sorted row, with the same flip for a negative amount, but only a
    ''' revenue counter-account yields a key. A booking text starting with "GS", after trimming and
    ''' case-insensitive, marks a credit note. S gives 65 for "GS", otherwise 60, both with "-". H
    ''' gives 65 "+" when BookStornosAlwaysAsCreditItem is set, else 65 for "GS" or 60, both "+".
    ''' Example: an H row with "gs 12" gives 65 "+".
    ''' </summary>
    Private Function GetBookingKey_ComfortFactoring(ByVal DatevOP As clsDatevOP) As SELVEVEL.GetSELVEVELBookingKeyResult
        Dim Result As New SELVEVEL.GetSELVEVELBookingKeyResult
        Result.BookingKey = 0
        Result.Sign = "+"
        Result.Errortext = ""

        Dim BookingKey As Integer = 0
        Dim Sign As String = ""
        Dim Errortext As String = ""

        If Not DatevOP.OPRows Is Nothing And DatevOP.OPRows.Count > 0 Then

            Dim GlobalSuccess As Boolean = True
            Dim TypeOfCredit As String = DatevOP.OPRows(0).SollHaben

            ' Skonto ?
            If DatevOP.OPRows(0).UmsatzBasisW < 0 Then
                If TypeOfCredit = "H" Then
                    TypeOfCredit = "S"
                Else
                    TypeOfCredit = "H"
                End If
            End If

            Dim GegenKtoHasBeenFound As Boolean = False
            For Each CurrentRevAccountRow As dtsSELVEVELSession.tabRevenueAccountsRow In _Session.DataSet.tabRevenueAccounts
                If DatevOP.OPRows(0).GegenKto = CurrentRevAccountRow.RevAccountNo Then
                    GegenKtoHasBeenFound = True
                    Exit For
                End If
            Next

            If Not GegenKtoHasBeenFound Then
                GlobalSuccess = False
            End If

            If GlobalSuccess = True Then
                Dim FirstBookingTextKeys As String = ""
                If DatevOP.OPRows(0).BuchText.Trim.Length >= 2 Then
                    FirstBookingTextKeys = DatevOP.OPRows(0).BuchText.Trim.Substring(0, 2).ToUpper
                End If

                If TypeOfCredit = "S" Then
                    If FirstBookingTextKeys = "GS" Then
                        ' Ursprungsgutschrift, wurde vom AG gestornt
                        BookingKey = 65
                        Sign = "-"
                    Else
                        BookingKey = 60
                        Sign = "-"
                    End If
                End If
                If TypeOfCredit = "H" Then
                    If _Datev.DatevSettings.MandateSettingsRow.BookStornosAlwaysAsCreditItem Then
                        ' Storno stets dem Ursprung entgegengesetzt buchen. 
                        BookingKey = 65
                        Sign = "+"
                    Else
                        ' Gutschriften und Storno's als positive Gutschrift
                        If FirstBookingTextKeys = "GS" Then
                            BookingKey = 65
                            Sign = "+"
                        Else
                            BookingKey = 60
                            Sign = "+"
                        End If
                    End If
                End If
            End If
            ' On failure Sign stays empty. The caller rejects key 0 before it assigns BookingSign,
            ' so the setter does not receive the empty sign.
            If BookingKey = 0 Then
                Errortext = "Buchungsschlüssel konnte nicht ermittelt werden. Das Konto " & DatevOP.OPRows(0).GegenKto.ToString & " ist unbekannt."
            End If
        End If
        Result.BookingKey = BookingKey
        Result.Errortext = Errortext
        Result.Sign = Sign
        Return Result
    End Function

    ''' <summary>
    ''' Produces the shortened Beleg_Nr. With FitFibuOPNr set, only digits are kept. Then type 0
    ''' keeps the last nine characters and type 1 the last eight, while other types are not cut.
    ''' Example: "AB-1234567890" becomes 1234567890, then 234567890 for type 0 or 34567890 for type
    ''' 1. Without FitFibuOPNr, the trimmed text, letters included, is cut the same way.
    ''' </summary>
    Private Function FitDatevOpNr(ByVal DatevOPNr As String) As String
        Dim DatevOPNrRecycled As String = DatevOPNr.Trim

        If DatevOPNr.Length > 0 AndAlso _Datev.DatevSettings.MandateSettingsRow.FitFibuOPNr Then
            DatevOPNrRecycled = ""
            For CharCount As Integer = 0 To DatevOPNr.Length - 1
                Dim OneChar As Char = Convert.ToChar(DatevOPNr.Substring(CharCount, 1))
                If OneChar >= "0" And OneChar <= "9" Then
                    DatevOPNrRecycled &= OneChar
                End If
            Next
        End If
        Select Case _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID
            Case 0 ' Coop
                If DatevOPNrRecycled.Length > 9 Then
                    DatevOPNrRecycled = DatevOPNrRecycled.Substring(DatevOPNrRecycled.Length - 9, 9)
                End If
            Case 1 ' Comfort
                If DatevOPNrRecycled.Length > 8 Then
                    DatevOPNrRecycled = DatevOPNrRecycled.Substring(DatevOPNrRecycled.Length - 8, 8)
                End If
        End Select
        Return DatevOPNrRecycled
    End Function

    ''' <summary>
    ''' Returns the SELVEVELExportDate of the first sent row with the same debtor number, document
    ''' date and original document number. Returns the default Date when there is none. Quotes in
    ''' the document number are doubled for the filter.
    ''' </summary>
    Private Function OPHasBeenSold(ByVal DatevOP As clsDatevOP) As Date
        Dim Result As Date ' Wenn Result <>DueToDate ist der OP verkauft
        Dim filter As String = "DebitorenKontoNr = " + DatevOP.DebitorNo.ToString + _
                               " AND Beleg_Datum=" & dekodiUniversal.DateTime.SqlDate(DatevOP.DocDate, False) & _
                               " AND Beleg_Nr_Original='" & DatevOP.DocNo.ToString.Replace("'", "''") + "'"

        Using view As New DataView(_Session.DataSet.tabDFBOPsSended, filter, "", DataViewRowState.CurrentRows)
            ' When several sent rows match, only the first one in the view decides.
            If view.Count >= 1 Then
                Dim Sendeditems As dtsSELVEVELSession.tabDFBOPsSendedRow = view(0).Row
                Result = Sendeditems.SELVEVELExportDate
            End If
        End Using
        Return Result
    End Function
#End Region


#Region "Debtors"
    ''' <summary>
    ''' Builds SELVEVEL debtor rows from the Datev master data when debtor export is on. An excluded
    ''' debtor is logged without HasError and its not yet exported SELVEVEL row is removed.
    ''' Exclusion comes from the Datev field evaluation, the knockout list, or absence from a
    ''' non-empty inclusion list. Missing or unmappable master data is logged with HasError. A valid
    ''' debtor is added as new, or merged into the existing row for its account.
    ''' </summary>
    Friend Sub TransformDebtors()
        Dim ObligoNr As Integer = 0
        Dim LastExportDate As Date = Nothing

        ' The default Date rendered for a filter expression. Rows carrying this LastExportDate are
        ' the ones not yet exported.
        Dim NotLastExportDate As String = dekodiUniversal.DateTime.SqlDate(LastExportDate, False)

        If _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then

            ' Alte Stammdaten löschen
            _Session.SELVEVEL.SELVEVELDebtors.CleanUPDFBDebtors()

            ' A session with exactly one obligo uses it as the default for every debtor. Otherwise
            ' debtors start with 0 unless their contact field names an obligo.
            If _Session.DataSet.tabSELVEVELObligos.Rows.Count = 1 Then ObligoNr = CType(_Session.DataSet.tabSELVEVELObligos.Rows(0), dtsSELVEVELSession.tabSELVEVELObligosRow).SELVEVELObligoNr

            ' Stammdaten ermitteln und eintragen
            Dim CheckedDebtorsList As New List(Of Integer)
            For Each DatevDebtorsRow As dtsSELVEVELSession.tabDatevDebtorsRow In _Session.DataSet.tabDatevDebtors
                ' Counts problems for this debtor. Any count above zero logs the debtor and
                ' prevents its SELVEVEL row from being built.
                Dim CurrentInvalidCounter As Integer = 0
                Dim CurrentInvalidDescription As String = ""
                Dim CurrentRowHasError As Boolean = False
                Dim NewCountryCode As String = ""
                Dim SELVEVELDebtorsRow As dtsSELVEVELSession.tabSELVEVELDebtorsRow
                Dim DebtorHasBeenInvalidated As Boolean = False
                Dim CurrentKtoNrToRemoved As Integer = 0
                Dim CurrentSELVEVELObligoNr As Integer = ObligoNr

                CheckedDebtorsList.Add(DatevDebtorsRow.KtoNr)

                ' Feldpositionen bezüglich Buchhaltungsmode auffinden
                If _Datev.DatevSettings.MandateSettingsRow.UseDatevFields Then
                    ' Exclusion by Datev fields is evaluated only when UseDatevFields is set. The
                    ' evaluation's remarks become the logged description.
                    Dim DebtorsFieldsEvaluation As clsDatevDebtors.EvaluateDebtorFieldsResult _
                        = _Datev.DatevDebtors.EvaluateDebtorFields(DatevDebtorsRow)

                    ' Prüfung des Buchhaltungs-Modes auf Ausschluss
                    If DebtorsFieldsEvaluation.UseMode = clsDatevDebtors.DatevFieldUseMode.Exclude Then
                        DebtorHasBeenInvalidated = True
                        CurrentInvalidCounter += 1
                        CurrentInvalidDescription = DebtorsFieldsEvaluation.Remarks
                        CurrentKtoNrToRemoved = DatevDebtorsRow.KtoNr
                    End If

                End If

                ' Prüfung, ob Debitor Teil der Knockoutliste ist
                If Not DebtorHasBeenInvalidated Then
                    ' A debtor in the knockout list is excluded and logged without HasError.
                    Using view As New DataView(_Session.DataSet.tabKnockAccounts, "KnockAccountNo=" & DatevDebtorsRow.KtoNr.ToString.Trim, "", DataViewRowState.CurrentRows)
                        If Not view Is Nothing AndAlso view.Count > 0 Then
                            DebtorHasBeenInvalidated = True
                            CurrentInvalidCounter += 1
                            CurrentInvalidDescription = "Der Debitor " & DatevDebtorsRow.KtoNr.ToString & " wurde ausgeschlossen."
                            CurrentKtoNrToRemoved = DatevDebtorsRow.KtoNr
                        End If
                    End Using
                End If

                If Not DebtorHasBeenInvalidated _
                  AndAlso _Session.DataSet.tabIncludedAccounts.Count > 0 Then
                    ' Wenn keine Einschlussliste vorhanden ist:
                    ' Alle Debitoren sind einbezogen - es gibt also keinen Ausschluss
                    Using view As New DataView(_Session.DataSet.tabIncludedAccounts, _
                                               "IncludedAccountNo=" & DatevDebtorsRow.KtoNr.ToString.Trim, _
                                               "", _
                                               DataViewRowState.CurrentRows)
                        ' A debtor absent from a non-empty inclusion list is excluded.
                        If view.Count = 0 Then
                            DebtorHasBeenInvalidated = True
                            CurrentInvalidCounter += 1
                            CurrentInvalidDescription = "Der Debitor " & DatevDebtorsRow.KtoNr.ToString & " wurde nicht eingeschlossen."
                            CurrentKtoNrToRemoved = DatevDebtorsRow.KtoNr
                        End If
                    End Using
                End If


                ' Noch nicht exportierte SELVEVEL-Stammdaten des ausgeschlossenen Debitors werden entfernt.
                If CurrentKtoNrToRemoved > 0 Then
                    ' Only a pending row is removed, so an already exported SELVEVEL row of an
                    ' excluded debtor stays. Two pending rows for one account abort the run.
                    Using view As New DataView(_Session.DataSet.tabSELVEVELDebtors, _
                                               "LastExportDate=" & NotLastExportDate & " AND KtoNr=" & _
                                                 CurrentKtoNrToRemoved.ToString, "", DataViewRowState.CurrentRows)
                        If view.Count = 1 Then
                            CType(view(0).Row, dtsSELVEVELSession.tabSELVEVELDebtorsRow).Delete()
                            _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
                        End If
                        If view.Count > 1 Then Throw New ApplicationException("SELVEVEL-Debitoren-Nr. mehrfach vorhanden:" & CurrentKtoNrToRemoved.ToString)
                    End Using
                End If


                ' These field checks run only for debtors that were not excluded. Missing fields
                ' are joined into one message: empty Name and PLZ give "Name, PLZ fehlen.", a
                ' single empty Ort gives "Ort fehlt.".
                If CurrentInvalidCounter = 0 Then
                    'Prüfung auf Stamminformationen in Datev

                    If DatevDebtorsRow.Name.Trim.Length = 0 Then
                        CurrentInvalidCounter += 1
                        CurrentInvalidDescription = "Name"
                        CurrentRowHasError = True
                    End If
                    If DatevDebtorsRow.Strasse.Trim.Length = 0 Then
                        CurrentInvalidDescription = Me.AddInvalidDescription(CurrentInvalidDescription, "Strasse")
                        CurrentInvalidCounter += 1
                        CurrentRowHasError = True
                    End If
                    If DatevDebtorsRow.Ort.Trim.Length = 0 Then
                        CurrentInvalidDescription = Me.AddInvalidDescription(CurrentInvalidDescription, "Ort")
                        CurrentInvalidCounter += 1
                        CurrentRowHasError = True
                    End If
                    If DatevDebtorsRow.PLZ.Trim.Length = 0 Then
                        CurrentInvalidDescription = Me.AddInvalidDescription(CurrentInvalidDescription, "PLZ")
                        CurrentInvalidCounter += 1
                        CurrentRowHasError = True
                    End If
                    If DatevDebtorsRow.NationalKZ.Trim.ToUpper.Trim.Length = 0 Then
                        CurrentInvalidDescription = Me.AddInvalidDescription(CurrentInvalidDescription, "National-Kz.")
                        CurrentInvalidCounter += 1
                        CurrentRowHasError = True
                    End If
                    If CurrentInvalidCounter = 1 Then CurrentInvalidDescription &= " fehlt."
                    If CurrentInvalidCounter > 1 Then CurrentInvalidDescription &= " fehlen."

                    ' A NationalKZ longer than two characters is looked up in _Countries and
                    ' replaced by its two-letter code, and an unknown code counts as an error.
                    ' Codes of one or two characters are used as given.
                    If DatevDebtorsRow.NationalKZ.Trim.Length > 2 Then
                        Dim CurrentCountry As dekodiUniversal.Countries.Country = _Countries.FindByCountryCode(DatevDebtorsRow.NationalKZ.Trim)
                        If CurrentCountry Is Nothing Then
                            CurrentInvalidDescription &= "National-Kz. " & DatevDebtorsRow.NationalKZ & " konnte nicht umgeschlüsselt werden." & vbNewLine & _
                                "Bitte verständigen Sie die Contoso-Kundenbetreuung"
                            CurrentInvalidCounter += 1
                            CurrentRowHasError = True
                        Else
                            NewCountryCode = CurrentCountry.CountryIsoCode3166Alpha2
                        End If
                    End If

                    ' A contact field of the form "O=<number>" overrides the default obligo. A
                    ' non-zero obligo must exist in tabSELVEVELObligos, otherwise the debtor is
                    ' logged with HasError.
                    Dim AnsprechpartnerObligoNr As Integer = Me.GetObligoFromAnsprechpartner(DatevDebtorsRow.AnsprechpKunde)
                    If AnsprechpartnerObligoNr > 0 Then
                        CurrentSELVEVELObligoNr = AnsprechpartnerObligoNr
                    End If
                    If CurrentSELVEVELObligoNr <> 0 AndAlso _Session.DataSet.tabSELVEVELObligos.FindBySELVEVELObligoNr(CurrentSELVEVELObligoNr) Is Nothing Then
                        CurrentInvalidDescription &= "Obligo-Nr." & CurrentSELVEVELObligoNr.ToString & "ist nicht vorhanden, eine automatische Zuweisung ist nicht möglich!"
                        CurrentInvalidCounter += 1
                        CurrentRowHasError = True
                    End If

                End If

                ' One log row per problem debtor. HasError is False for exclusions and True for
                ' missing or unmappable data.
                If CurrentInvalidCounter >= 1 Then
                    ' Debitor kann nicht übertragen werden für folgende Werte entspricht nicht den Anforderungen
                    Dim NotSellableDatevOPRow As dtsSELVEVELSession.tabNotSellableDatevDebtorsRow
                    NotSellableDatevOPRow = _Session.DataSet.tabNotSellableDatevDebtors.NewtabNotSellableDatevDebtorsRow
                    NotSellableDatevOPRow.KtoNr = DatevDebtorsRow.KtoNr
                    NotSellableDatevOPRow.Kurzbezeichnung = DatevDebtorsRow.Kurzbezeichnung
                    NotSellableDatevOPRow.Name = DatevDebtorsRow.Name
                    NotSellableDatevOPRow.Strasse = DatevDebtorsRow.Strasse
                    NotSellableDatevOPRow.PLZ = DatevDebtorsRow.PLZ
                    NotSellableDatevOPRow.Ort = DatevDebtorsRow.Ort
                    NotSellableDatevOPRow.KundenNr = DatevDebtorsRow.KundenNr
                    NotSellableDatevOPRow.EGLand = DatevDebtorsRow.EGLand
                    NotSellableDatevOPRow.EGUStID = DatevDebtorsRow.EGUStID
                    NotSellableDatevOPRow.NationalKZ = DatevDebtorsRow.NationalKZ
                    NotSellableDatevOPRow.AnsprechpKunde = DatevDebtorsRow.AnsprechpKunde
                    NotSellableDatevOPRow.HasError = CurrentRowHasError
                    NotSellableDatevOPRow.Description = CurrentInvalidDescription

                    _Session.DataSet.tabNotSellableDatevDebtors.Rows.Add(NotSellableDatevOPRow)
                    ' Committed at once, so the log row is not left as a pending addition.
                    NotSellableDatevOPRow.AcceptChanges()
                End If

                If CurrentInvalidCounter = 0 Then
                    ' Debitor ist gültig, soll übertragen werden.
                    SELVEVELDebtorsRow = _Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow
                    'Hier Felder füllen

                    With SELVEVELDebtorsRow
                        ' The account number is cut, the form in which the item rows and the
                        ' checks look debtors up.
                        .KtoNr = clsUniversal.CutDebtorNo _
                                  (DatevDebtorsRow.KtoNr, _Datev.DatevSettings.MandateSettingsRow.DebtorNoCutDirection)
                        .SELVEVELObligoNr = CurrentSELVEVELObligoNr
                        .Name = DatevDebtorsRow.Name.Trim
                        ' Name, Strasse and Ort are cut to 30 characters. Ort is cut only after
                        ' any postal code has been moved into it.
                        If .Name.Length > 30 Then .Name = .Name.Substring(0, 30)
                        .Strasse = DatevDebtorsRow.Strasse.Trim
                        If .Strasse.Length > 30 Then .Strasse = .Strasse.Substring(0, 30)
                        .Ort = DatevDebtorsRow.Ort.Trim
                        .PLZ = DatevDebtorsRow.PLZ
                        ' Wenn PLZ nicht ersichtlich ist, wird die PLZ dem Ort vorangestellt
                        Dim ZipCodeIsAnIssue As Boolean = True
                        Dim ZipCodePreview As Integer = 0
                        ' A PLZ that does not parse as an integer of at most 99999 is moved in
                        ' front of Ort and then cleared. Example: PLZ "X-12" and Ort "Town" give
                        ' Ort "X-12 Town" and an empty PLZ, while "12345" stays in PLZ.
                        If Integer.TryParse(DatevDebtorsRow.PLZ, ZipCodePreview) _
                            AndAlso ZipCodePreview <= 99999 Then 'Laut Standard ist bei Integer ein 5 Stellenlimit erlaubt! 
                            ZipCodeIsAnIssue = False
                        End If
                        If ZipCodeIsAnIssue Then
                            .Ort = .PLZ.Trim & " " & .Ort
                            .PLZ = ""
                        End If
                        If .Ort.Length > 30 Then .Ort = .Ort.Substring(0, 30)

                        .Land = DatevDebtorsRow.NationalKZ.Trim
                        If NewCountryCode <> "" Then .Land = NewCountryCode
                        ' A country of "D" or "DE" is written as an empty Land.
                        If .Land = "D" Or .Land = "DE" Then .Land = ""

                        .UStIdentNo = ""
                        ' The VAT number is filled only when both the country prefix and the
                        ' number are present.
                        If DatevDebtorsRow.EGLand.Trim.Length > 0 And DatevDebtorsRow.EGUStID.Trim.Length > 0 Then
                            .UStIdentNo = DatevDebtorsRow.EGLand.Trim & DatevDebtorsRow.EGUStID.Trim
                        End If

                        .NettoTage = DatevDebtorsRow.DebFaelligTage
                        .LimitWunsch = DatevDebtorsRow.Kreditlimit
                        ' Without the bookkeeping-system limit, every new debtor gets the
                        ' mandate's default limit instead of Kreditlimit.
                        If _Datev.DatevSettings.MandateSettingsRow.UseBookkeepingSystemLimit = False Then .LimitWunsch = _Datev.DatevSettings.MandateSettingsRow.SELVEVELDebtorDefaultLimit

                        .LimitUeberwachung = 0
                        ' A new row starts as new and pending: IsNew True, the default
                        ' LastExportDate and all change flags False. Reworked is True only with
                        ' AutoAcceptDebtorDataChanges.
                        .IsNew = True
                        .LastExportDate = LastExportDate
                        .Description = "Neuer Debitor"
                        .Reworked = False
                        If _Datev.DatevSettings.MandateSettingsRow.AutoAcceptDebtorDataChanges Then .Reworked = True

                        .KeepInView = True
                        .IsChanged = False
                        .IsToDelete = False
                        .SELVEVELObligoNrChanged = False
                        .NameChanged = False
                        .Name2Changed = False
                        .StrasseChanged = False
                        .OrtChanged = False
                        .PLZChanged = False
                        .LandChanged = False
                        .UstIdentNoChanged = False
                        .NettoTageChanged = False
                        .LimitWunschChanged = False
                    End With

                    'Prüfung: Ist ein Debitor bereits vorhanden? === Hier die Änderungen einarbeiten weil Fehlerattr. mitgeführt werden müssen
                    Dim RowToInsertHasBeenAdded As Boolean = False
                    ' When a row for the account already exists, the new row is not added. Its
                    ' values are merged field by field into the first existing row instead.
                    Using view As New DataView(_Session.DataSet.tabSELVEVELDebtors, "KtoNr=" & SELVEVELDebtorsRow.KtoNr.ToString & " AND ID<>" & SELVEVELDebtorsRow.ID.ToString, _
                                               "", DataViewRowState.CurrentRows)
                        If Not view Is Nothing AndAlso view.Count > 0 Then
                            Dim CurrentDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = view(0).Row
                            RowToInsertHasBeenAdded = True
                            Dim CurrentDebtorHasBeenChanged As Boolean = False

                            ' Name
                            If CurrentDebtor.Name.Trim.ToUpper <> SELVEVELDebtorsRow.Name.Trim.ToUpper Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.NameChanged = True
                                CurrentDebtor.Name = SELVEVELDebtorsRow.Name
                            End If
                            ' Name2
                            If CurrentDebtor.Name2.Trim.ToUpper <> SELVEVELDebtorsRow.Name2.Trim.ToUpper Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.Name2Changed = True
                                CurrentDebtor.Name2 = SELVEVELDebtorsRow.Name2
                            End If
                            'Strasse
                            If CurrentDebtor.Strasse.Trim.ToUpper <> SELVEVELDebtorsRow.Strasse.Trim.ToUpper Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.StrasseChanged = True
                                CurrentDebtor.Strasse = SELVEVELDebtorsRow.Strasse
                            End If
                            ' PLZ
                            If CurrentDebtor.PLZ.Trim.ToUpper <> SELVEVELDebtorsRow.PLZ.Trim.ToUpper Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.PLZChanged = True
                                CurrentDebtor.PLZ = SELVEVELDebtorsRow.PLZ
                            End If
                            'Ort
                            If CurrentDebtor.Ort.Trim.ToUpper <> SELVEVELDebtorsRow.Ort.Trim.ToUpper Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.OrtChanged = True
                                CurrentDebtor.Ort = SELVEVELDebtorsRow.Ort
                            End If
                            'Land
                            If CurrentDebtor.Land.Trim.ToUpper <> SELVEVELDebtorsRow.Land.Trim.ToUpper Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.LandChanged = True
                                CurrentDebtor.Land = SELVEVELDebtorsRow.Land
                            End If
                            'UStIdentNo
                            If CurrentDebtor.UStIdentNo.Trim.ToUpper <> SELVEVELDebtorsRow.UStIdentNo.Trim.ToUpper Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.UstIdentNoChanged = True
                                CurrentDebtor.UStIdentNo = SELVEVELDebtorsRow.UStIdentNo
                            End If
                            ' NettoTage
                            If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 _
                                AndAlso CurrentDebtor.NettoTage <> SELVEVELDebtorsRow.NettoTage Then
                                CurrentDebtorHasBeenChanged = True
                                CurrentDebtor.NettoTageChanged = True
                                CurrentDebtor.NettoTage = SELVEVELDebtorsRow.NettoTage
                            End If
                            ' Kreditlimit

                            If _Datev.DatevSettings.MandateSettingsRow.UseBookkeepingSystemLimit Then
                                ' With the bookkeeping limit in use, an existing exported row only
                                ' takes a higher limit, while a new row takes any value. Example:
                                ' an existing 5000 with a new 4000 keeps 5000; a new 6000 replaces
                                ' it.
                                Dim LimitMustBeUpdated As Boolean = True
                                If CurrentDebtor.IsNew = False _
                                AndAlso SELVEVELDebtorsRow.LimitWunsch <= CurrentDebtor.LimitWunsch Then
                                    LimitMustBeUpdated = False
                                End If
                                If LimitMustBeUpdated Then
                                    CurrentDebtorHasBeenChanged = True
                                    CurrentDebtor.LimitWunschChanged = True
                                    CurrentDebtor.LimitWunsch = SELVEVELDebtorsRow.LimitWunsch
                                End If
                            End If


                            ' A change makes the row pending again through the default
                            ' LastExportDate. IsChanged stays False for rows that are still new or
                            ' marked for deletion.
                            If CurrentDebtorHasBeenChanged Then
                                With CurrentDebtor
                                    .LastExportDate = LastExportDate
                                    .IsChanged = True
                                    If CurrentDebtor.IsNew Then .IsChanged = False
                                    If CurrentDebtor.IsToDelete Then .IsChanged = False
                                    .KeepInView = True
                                    If .IsChanged Then .Description = "Stammdaten wurden in Datev geändert."
                                    .Reworked = False
                                    If _Datev.DatevSettings.MandateSettingsRow.AutoAcceptDebtorDataChanges Then .Reworked = True
                                End With
                                SELVEVELDebtorsRow = Nothing
                            End If

                            If Not CurrentDebtor.IsNew And Not CurrentDebtor.IsToDelete And Not CurrentDebtor.IsChanged _
                                AndAlso CurrentDebtor.LastExportDate <> LastExportDate Then
                                CurrentDebtor.Reworked = False
                                CurrentDebtor.Description = ""
                            End If

                        End If
                    End Using
                    If Not RowToInsertHasBeenAdded Then
                        _Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(SELVEVELDebtorsRow)
                    End If
                End If
            Next
            ' All three tables are committed together after the loop, so additions and merges no
            ' longer appear as pending changes.
            With _Session.DataSet
                .tabDatevDebtors.AcceptChanges()
                .tabNotSellableDatevDebtors.AcceptChanges()
                .tabSELVEVELDebtors.AcceptChanges()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Runs only when debtor export and ExportOnlyDebtorsWithOP are both on. Pending SELVEVEL
    ''' debtors survive only if their account is among the tabDFBOPs debtors or among the
    ''' tabNotSellableDatevOPs rows with HasError. Afterwards, master-data errors for debtors
    ''' without any tabDatevOP row are downgraded to HasError False.
    ''' </summary>
    Friend Sub SyncDebtors()
        Dim LastExportDate As Date = Nothing

        Dim SynchronizeDebtors As Boolean = True

        If Not _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then SynchronizeDebtors = False
        If Not _Datev.DatevSettings.MandateSettingsRow.ExportOnlyDebtorsWithOP Then SynchronizeDebtors = False

        If SynchronizeDebtors Then
            ' Debitoren mit Buchungen:

            Dim CheckListOfDebtors As New List(Of Integer)

            'Debitoren mit Buchungen feststellen
            For Each CurrentDFBOPRow As dtsSELVEVELSession.tabDFBOPsRow In _Session.DataSet.tabDFBOPs
                ' DebitorenKontoNr is already cut, the same form as the KtoNr of
                ' tabSELVEVELDebtors.
                Me.AddDebtorToList(CheckListOfDebtors, CurrentDFBOPRow.DebitorenKontoNr)
            Next

            ' Debitoren mit OP-Fehlern berücksichtigen
            For Each CurrentNotSellableDatevOPsRow As dtsSELVEVELSession.tabNotSellableDatevOPsRow In _Session.DataSet.tabNotSellableDatevOPs
                ' Only items that failed with HasError keep their debtor. Deliberate exclusions do
                ' not.
                If CurrentNotSellableDatevOPsRow.HasError Then
                    Me.AddDebtorToList(CheckListOfDebtors, CurrentNotSellableDatevOPsRow.OPKtoNr)
                End If
            Next

            ' Soll nur die Anmeldung von Buchungssätzen begleiten (exportOnlyDebtorsWithOP)
            Dim NotLastExportDate As String = dekodiUniversal.DateTime.SqlDate(LastExportDate, False)
            ' Only pending rows are candidates, so exported debtors are never deleted here.
            Using view As New DataView(_Session.DataSet.tabSELVEVELDebtors, "LastExportDate=" & NotLastExportDate, "", DataViewRowState.CurrentRows)
                For Each SELVEVELDebtorsRows As DataRowView In view
                    Dim SELVEVELDebtorsRow As dtsSELVEVELSession.tabSELVEVELDebtorsRow = SELVEVELDebtorsRows.Row
                    If Not SELVEVELDebtorsRow.RowState = DataRowState.Deleted _
                        And Not SELVEVELDebtorsRow.RowState = DataRowState.Detached Then

                        Dim FoundInCheckList As Boolean = False
                        For Each CurrentDebtor As Integer In CheckListOfDebtors
                            If CurrentDebtor = SELVEVELDebtorsRow.KtoNr Then
                                FoundInCheckList = True
                                Exit For
                            End If
                        Next
                        If Not FoundInCheckList Then
                            SELVEVELDebtorsRow.Delete()
                        End If
                    End If
                Next
            End Using
            ' Committing turns the deletions into real removals from the table.
            _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()

            'OK, das wars mit der Stammdatenübertragung - jetzt bitte noch prüfen, ob auch alle Stammdaten vorhanden sind
            'Filter nach Stammdatensatz mit Fehler
            Using view As New DataView(_Session.DataSet.tabNotSellableDatevDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
                For Each CurrentDatevDebtor As DataRowView In view
                    Dim NotSellableDatevOPsRow As dtsSELVEVELSession.tabNotSellableDatevDebtorsRow = CurrentDatevDebtor.Row
                    'Schauen, ob zum Stammdatensatz mit Fehler ein beschriebener 
                    'Buchungssatz vorhanden ist
                    Using viewOP As New DataView(_Session.DataSet.tabDatevOP, "OPKtoNr=" & NotSellableDatevOPsRow.KtoNr.ToString, "", DataViewRowState.CurrentRows)
                        ' Wenn kein entsprechender Buchungssatz vorhanden ist, Fehler wieder entfernen
                        If viewOP.Count = 0 Then
                            ' The debtor stays logged but no longer counts as a defect, and its
                            ' description states that no items exist.
                            NotSellableDatevOPsRow.HasError = False
                            NotSellableDatevOPsRow.Description = "Debitor wird nicht übermittelt - keine OPs vorhanden."
                            NotSellableDatevOPsRow.AcceptChanges()
                        End If
                    End Using
                Next
            End Using
            _Session.DataSet.tabNotSellableDatevDebtors.AcceptChanges()

        End If
    End Sub

    ''' <summary>
    ''' Marks SELVEVEL debtors whose account no longer appears in the Datev master data. An empty
    ''' Datev or SELVEVEL table stops the process, so an empty export never marks every debtor for
    ''' deletion. New debtors are deleted outright. Exported ones get IsToDelete and the default
    ''' LastExportDate so that the deletion is sent. Rows already waiting for export are left alone.
    ''' </summary>
    Friend Sub SyncDebtorsToDelete()
        Dim DeleteDebitorsProcessIsOK As Boolean = True
        Dim LastExportDate As Date = Nothing

        ' Erzeugen einer Liste der KtoNr. der Debitoren-Stammdaten, die gelöscht werden müssen.
        Dim KtoNrsInDatevList As New List(Of Integer)
        Dim KtoNrsInSELVEVELDebtorsList As New List(Of Integer)
        Dim KtoNrsToRemoveList As New List(Of Integer)


        With _Session.DataSet
            ' Pending changes are committed first so the loops below see only current rows. A row
            ' still marked Deleted would throw on field access.
            .tabSELVEVELDebtors.AcceptChanges()
            .tabDatevDebtors.AcceptChanges()
        End With

        ' Filtern der Datev-Debitoren, aus denen der Rest sich ergibt
        _Session.DataSet.tabDatevDebtors.AcceptChanges()
        For Each DatevDebtorsRow As dtsSELVEVELSession.tabDatevDebtorsRow In _Session.DataSet.tabDatevDebtors
            KtoNrsInDatevList.Add(DatevDebtorsRow.KtoNr)
        Next
        If KtoNrsInDatevList.Count = 0 Then DeleteDebitorsProcessIsOK = False

        If DeleteDebitorsProcessIsOK Then
            ' Jetzt haben wir den Datev-Bestand - zu übertragende Debitoren ermittelt
            ' Nun schauen wir uns an, welche Debitoren genau übermittelt worden sind
            For Each SELVEVELDebtorsRow As dtsSELVEVELSession.tabSELVEVELDebtorsRow In _Session.DataSet.tabSELVEVELDebtors
                KtoNrsInSELVEVELDebtorsList.Add(SELVEVELDebtorsRow.KtoNr)
            Next
            If KtoNrsInSELVEVELDebtorsList.Count = 0 Then
                DeleteDebitorsProcessIsOK = False
            End If
        End If

        If DeleteDebitorsProcessIsOK Then
            ' Aus dem Datev-Bestand werden alle Debitoren herausgefiltert, die bereits in die SELVEVEL-Debitoren-Datenbank gespiegelt wurden
            Dim DatevDebtorsByCutKtoNr As ILookup(Of Integer, dtsSELVEVELSession.tabDatevDebtorsRow) = _Session.DataSet.tabDatevDebtors.ToLookup(Function(row) clsUniversal.CutDebtorNo(row.KtoNr, _Datev.DatevSettings.MandateSettingsRow.DebtorNoCutDirection))
            For Each CurrentKtoNrInSELVEVELDebtorsList As Integer In KtoNrsInSELVEVELDebtorsList
                Try
                    ' The lookup holds no row for a missing account. Indexing the empty array
                    ' throws IndexOutOfRangeException, which is caught to mean the account is not
                    ' in Datev.
                    Dim FoundSELVEVELDebtor As dtsSELVEVELSession.tabDatevDebtorsRow = DatevDebtorsByCutKtoNr(CurrentKtoNrInSELVEVELDebtorsList).ToArray()(0)
                Catch ex As Exception When TypeOf ex Is System.IndexOutOfRangeException
                    ' Wenn keiner gefunden wird - in die zu löschende Liste aufnehmen
                    KtoNrsToRemoveList.Add(CurrentKtoNrInSELVEVELDebtorsList)
                End Try
            Next
            ' Nothing to remove ends the process without touching any row.
            If KtoNrsToRemoveList.Count = 0 Then DeleteDebitorsProcessIsOK = False
        End If

        If DeleteDebitorsProcessIsOK Then
            KtoNrsInDatevList.Clear()
            KtoNrsInSELVEVELDebtorsList.Clear()

            For Each CurrentKtonr As Integer In KtoNrsToRemoveList
                ' Select returns an array, so deleting rows inside this loop does not disturb the
                ' enumeration.
                For Each CurrentSELVEVELDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow In _Session.DataSet.tabSELVEVELDebtors.Select("KtoNr=" & CurrentKtonr.ToString)
                    If CurrentSELVEVELDebtor.IsNew Then
                        ' Wenn der Datensatz Neu ist werden alle Daten vor dem Senden an SELVEVEL gelöscht. 
                        CurrentSELVEVELDebtor.Delete()

                    Else
                        If CurrentSELVEVELDebtor.LastExportDate = LastExportDate Then Continue For

                        CurrentSELVEVELDebtor.IsToDelete = True
                        CurrentSELVEVELDebtor.IsChanged = False
                        CurrentSELVEVELDebtor.Reworked = False
                        CurrentSELVEVELDebtor.LastExportDate = LastExportDate
                        CurrentSELVEVELDebtor.Description = "Debitor existiert in Datev nicht mehr"
                        ' Each flagged row is committed at once. The deletions of new rows are
                        ' left pending.
                        CurrentSELVEVELDebtor.AcceptChanges()
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads an obligo number from a contact field of the form "O=&lt;n&gt;", ignoring case and
    ''' spaces. Example: "o = 12" becomes "O=12" and gives 12. "O=abc", "O=-3" or a text without the
    ''' prefix give 0.
    ''' </summary>
    Private Function GetObligoFromAnsprechpartner(ByVal Ansprechpartner As String) As Integer
        Dim Result As Integer = 0
        Ansprechpartner = Ansprechpartner.Trim.ToUpper.Replace(" ", "")
        If Ansprechpartner.StartsWith("O=") Then
            Ansprechpartner = Ansprechpartner.Replace("O=", "")

            If Integer.TryParse(Ansprechpartner, Result) = False Then
                Result = 0
            Else
                If Result <= 0 Then Result = 0
            End If

        End If
        Return Result
    End Function

    ''' <summary>
    ''' Joins messages with ", ". An empty current text takes the new message without a separator.
    ''' </summary>
    Private Function AddInvalidDescription(ByVal CurrentInvalidDescription As String, ByVal NewInvalidDescription As String) As String
        If CurrentInvalidDescription.Length > 0 Then CurrentInvalidDescription &= ", "
        CurrentInvalidDescription &= NewInvalidDescription
        Return CurrentInvalidDescription
    End Function

    ''' <summary>
    ''' Adds the number only if it is not already in the list. The check is a linear scan, and the
    ''' list keeps first-seen order.
    ''' </summary>
    Private Sub AddDebtorToList(ByVal DebtorList As List(Of Integer), ByVal NewDebtorNo As Integer)
        Dim DebtorExists As Boolean = False
        For Each CurrentDebtorInList As Integer In DebtorList
            If CurrentDebtorInList = NewDebtorNo Then
                DebtorExists = True
                Exit For
            End If
        Next
        If Not DebtorExists Then
            DebtorList.Add(NewDebtorNo)
        End If
    End Sub
#End Region


End Class
