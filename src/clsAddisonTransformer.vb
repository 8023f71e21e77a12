' Turns the rows imported into the session data set (tabAddisonOP, tabAddisonDebtors) into the
' SELVEVEL tables tabDFBOPs and tabSELVEVELDebtors, and writes whatever cannot be passed on into
' the not-sellable tables with a reason. TransformOPs gets grouped OPs from GetAddisonOPs, which
' runs SetAddisonOpSellableStatus on each group; each failing check there records its reason
' through SetInvalid and clears IsValid, and only valid groups become tabDFBOPs rows.
' TransformDebtors validates and merges master data, while SyncDebtors and SyncDebtorsToDelete
' prune or flag debtor rows afterwards. All state lives in the shared session data set, and an
' unassigned Date (its default value) is used throughout as the "not set" or "waiting for export"
' value.
Imports SELVEVEL.dtsSELVEVELSession
Imports System.Data
''' <summary>
''' Keeps no state of its own beyond the parent, its session and a country list; every method reads
''' and writes _Session.DataSet, so calls on one instance see each other's changes.
''' </summary>
Friend Class clsAddisonTransformer
    Private _Addison As clsAddison = Nothing
    ''' <summary>
    ''' Taken from the parent in the constructor; every table read or written in this class belongs
    ''' to its DataSet.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    ''' <summary>
    ''' Used only by TransformDebtors, to map Land values longer than two characters to a two-letter
    ''' ISO code.
    ''' </summary>
    Private _Countries As dekodiUniversal.Countries.Countries
    ''' <summary>
    ''' Addison must not be Nothing: its Parent is read immediately, so a null argument fails here
    ''' rather than on first use.
    ''' </summary>
    Friend Sub New(ByVal Addison As clsAddison)
        _Addison = Addison
        _Session = _Addison.Parent
        _Countries = New dekodiUniversal.Countries.Countries
    End Sub
    Friend ReadOnly Property Parent As clsAddison
        Get
            Return _Addison
        End Get
    End Property
    ''' <summary>
    ''' Appends one tabDFBOPs row per valid grouped OP; groups found invalid are already in
    ''' tabNotSellableAddisonOps by the time GetAddisonOPs returns.
    ''' </summary>
    Friend Sub TransformOPs()
        Dim AddisonOps As List(Of clsAddisonOP) = GetAddisonOPs()
        For Each CurrentOP In AddisonOps
            If CurrentOP.IsValid = True Then
                Dim DontShowInReview As Boolean = False
                Dim BonusGutschrift As Boolean = False
                ' Looks up an earlier shadow copy of the same document under the same obligo, so
                ' that its Reklamiert and Bonusgutschrift flags carry over to the rebuilt row;
                ' doubling the apostrophes keeps the document number a single RowFilter string
                ' literal.
                Using deletedOPview As New DataView(_Session.DataSet.tabDFBOPsShadow, "Beleg_Nr_Original='" & Replace(CurrentOP.DocNo, "'", "''") & "' AND SELVEVELObligoNr=" & CurrentOP.SELVEVELObligoNr.ToString, "", DataViewRowState.CurrentRows)
                    ' Two shadow rows for one document and obligo abort the whole transfer; rows
                    ' added so far in this loop stay in the Added state because the AcceptChanges
                    ' at the end is not reached.
                    If deletedOPview.Count > 1 Then
                        Throw New ArgumentException("Zu der Beleg-Nr. " & CurrentOP.DocNo & " gibt es mehrere Einträge! Die Datenbank ist inkonsistent!")
                    End If
                    If deletedOPview.Count = 1 Then
                        Dim currentShadowRow As tabDFBOPsShadowRow = deletedOPview.Item(0).Row
                        DontShowInReview = currentShadowRow.Reklamiert
                        BonusGutschrift = currentShadowRow.Bonusgutschrift
                    End If
                End Using
                ' Stays at the Date default unless the mandate setting SetDueToDate is on, so
                ' otherwise Faelligkeit_Datum is written as the unset date.
                Dim DueToDate As Date
                If _Addison.AddisonSettings.MandateSettingsRow.SetDueToDate = True Then
                    DueToDate = CurrentOP.DueToDate
                End If
                Dim myNewDFBOPRow As tabDFBOPsRow = _Session.DataSet.tabDFBOPs.NewtabDFBOPsRow
                ' Stored as the cut debtor number, the same form tabSELVEVELDebtors uses as KtoNr.
                myNewDFBOPRow.DebitorenKontoNr = clsUniversal.CutDebtorNo(CurrentOP.DebitorNo, _Addison.AddisonSettings.MandateSettingsRow.DebtorNoCutDirection)
                myNewDFBOPRow.Buchungsschluessel = CurrentOP.BookingKey
                myNewDFBOPRow.Reklamiert = DontShowInReview
                ' Beleg_Nr gets the fitted number (digits only when FitFibuOPNr is set, at most 9
                ' characters), while Beleg_Nr_Original keeps the raw number for matching against
                ' the shadow and sended tables.
                myNewDFBOPRow.Beleg_Nr = FitAddisonOpNr(CurrentOP.DocNo)
                myNewDFBOPRow.Beleg_Nr_Original = CurrentOP.DocNo
                myNewDFBOPRow.Beleg_Datum = CurrentOP.DocDate
                myNewDFBOPRow.Faelligkeit_Datum = DueToDate
                myNewDFBOPRow.Waehrung_Code = CurrentOP.WKZ
                myNewDFBOPRow.SELVEVELObligoNr = CurrentOP.SELVEVELObligoNr
                ' The amount is stored unsigned and the direction travels separately in
                ' Betrag_Vorzeichen from the booking key result; for example, a sum of -120.50 is
                ' stored as 120.50 with the sign chosen by the key lookup.
                myNewDFBOPRow.Betrag_Brutto = Math.Abs(CurrentOP.Sum)
                myNewDFBOPRow.UeberLimit = False
                myNewDFBOPRow.Betrag_Vorzeichen = CurrentOP.BookingSign
                myNewDFBOPRow.Bonusgutschrift = BonusGutschrift
                _Session.DataSet.tabDFBOPs.AddtabDFBOPsRow(myNewDFBOPRow)
            End If
        Next
        ' Marks all new rows as unchanged, so later change tracking starts from the set built
        ' here.
        _Session.DataSet.tabDFBOPs.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Groups tabAddisonOP rows into clsAddisonOP objects keyed by OPKtoNr and BelegNr, then
    ''' classifies each group; the returned list also holds the invalid groups, with IsValid False.
    ''' </summary>
    Private Function GetAddisonOPs() As List(Of clsAddisonOP)
        Dim MyList As New List(Of clsAddisonOP)
        ' Each source row is compared against every group built so far, and the first group with
        ' equal debtor and document number takes it.
        For Each CurrentAddisonOPRow In _Session.DataSet.tabAddisonOP
            Dim RowAdded As Boolean = False
            For Each CurrentAddisonOP In MyList
                ' The blank-number check sits inside the scan over MyList, so it only runs once
                ' MyList holds a group; a row with a blank BelegNr then goes to
                ' tabNotSellableAddisonOps as Beleg-Nr. fehlt. and is kept out of every group.
                If CurrentAddisonOPRow.BelegNr.Trim.Length > 0 Then
                    If CurrentAddisonOP.DebitorNo = CurrentAddisonOPRow.OPKtoNr And CurrentAddisonOP.DocNo = CurrentAddisonOPRow.BelegNr Then
                        ' With IgnoreForeignCurrencies set, a matching group whose WKZ is not EUR
                        ' aborts the whole grouping with an exception instead of being reported
                        ' per OP.
                        If (_Addison.AddisonSettings.MandateSettingsRow.IgnoreForeignCurrencies = True) AndAlso (CurrentAddisonOP.WKZ <> "EUR") Then
                            Throw New ApplicationException("Beleg-Nr. " & CurrentAddisonOPRow.BelegNr & ", Debitor " & CurrentAddisonOP.DebitorNo.ToString & " hat andere Währung als EUR (" & CurrentAddisonOP.WKZ & ")")
                        End If
                        RowAdded = True
                        Dim RowWasFound As Boolean = False
                        ' The ID check keeps the same source row from being added to a group
                        ' twice.
                        For Each currentRow In CurrentAddisonOP.OPRows
                            If currentRow.ID = CurrentAddisonOPRow.ID Then
                                RowWasFound = True
                                Exit For
                            End If
                        Next
                        If RowWasFound = False Then
                            CurrentAddisonOP.OPRows.Add(CurrentAddisonOPRow)
                        End If
                        Exit For
                    End If
                Else
                    Dim myNewRow As tabNotSellableAddisonOpsRow = _Session.DataSet.tabNotSellableAddisonOps.NewtabNotSellableAddisonOpsRow
                    myNewRow.OPKtoNr = CurrentAddisonOPRow.OPKtoNr
                    myNewRow.GegenKto = CurrentAddisonOPRow.GegenKto
                    myNewRow.BelegNr = CurrentAddisonOPRow.BelegNr
                    myNewRow.BelegDatum = CurrentAddisonOPRow.BelegDatum
                    myNewRow.Betrag = CurrentAddisonOPRow.Betrag
                    myNewRow.Faelligkeitsdatum = CurrentAddisonOPRow.Faelligkeitsdatum
                    myNewRow.Buchungstext = CurrentAddisonOPRow.Buchungstext
                    myNewRow.Buchungstext = CurrentAddisonOPRow.Buchungstext
                    myNewRow.Description = "Beleg-Nr. fehlt."
                    _Session.DataSet.tabNotSellableAddisonOps.AddtabNotSellableAddisonOpsRow(myNewRow)
                    RowAdded = True
                    Exit For
                End If
            Next
            ' No existing group took the row, so it starts a new one with its own debtor, document
            ' number and date; the currency given here is EUR in every case.
            If RowAdded = False Then
                Dim WKZ As String = "EUR"
                If (_Addison.AddisonSettings.MandateSettingsRow.IgnoreForeignCurrencies = True) Then
                    WKZ = "EUR"
                End If
                Dim newAddisonOP As New clsAddisonOP(CurrentAddisonOPRow.OPKtoNr, CurrentAddisonOPRow.BelegNr, CurrentAddisonOPRow.BelegDatum, WKZ)
                newAddisonOP.OPRows.Add(CurrentAddisonOPRow)
                MyList.Add(newAddisonOP)
            End If
        Next
        ' Only comfort factoring (type ID 1) reconciles already sent OPs, and this has to run
        ' before the status loop, because OPHasBeenSold reads the sended rows that survive the
        ' reconciliation.
        If _Addison.AddisonSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
            SynSELVEVELSendedOPs(MyList)
        End If
        For Each CurrentAddisonOP In MyList
            SetAddisonOpSellableStatus(CurrentAddisonOP)
        Next
        Return MyList
    End Function
    ''' <summary>
    ''' Removes from tabDFBOPsSended every row whose debtor number, document date and original
    ''' document number no longer match any current group, so only still-open sent OPs remain; the
    ''' per-row AcceptChanges calls keep the CanBeDeleted updates from leaving rows Modified.
    ''' </summary>
    Private Sub SynSELVEVELSendedOPs(ByVal AddisonOps As List(Of clsAddisonOP))
        ' First clears every flag, so a mark from an earlier run cannot delete a row whose OP is
        ' open again.
        For Each mySELVEVELRow As tabDFBOPsSendedRow In _Session.DataSet.tabDFBOPsSended
            mySELVEVELRow.CanBeDeleted = False
            mySELVEVELRow.AcceptChanges()
        Next

        For Each mySELVEVELRow As tabDFBOPsSendedRow In _Session.DataSet.tabDFBOPsSended
            ' Zum Löschen vormerken, wenn er inzwwischen schon nicht mehr offen sein soll
            If mySELVEVELRow.CanBeDeleted = False Then
                Dim ExistInAddisonOPs As Boolean = False
                For Each CurrentAddisonOP In AddisonOps
                    If mySELVEVELRow.DebitorenKontoNr = CurrentAddisonOP.DebitorNo AndAlso
                       mySELVEVELRow.Beleg_Datum = CurrentAddisonOP.DocDate AndAlso
                       mySELVEVELRow.Beleg_Nr_Original = CurrentAddisonOP.DocNo Then
                        ExistInAddisonOPs = True
                        Exit For
                    End If
                Next
                If ExistInAddisonOPs = False Then
                    mySELVEVELRow.CanBeDeleted = True
                    mySELVEVELRow.AcceptChanges()
                End If
            End If
        Next
        ' Rows are deleted through a view filtered on the flag, and the deletions become final
        ' with the AcceptChanges below.
        Using sendedDeteltedView As New DataView(_Session.DataSet.tabDFBOPsSended, "CanBeDeleted=True", "", DataViewRowState.CurrentRows)
            For Each currentRowView As DataRowView In sendedDeteltedView
                currentRowView.Row.Delete()
            Next

        End Using

        _Session.DataSet.tabDFBOPsSended.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Runs an ordered chain of checks on one group; every later check is guarded by OPIsInvalid,
    ''' so only the first failure is recorded through SetInvalid. On success it leaves Sum,
    ''' BookingKey, BookingSign, SELVEVELObligoNr and, for key 60, DueToDate filled in for
    ''' TransformOPs.
    ''' </summary>
    Private Sub SetAddisonOpSellableStatus(ByVal AddisonOP As clsAddisonOP)
        Dim MyTargetCurrency As String = ""
        ' Never assigned: it holds the Date default and serves as the "no date" value for the
        ' sold, last-export and due-date comparisons below.
        Dim DueToDate As Date
        ' The OP's debtor number as the SELVEVEL debtors store it.
        Dim SELVEVELDebtorNo As Integer = clsUniversal.CutDebtorNo(AddisonOP.DebitorNo, _Addison.AddisonSettings.MandateSettingsRow.DebtorNoCutDirection)

        ' Starts out valid; each failing check below sets it back to False.
        AddisonOP.IsValid = True
        Dim OPIsInvalid As Boolean = False
        ' Row ID for checks that blame a single row; passing -1 to SetInvalid instead puts the
        ' description on every row.
        Dim OPInvalid_RowId As Integer = 0
        Dim OPInvalidDescription As String = ""
        ' Filled only from the include list; 0 means the obligo is looked up later by currency and
        ' document date.
        Dim SELVEVELObligoNr As Integer = 0
        If _Addison.AddisonSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
            ' OPHasBeenSold returns the export date of a single matching sent row, or the Date
            ' default when there are no matches or several, so any other value means the OP was
            ' sold before.
            Dim OPHasBeenSoldBefore As Date = OPHasBeenSold(AddisonOP)
            If OPHasBeenSoldBefore <> DueToDate Then
                OPIsInvalid = True
                AddisonOP.IsValid = False
                ' HasError False: this and the other exclusion-style reasons (#AS, sort key,
                ' include list, zero sum) are reported without the error flag, unlike the data
                ' faults further down.
                SetInvalid(AddisonOP, -1, "Der OP wurde am " & Format(OPHasBeenSoldBefore, "dd.MM.yyyy") & " bereits verkauft.", False)
            End If
        End If
        If OPIsInvalid = False Then
            ' A #AS anywhere in the posting text of any row excludes the whole group; the match is
            ' case-sensitive.
            If AddisonOP.OPRows.Where(Function(e) e.Buchungstext.Contains("#AS")).Count() > 0 Then
                OPIsInvalid = True
                SetInvalid(AddisonOP, -1, "OP per Kenner #AS ausgeschlossen", False)
                AddisonOP.IsValid = False
            End If
        End If
        ' An ExcludeAccountSortierschluessel of 0 or less turns this check off.
        If OPIsInvalid = False AndAlso _Addison.AddisonSettings.MandateSettingsRow.ExcludeAccountSortierschluessel > 0 Then
            For Each CurrentOProw In AddisonOP.OPRows
                ' Each row's account is looked up in the master data: a missing entry passes, a
                ' single entry with the excluded sort key excludes the group, and duplicate master
                ' data aborts the run with an exception.
                Dim foundRows As tabAddisonDebtorsRow() =
                            _Session.DataSet.tabAddisonDebtors.Select("KtoNr=" & CurrentOProw.OPKtoNr.ToString)
                If Not foundRows Is Nothing Then
                    If foundRows.Length = 1 Then
                        If foundRows(0).Sortierschluessel = _Addison.AddisonSettings.MandateSettingsRow.ExcludeAccountSortierschluessel Then
                            OPIsInvalid = True
                            OPInvalidDescription = "Die OP-Konto-Nr. " & foundRows(0).KtoNr.ToString & " ist von der Übertragung ausgeschlossen (S=" & _Addison.AddisonSettings.MandateSettingsRow.ExcludeAccountSortierschluessel.ToString & ")."
                            SetInvalid(AddisonOP, -1, OPInvalidDescription, False)
                            AddisonOP.IsValid = False
                        End If
                    End If
                    If foundRows.Length > 1 Then
                        Throw New ApplicationException("Mehrfach vorkommende Stammdaten für Debitor " & CurrentOProw.OPKtoNr.ToString)
                    End If
                End If
            Next
        End If

        ' A non-empty include list reverses the default, so the group is invalid until some row
        ' has its OPKtoNr or GegenKto in the list; for example, a list entry 4400 with obligo 3
        ' and a row with GegenKto 4400 make the group valid and fix its obligo at 3.
        If OPIsInvalid = False AndAlso _Session.DataSet.tabIncludedAccounts.Count > 0 Then
            OPIsInvalid = True
            For Each CurrentOPRow As tabAddisonOPRow In AddisonOP.OPRows
                For Each CurrentIncludedAccount As tabIncludedAccountsRow In _Session.DataSet.tabIncludedAccounts
                    If CurrentOPRow.OPKtoNr = CurrentIncludedAccount.IncludedAccountNo Then
                        OPIsInvalid = False
                    End If
                    If CurrentOPRow.GegenKto = CurrentIncludedAccount.IncludedAccountNo Then
                        OPIsInvalid = False
                    End If
                    If OPIsInvalid = False Then
                        ' The first matching include entry supplies the obligo; later rows and
                        ' entries are not consulted.
                        SELVEVELObligoNr = CurrentIncludedAccount.SELVEVELObligoNr
                        Exit For
                    End If
                Next
                If OPIsInvalid = False Then
                    Exit For
                End If
            Next
            If OPIsInvalid Then
                OPInvalidDescription = "Konten sind nicht in der Konteneinschlussliste"
                SetInvalid(AddisonOP, -1, OPInvalidDescription, False)
                AddisonOP.IsValid = False
            End If
        End If

        ' Knock list: a match on either the OP account or the counter account of any row excludes
        ' the group, and the description names the first match.
        If OPIsInvalid = False Then
            For Each CurrentOPRow As tabAddisonOPRow In AddisonOP.OPRows
                For Each CurrentKnockedAccount As tabKnockAccountsRow In _Session.DataSet.tabKnockAccounts
                    If CurrentOPRow.OPKtoNr = CurrentKnockedAccount.KnockAccountNo Then
                        OPIsInvalid = True
                        OPInvalid_RowId = CurrentOPRow.ID
                        OPInvalidDescription = "Die OP-Konto-Nr. " & CurrentKnockedAccount.KnockAccountNo.ToString & " ist von der Übertragung ausgeschlossen."
                        Exit For
                    End If
                    If CurrentOPRow.GegenKto = CurrentKnockedAccount.KnockAccountNo Then
                        OPIsInvalid = True
                        OPInvalid_RowId = CurrentOPRow.ID
                        OPInvalidDescription = "Die Gegenkonto-Nr. " & CurrentKnockedAccount.KnockAccountNo.ToString & " ist von der Übertragung ausgeschlossen."
                        Exit For
                    End If
                Next
                If OPIsInvalid Then
                    Exit For
                End If
            Next
            If OPIsInvalid Then
                SetInvalid(AddisonOP, -1, OPInvalidDescription, False)
                AddisonOP.IsValid = False
            End If
        End If
        ' With debtor export, every row's debtor must not be listed as not sellable. If it is in
        ' tabSELVEVELDebtors it must already have been exported; otherwise it must at least have
        ' master data in tabAddisonDebtors.
        If OPIsInvalid = False Then
            If _Addison.AddisonSettings.MandateSettingsRow.UseDebtorExport = True Then
                For Each currentRow In AddisonOP.OPRows
                    Dim DebtorContained As Boolean = False
                    ' A debtor already listed in tabNotSellableAddisonDebtors blocks every OP on
                    ' that account.
                    Using debitorView As New DataView(_Session.DataSet.tabNotSellableAddisonDebtors, "KtoNr=" & currentRow.OPKtoNr.ToString, "", DataViewRowState.CurrentRows)
                        If Not debitorView Is Nothing Then
                            If debitorView.Count > 0 Then
                                DebtorContained = True
                                OPIsInvalid = True
                                OPInvalid_RowId = currentRow.ID
                                OPInvalidDescription = "Stammdaten für Debitoren-Nr. " & currentRow.OPKtoNr.ToString & " sind fehlerhaft."
                            End If
                        End If
                    End Using
                    If OPIsInvalid = False Then
                        ' tabSELVEVELDebtors is keyed by the cut number, so OPKtoNr is cut first;
                        ' a found debtor whose LastExportDate is still the Date default has not
                        ' been transmitted yet and blocks the OP.
                        Using currentDebtorView As New DataView(_Session.DataSet.tabSELVEVELDebtors, "KtoNr=" & clsUniversal.CutDebtorNo(currentRow.OPKtoNr, _Addison.AddisonSettings.MandateSettingsRow.DebtorNoCutDirection).ToString, "", DataViewRowState.CurrentRows)
                            If currentDebtorView IsNot Nothing AndAlso currentDebtorView.Count > 0 Then
                                Dim currentDebitor As tabSELVEVELDebtorsRow = currentDebtorView.Item(0).Row
                                DebtorContained = True
                                If currentDebitor.LastExportDate = DueToDate Then
                                    OPIsInvalid = True
                                    OPInvalid_RowId = currentRow.ID
                                    OPInvalidDescription = "Für die Debitoren-Nr. " & currentRow.OPKtoNr.ToString & " wurden die Stammdaten noch nicht an SELVEVEL übermittelt."
                                End If
                            End If
                        End Using
                    End If
                    ' Only a debtor found in neither table has to have master data in
                    ' tabAddisonDebtors, which is checked under the uncut number.
                    If OPIsInvalid = False And DebtorContained = False Then
                        Using AddisonDebitorView As New DataView(_Session.DataSet.tabAddisonDebtors, "KtoNr=" & currentRow.OPKtoNr.ToString, "", DataViewRowState.CurrentRows)
                            If AddisonDebitorView Is Nothing Then
                                OPIsInvalid = True
                                OPInvalid_RowId = currentRow.ID
                                OPInvalidDescription = "Für die Debitoren-Nr. " & currentRow.OPKtoNr.ToString & " sind keine Stammdaten vorhanden."
                            ElseIf AddisonDebitorView.Count <= 0 Then
                                OPIsInvalid = True
                                OPInvalid_RowId = currentRow.ID
                                OPInvalidDescription = "Für die Debitoren-Nr. " & currentRow.OPKtoNr.ToString & " sind keine Stammdaten vorhanden."
                            End If
                        End Using
                    End If
                    If OPIsInvalid Then
                        Exit For
                    End If
                Next
                If OPIsInvalid Then
                    SetInvalid(AddisonOP, -1, OPInvalidDescription, True)
                    AddisonOP.IsValid = False
                End If
            End If
        End If

        If OPIsInvalid = False Then
            ' Comfort factoring requires the counter account of every row to be a revenue account,
            ' and a single row without one invalidates the group; a match also sets the target
            ' currency to EUR, the only value this method ever gives it.
            If _Addison.AddisonSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
                For Each currentRow In AddisonOP.OPRows
                    Dim ContainsRevenueAccount As Boolean = False
                    For Each currentRevenueAccount As tabRevenueAccountsRow In _Session.DataSet.tabRevenueAccounts
                        If currentRow.GegenKto = currentRevenueAccount.RevAccountNo Then
                            If MyTargetCurrency = "" Then
                                MyTargetCurrency = "EUR"
                            End If
                            ContainsRevenueAccount = True
                        End If
                    Next
                    If ContainsRevenueAccount = False Then
                        OPIsInvalid = True
                        Exit For
                    End If
                Next
                If OPIsInvalid Then
                    SetInvalid(AddisonOP, -1, "OP hat Buchungen ohne Erlöskonto.", True)
                    AddisonOP.IsValid = False
                End If

            End If
        End If

        ' Cooperative factoring accepts a counter account that is a revenue, bank or cash account,
        ' or the ScontoAccount when that is above 0. The first row matching none of these ends the
        ' loop and is named in the description; for example, rows booked against a revenue and a
        ' bank account both pass, and the currency becomes EUR.
        If _Addison.AddisonSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 0 AndAlso OPIsInvalid = False Then
            For Each currentRow In AddisonOP.OPRows
                OPIsInvalid = True
                For Each currentRevenueAccount As tabRevenueAccountsRow In _Session.DataSet.tabRevenueAccounts
                    If currentRow.GegenKto = currentRevenueAccount.RevAccountNo Then
                        If MyTargetCurrency = "" Then
                            MyTargetCurrency = "EUR"
                        End If
                        OPIsInvalid = False
                        Exit For
                    End If
                Next
                If OPIsInvalid Then
                    For Each currentBankAccount As tabBankAccountsRow In _Session.DataSet.tabBankAccounts
                        If currentRow.GegenKto = currentBankAccount.BankAccountNo Then
                            OPIsInvalid = False
                            Exit For
                        End If
                    Next
                End If
                If OPIsInvalid Then
                    For Each currentCashAccount As tabCashAccountsRow In _Session.DataSet.tabCashAccounts
                        If currentRow.GegenKto = currentCashAccount.CashAccountNo Then
                            OPIsInvalid = False
                            Exit For
                        End If
                    Next
                End If
                If OPIsInvalid AndAlso _Addison.AddisonSettings.MandateSettingsRow.ScontoAccount > 0 Then
                    If currentRow.GegenKto = _Addison.AddisonSettings.MandateSettingsRow.ScontoAccount Then
                        OPIsInvalid = False
                    End If
                End If
                If OPIsInvalid = False Then
                    If MyTargetCurrency = "" Then
                        MyTargetCurrency = "EUR"
                    End If
                End If
                If OPIsInvalid Then
                    OPInvalidDescription = "Gegenkonto " & currentRow.GegenKto.ToString & " ist unbekannt. Geschäftsvorfall kann nicht ermittelt werden."
                    Exit For
                End If
            Next
            If OPIsInvalid Then
                SetInvalid(AddisonOP, -1, OPInvalidDescription, True)
                AddisonOP.IsValid = False
            End If
        End If
        ' The signed sum of all rows. A group that nets to 0, such as an invoice of 100 and a
        ' payment of -100, is dropped as settled; otherwise the sum is kept for key selection and
        ' the transferred amount.
        If OPIsInvalid = False Then
            Dim OPSum As Decimal = 0
            For Each currentRow In AddisonOP.OPRows
                OPSum += currentRow.Betrag
            Next
            If OPSum = 0 Then
                OPIsInvalid = True
                SetInvalid(AddisonOP, -1, "Summe des OP = 0", False)
                AddisonOP.IsValid = False
            Else
                AddisonOP.Sum = OPSum
            End If
        End If
        If OPIsInvalid = False Then
            Dim NewDocNo As String = ""
            For Each currentRow In AddisonOP.OPRows
                ' BelegNr is not trimmed here, so only an empty string or exactly "0" fails, and
                ' this check reports the offending row only.
                If currentRow.BelegNr.Length = 0 Or currentRow.BelegNr = "0" Then
                    OPInvalidDescription = "Rechnungs-Nr. leer oder 0!"
                    OPInvalid_RowId = currentRow.ID
                    OPIsInvalid = True
                    Exit For
                End If
            Next
            If OPIsInvalid = False Then
                If NewDocNo.Length > 0 Then AddisonOP.DocNo = NewDocNo
            End If
            If OPIsInvalid Then
                SetInvalid(AddisonOP, OPInvalid_RowId, OPInvalidDescription, True)
                AddisonOP.IsValid = False
            End If
        End If
        Dim keyResult As New SELVEVEL.GetSELVEVELBookingKeyResult
        If OPIsInvalid = False Then
            Select Case _Addison.AddisonSettings.MandateSettingsRow.SELVEVELFactoringTypeID
                Case 0
                    keyResult = GetBookingKey_CooperativeFactoring(AddisonOP)
                Case 1
                    keyResult = GetBookingKey_ComfortFactoring(AddisonOP)
            End Select
            ' A key of 0 means the key function found no usable counter account, and its Errortext
            ' names that account.
            If keyResult.BookingKey = 0 Then
                OPIsInvalid = True
                AddisonOP.IsValid = False
                SetInvalid(AddisonOP, -1, keyResult.Errortext, True)
            End If
            ' For cooperative factoring, key 60 needs a sum of 0 or more and key 65 a sum of 0 or
            ' less; a sum on the wrong side is reported as overpaid.
            If _Addison.AddisonSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 0 AndAlso OPIsInvalid = False Then
                Select Case keyResult.BookingKey
                    Case 60
                        If AddisonOP.Sum >= 0 Then
                        Else
                            OPIsInvalid = True
                            AddisonOP.IsValid = False
                            SetInvalid(AddisonOP, -1, "Die Rechnung wurde überbezahlt.", True)
                        End If
                    Case 65
                        If AddisonOP.Sum > 0 Then
                            OPIsInvalid = True
                            AddisonOP.IsValid = False
                            SetInvalid(AddisonOP, -1, "Die Gutschrift  wurde überbezahlt.", True)
                        End If
                    Case Else

                End Select
            End If
        End If
        ' Assigned only on success, because the setters throw for keys other than 10, 20, 60 and
        ' 65 and for signs other than + and -, and the comfort function returns an empty sign when
        ' it finds no key.
        If OPIsInvalid = False Then
            AddisonOP.BookingKey = keyResult.BookingKey
            AddisonOP.BookingSign = keyResult.Sign
        End If
        ' The currency stays empty when neither revenue-account check ran, for example for a
        ' factoring type other than 0 or 1.
        If OPIsInvalid = False AndAlso MyTargetCurrency = "" Then
            OPIsInvalid = True
            AddisonOP.IsValid = False
            SetInvalid(AddisonOP, -1, "Die Obligo-Währung des OP´s konnte nicht ermittelt werden!", True)
        End If
        If OPIsInvalid = False Then
            If SELVEVELObligoNr <> 0 Then
                AddisonOP.SELVEVELObligoNr = SELVEVELObligoNr
            End If
            If SELVEVELObligoNr = 0 Then
                ' Candidates are the obligos whose currency matches case-insensitively after
                ' trimming and whose OPFrom to OPTo range, inclusive at both ends, contains the
                ' document date.
                Dim foundSELVEVELObligos As List(Of tabSELVEVELObligosRow) = _Session.DataSet.tabSELVEVELObligos.Where(Function(row) row.CurrencyCode.ToLower.Trim = MyTargetCurrency.ToLower AndAlso (AddisonOP.DocDate >= row.OPFrom And AddisonOP.DocDate <= row.OPTo)).ToList
                If foundSELVEVELObligos Is Nothing OrElse foundSELVEVELObligos.Count = 0 Then
                    OPIsInvalid = True
                    AddisonOP.IsValid = False
                    SetInvalid(AddisonOP, -1, "Für die Währung " & MyTargetCurrency & " fehlt ein gültiges Obligo.", True)
                End If
                ' Exactly one candidate is used directly.
                If foundSELVEVELObligos IsNot Nothing AndAlso foundSELVEVELObligos.Count = 1 Then
                    AddisonOP.SELVEVELObligoNr = foundSELVEVELObligos(0).SELVEVELObligoNr
                End If
                ' With several candidates the group stays invalid unless debtor export is on,
                ' exactly one debtor row with the cut number carries a non-zero obligo, and
                ' exactly one candidate has that obligo. For example, candidates 5 and 6 with a
                ' debtor obligo of 6 resolve to 6, while a debtor obligo of 7 leaves the group
                ' invalid.
                If foundSELVEVELObligos IsNot Nothing AndAlso foundSELVEVELObligos.Count > 1 Then
                    OPIsInvalid = True
                    If _Addison.AddisonSettings.MandateSettingsRow.UseDebtorExport Then
                        Dim foundSELVEVELDebitor As List(Of tabSELVEVELDebtorsRow) = _Session.DataSet.tabSELVEVELDebtors.Where(Function(row) row.KtoNr = SELVEVELDebtorNo AndAlso row.SELVEVELObligoNr <> 0).ToList
                        If foundSELVEVELDebitor IsNot Nothing AndAlso foundSELVEVELDebitor.Count = 1 Then
                            Dim foundSELVEVELObligos2 As List(Of tabSELVEVELObligosRow) = foundSELVEVELObligos.Where(Function(row) row.SELVEVELObligoNr = foundSELVEVELDebitor(0).SELVEVELObligoNr).ToList
                            If foundSELVEVELObligos2 IsNot Nothing AndAlso foundSELVEVELObligos2.Count = 1 Then
                                AddisonOP.SELVEVELObligoNr = foundSELVEVELObligos2(0).SELVEVELObligoNr
                                OPIsInvalid = False
                            End If
                        End If
                    End If
                    If OPIsInvalid = True Then
                        AddisonOP.IsValid = False
                        SetInvalid(AddisonOP, -1, "Für den OP konnte kein Obligo ermittelt werden (mehrere Obligos vorhanden!)", True)
                    End If
                End If
            End If
        End If
        ' A debtor row carrying the OP's obligo must exist, and the OP's own debtor row among them
        ' must already have been exported.
        If OPIsInvalid = False AndAlso _Addison.AddisonSettings.MandateSettingsRow.UseDebtorExport Then
            Using foundDebitor As New DataView(_Session.DataSet.tabSELVEVELDebtors, "SELVEVELObligoNr=" & AddisonOP.SELVEVELObligoNr.ToString, "", DataViewRowState.CurrentRows)
                If foundDebitor.Count = 0 Then
                    OPIsInvalid = True
                    AddisonOP.IsValid = False
                    SetInvalid(AddisonOP, -1, "Debitor mit Obligo für Obligo-Nr." & AddisonOP.SELVEVELObligoNr.ToString & " fehlt.", True)
                ElseIf foundDebitor.Cast(Of DataRowView).Select(Function(v) CType(v.Row, tabSELVEVELDebtorsRow)).Any(Function(row) row.KtoNr = SELVEVELDebtorNo AndAlso row.LastExportDate = DueToDate) Then
                    OPIsInvalid = True
                    AddisonOP.IsValid = False
                    SetInvalid(AddisonOP, -1, "Für die Debitoren-Nr. " & AddisonOP.DebitorNo.ToString &
                               " (Obligo " & AddisonOP.SELVEVELObligoNr.ToString & ") wurden die Stammdaten noch nicht an SELVEVEL übermittelt.", True)
                End If

            End Using
        End If

        If OPIsInvalid = False Then
            ' Only key 60 needs a due date. The first row whose Faelligkeitsdatum is not the Date
            ' default supplies it, so rows with dates [unset, D2, D3] give D2, and a group with no
            ' set dates becomes invalid.
            If AddisonOP.BookingKey = 60 Then
                AddisonOP.DueToDate = DueToDate
                For Each currentRow In AddisonOP.OPRows
                    If currentRow.Faelligkeitsdatum <> DueToDate Then
                        AddisonOP.DueToDate = currentRow.Faelligkeitsdatum
                        Exit For
                    End If
                Next
                If AddisonOP.DueToDate = DueToDate Then
                    OPIsInvalid = True
                    AddisonOP.IsValid = False
                    SetInvalid(AddisonOP, -1, "Fälligkeitsdatum fehlt!", True)
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies every row of the group into tabNotSellableAddisonOps column by column, matched by
    ''' name. ID keeps the new row's own value, HasError comes from the argument, and Description is
    ''' filled only on the row whose ID equals InValidRowID, or on all rows when it is -1. Every
    ''' other target column has to exist in tabAddisonOP, since DataRow.Item throws for an unknown
    ''' column name.
    ''' </summary>
    Friend Sub SetInvalid(ByVal AddisonOP As clsAddisonOP,
                          ByVal InValidRowID As Integer,
                          ByVal InvalidDescription As String,
                          ByVal HasError As Boolean)
        For Each CurrentRow As tabAddisonOPRow In AddisonOP.OPRows
            Dim newNotSellableAddisonOpRow As tabNotSellableAddisonOpsRow = _Session.DataSet.tabNotSellableAddisonOps.NewtabNotSellableAddisonOpsRow
            For Each currentColumn As DataColumn In _Session.DataSet.tabNotSellableAddisonOps.Columns
                Select Case currentColumn.ColumnName
                    Case "ID"
                    Case "Description"
                        If CurrentRow.ID = InValidRowID Or InValidRowID = -1 Then
                            newNotSellableAddisonOpRow.Description = InvalidDescription
                        End If
                    Case "HasError"
                        newNotSellableAddisonOpRow.HasError = HasError
                    Case Else
                        newNotSellableAddisonOpRow.Item(currentColumn.ColumnName) = CurrentRow.Item(currentColumn.ColumnName)
                End Select
            Next
            _Session.DataSet.tabNotSellableAddisonOps.AddtabNotSellableAddisonOpsRow(newNotSellableAddisonOpRow)
            ' Each new row is accepted at once, so not-sellable OP rows are in the Unchanged state
            ' as soon as they are added.
            newNotSellableAddisonOpRow.AcceptChanges()
        Next
    End Sub

    ''' <summary>
    ''' Chooses the key from the sign of Sum and the counter account of the first row only. Revenue
    ''' gives 60 for S (Sum 0 or more) and 65 for H; bank, cash or the ScontoAccount give 10 for H
    ''' and 20 for S; anything else gives 0 with an error text, and Sign stays +. For example, Sum
    ''' -150 with a first row booked against a bank account gives 10.
    ''' </summary>
    Private Function GetBookingKey_CooperativeFactoring(ByVal AddisonOP As clsAddisonOP) As SELVEVEL.GetSELVEVELBookingKeyResult
        Dim returnValue As New SELVEVEL.GetSELVEVELBookingKeyResult
        returnValue.BookingKey = 0
        returnValue.Sign = "+"
        returnValue.Errortext = ""
        Dim myBK As Integer = 0
        Dim myErrortext As String = ""
        If AddisonOP.OPRows IsNot Nothing And AddisonOP.OPRows.Count > 0 Then
            Dim myValid As Boolean = True
            Dim mySign As String = "S"
            If AddisonOP.Sum < 0 Then
                mySign = "H"
            End If
            Dim RevenueAccountFound As Boolean = False
            For Each currentRevenueRow In _Session.DataSet.tabRevenueAccounts
                If AddisonOP.OPRows(0).GegenKto = currentRevenueRow.RevAccountNo Then
                    RevenueAccountFound = True
                    Exit For
                End If
            Next
            If RevenueAccountFound = False Then
                myValid = False
            End If
            If myValid = True Then
                Select Case mySign
                    Case "S"
                        myBK = 60
                    Case "H"
                        myBK = 65
                End Select
            End If
            ' Reached only when the first counter account is not a revenue account.
            If myBK = 0 Then
                ' Gegenkonto auf Bank prüfen
                myValid = True
                RevenueAccountFound = False
                For Each currentBankAccountRow In _Session.DataSet.tabBankAccounts
                    If AddisonOP.OPRows(0).GegenKto = currentBankAccountRow.BankAccountNo Then
                        RevenueAccountFound = True
                        Exit For
                    End If
                Next
                If RevenueAccountFound = False Then
                    For Each currentCashAccountRow In _Session.DataSet.tabCashAccounts
                        If AddisonOP.OPRows(0).GegenKto = currentCashAccountRow.CashAccountNo Then
                            RevenueAccountFound = True
                            Exit For
                        End If
                    Next
                End If
                ' A ScontoAccount of 0 means no discount account is configured, so it cannot match
                ' here.
                If _Addison.AddisonSettings.MandateSettingsRow.ScontoAccount <> 0 Then
                    If AddisonOP.OPRows(0).GegenKto = _Addison.AddisonSettings.MandateSettingsRow.ScontoAccount Then
                        RevenueAccountFound = True
                    End If
                End If
                If RevenueAccountFound = False Then
                    myValid = False
                End If
                If myValid = True Then
                    Select Case mySign
                        Case "H"
                            myBK = 10
                        Case "S"
                            myBK = 20
                    End Select
                End If
            End If
            If myBK = 0 Then
                myErrortext = "Buchungsschlüssel konnte nicht ermittelt werden. Das Konto " & AddisonOP.OPRows(0).GegenKto.ToString & " ist unbekannt."
            End If
            returnValue.BookingKey = myBK
            returnValue.Errortext = myErrortext
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Requires the first row's counter account to be a revenue account, then picks 60 or 65 from
    ''' the sign of Sum and the first two characters of the trimmed, upper-cased posting text. S
    ''' (Sum 0 or more) gives - with 65 for GS, else 60; H gives + with 65 for GS or when
    ''' BookStornosAlwaysAsCreditItem is on, else 60. For example, Sum 200 with the text "gs
    ''' Korrektur" gives 65 and -.
    ''' </summary>
    Private Function GetBookingKey_ComfortFactoring(ByVal AddisonOP As clsAddisonOP) As SELVEVEL.GetSELVEVELBookingKeyResult
        Dim returnValue As New SELVEVEL.GetSELVEVELBookingKeyResult
        returnValue.BookingKey = 0
        returnValue.Sign = "+"
        returnValue.Errortext = ""
        Dim myBK As Integer = 0
        Dim mySign As String = ""
        Dim myErrortext As String = ""
        If AddisonOP.OPRows IsNot Nothing And AddisonOP.OPRows.Count > 0 Then
            Dim myValid As Boolean = True
            Dim SollHaben As String = "S"
            If AddisonOP.Sum < 0 Then
                SollHaben = "H"
            End If

            Dim RevenueAccountFound As Boolean = False
            For Each currentRevenueRow In _Session.DataSet.tabRevenueAccounts
                If AddisonOP.OPRows(0).GegenKto = currentRevenueRow.RevAccountNo Then
                    RevenueAccountFound = True
                    Exit For
                End If
            Next
            If RevenueAccountFound = False Then
                myValid = False
            End If
            If myValid = True Then
                Dim myBuchungstext As String = ""
                ' Texts shorter than two characters after trimming leave myBuchungstext empty,
                ' which never equals GS.
                If (AddisonOP.OPRows(0).Buchungstext.Trim.Length >= 2) Then
                    myBuchungstext = AddisonOP.OPRows(0).Buchungstext.Trim.Substring(0, 2).ToUpper
                End If
                Select Case SollHaben
                    Case "S"
                        If myBuchungstext = "GS" Then
                            myBK = 65
                            mySign = "-"
                        Else
                            myBK = 60
                            mySign = "-"
                        End If
                    Case "H"
                        If _Addison.AddisonSettings.MandateSettingsRow.BookStornosAlwaysAsCreditItem Then
                            myBK = 65
                            mySign = "+"
                        Else
                            If myBuchungstext = "GS" Then
                                myBK = 65
                                mySign = "+"
                            Else
                                myBK = 60
                                mySign = "+"
                            End If
                        End If
                End Select
            End If
            If myBK = 0 Then
                myErrortext = "Buchungsschlüssel konnte nicht ermittelt werden. Das Konto " & AddisonOP.OPRows(0).GegenKto.ToString & " ist unbekannt."
            End If
            returnValue.BookingKey = myBK
            returnValue.Errortext = myErrortext
            ' When no key was found mySign is empty, and SetAddisonOpSellableStatus then marks the
            ' group invalid before any sign is assigned.
            returnValue.Sign = mySign
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Trims the number, keeps only its digits when FitFibuOPNr is set, and then keeps the last 9
    ''' characters. For example, RE-12/0001234567 with FitFibuOPNr becomes 120001234567 and then
    ''' 001234567; without the setting, ABCDEFGHIJK becomes CDEFGHIJK.
    ''' </summary>
    Private Function FitAddisonOpNr(ByVal AddisonOPNr As String) As String
        Dim myNewAddisonOpNr As String = AddisonOPNr.Trim
        If AddisonOPNr.Length > 0 Then
            If _Addison.AddisonSettings.MandateSettingsRow.FitFibuOPNr Then
                myNewAddisonOpNr = ""
                ' Loops over the untrimmed input; the whitespace that trimming removes is not a
                ' digit, so the result is the same.
                For i = 0 To AddisonOPNr.Length - 1
                    Dim myChar As Char = Convert.ToChar(AddisonOPNr.Substring(i, 1))
                    If myChar >= "0" And myChar <= "9" Then
                        myNewAddisonOpNr &= myChar
                    End If
                Next
            End If
        End If
        If myNewAddisonOpNr.Length > 9 Then
            myNewAddisonOpNr = myNewAddisonOpNr.Substring(myNewAddisonOpNr.Length - 9, 9)
        End If
        Return myNewAddisonOpNr
    End Function
    ''' <summary>
    ''' Returns the SELVEVELExportDate of the single sent row with the same debtor number, document
    ''' date and original document number, or the Date default when there is no match or more than
    ''' one.
    ''' </summary>
    Private Function OPHasBeenSold(ByVal AddisonOP As clsAddisonOP) As Date
        Dim myReturnDate As Date
        ' Apostrophes in the document number are doubled so it stays a single RowFilter string
        ' literal.
        Dim myFilter As String = "DebitorenKontoNr = " & AddisonOP.DebitorNo.ToString &
                                  " AND Beleg_Datum=" & dekodiUniversal.DateTime.SqlDate(AddisonOP.DocDate, False) &
                                  " AND Beleg_Nr_Original='" & Replace(AddisonOP.DocNo.ToString, "'", "''") & "'"
        Using foundSendedOPsView As New DataView(_Session.DataSet.tabDFBOPsSended, myFilter, "", DataViewRowState.CurrentRows)
            If foundSendedOPsView.Count = 1 Then
                myReturnDate = CType(foundSendedOPsView.Item(0).Row, tabDFBOPsSendedRow).SELVEVELExportDate
            End If
        End Using
        Return myReturnDate
    End Function
    ''' <summary>
    ''' Builds tabSELVEVELDebtors from the Addison master data. Debtors excluded by include list,
    ''' knock list or sort key, or with missing fields, go to tabNotSellableAddisonDebtors. New
    ''' debtors are added, known ones are updated and flagged field by field.
    ''' </summary>
    Friend Sub TransformDebtors()
        ' Never assigned: the Date default marks a debtor row as waiting for export, and myFilter
        ' below is built from it.
        Dim SELVEVELExportDate As Date
        If _Addison.AddisonSettings.MandateSettingsRow.UseDebtorExport = True Then
            _Session.SELVEVEL.SELVEVELDebtors.CleanUPDFBDebtors()
            Dim mySELVEVELObligono As Integer = 0
            ' Only a single obligo row is unambiguous; with none or several, new debtors get
            ' obligo 0.
            If _Session.DataSet.tabSELVEVELObligos.Rows.Count = 1 Then
                mySELVEVELObligono = CType(_Session.DataSet.tabSELVEVELObligos.Rows(0), tabSELVEVELObligosRow).SELVEVELObligoNr
            End If
            Dim myFilter As String = dekodiUniversal.DateTime.SqlDate(SELVEVELExportDate, False)
            Dim foundAddisonDebtors As New List(Of Integer)
            For Each currentAddisonDebtorRow As tabAddisonDebtorsRow In _Session.DataSet.tabAddisonDebtors
                Dim InvalidCount As Integer = 0
                Dim InvalidDescription As String = ""
                Dim IsInvalid As Boolean = False
                Dim myLandCode As String = ""
                Dim InvalidItemNo As Integer = 0
                foundAddisonDebtors.Add(currentAddisonDebtorRow.KtoNr)
                ' Tabelle IncludeAccount prüfen => wenn Tabelle nicht leer UND der Debitor ist nicht enthalten
                ' dann als Invalid markieren und nicht weiter prüfen!!!!
                If _Session.DataSet.tabIncludedAccounts.Count > 0 Then
                    Using foundIncludedDebitor As New DataView(_Session.DataSet.tabIncludedAccounts, "IncludedAccountNo=" & currentAddisonDebtorRow.KtoNr.ToString.Trim, "", DataViewRowState.CurrentRows)
                        If foundIncludedDebitor.Count = 0 Then
                            InvalidCount += 1
                            InvalidDescription = "Der Debitor " & currentAddisonDebtorRow.KtoNr.ToString & " wurde nicht eingeschlosen."
                            InvalidItemNo = currentAddisonDebtorRow.KtoNr
                        End If
                    End Using
                End If

                If InvalidCount = 0 Then
                    Using foundKnockedDebitor As New DataView(_Session.DataSet.tabKnockAccounts, "KnockAccountNo=" & currentAddisonDebtorRow.KtoNr.ToString.Trim, "", DataViewRowState.CurrentRows)
                        If Not foundKnockedDebitor Is Nothing AndAlso foundKnockedDebitor.Count > 0 Then
                            InvalidCount += 1
                            InvalidDescription = "Der Debitor " & currentAddisonDebtorRow.KtoNr.ToString & " wurde ausgeschlossen."
                            InvalidItemNo = currentAddisonDebtorRow.KtoNr
                        End If
                    End Using
                End If
                ' Include list, knock list and sort key are checked in that order; the first hit
                ' sets InvalidItemNo and skips the rest, including the field checks.
                If InvalidCount = 0 AndAlso
                   _Addison.AddisonSettings.MandateSettingsRow.ExcludeAccountSortierschluessel > 0 AndAlso
                   currentAddisonDebtorRow.Sortierschluessel = _Addison.AddisonSettings.MandateSettingsRow.ExcludeAccountSortierschluessel Then
                    InvalidCount += 1
                    InvalidDescription = "Der Debitor " & currentAddisonDebtorRow.KtoNr.ToString & " wurde ausgeschlossen (S)."
                    InvalidItemNo = currentAddisonDebtorRow.KtoNr
                End If
                ' An excluded debtor still waiting for export is removed from tabSELVEVELDebtors;
                ' more than one such row aborts.
                If InvalidItemNo > 0 Then
                    Using deletedDebitor As New DataView(_Session.DataSet.tabSELVEVELDebtors, "LastExportDate=" & myFilter & " AND KtoNr=" & InvalidItemNo.ToString, "", DataViewRowState.CurrentRows)
                        If deletedDebitor.Count = 1 Then
                            CType(deletedDebitor(0).Row, tabSELVEVELDebtorsRow).Delete()
                            _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
                        End If
                        If deletedDebitor.Count > 1 Then
                            Throw New ApplicationException("SELVEVEL-Debitoren-Nr. mehrfach vorhanden:" & InvalidItemNo.ToString)
                        End If
                    End Using
                End If
                ' The field checks collect every missing field into one text, so an empty Strasse
                ' and PLZ give "Strasse, PLZ fehlen."; IsInvalid marks these as errors, unlike the
                ' exclusions above.
                If InvalidCount = 0 Then
                    If currentAddisonDebtorRow.Name1.Trim.Length = 0 Then
                        InvalidCount += 1
                        InvalidDescription = "Name1"
                        IsInvalid = True
                    End If
                    If currentAddisonDebtorRow.Strasse.Trim.Length = 0 Then
                        InvalidDescription = AddInvalidDescription(InvalidDescription, "Strasse")
                        InvalidCount += 1
                        IsInvalid = True
                    End If
                    If currentAddisonDebtorRow.Ort.Trim.Length = 0 Then
                        InvalidDescription = AddInvalidDescription(InvalidDescription, "Ort")
                        InvalidCount += 1
                        IsInvalid = True
                    End If
                    If currentAddisonDebtorRow.PLZ.Trim.Length = 0 Then
                        InvalidDescription = AddInvalidDescription(InvalidDescription, "PLZ")
                        InvalidCount += 1
                        IsInvalid = True
                    End If
                    If currentAddisonDebtorRow.Land.Trim.ToUpper.Trim.Length = 0 Then
                        InvalidDescription = AddInvalidDescription(InvalidDescription, "Land")
                        InvalidCount += 1
                        IsInvalid = True
                    End If
                    If InvalidCount = 1 Then
                        InvalidDescription &= " fehlt."
                    End If
                    If InvalidCount > 1 Then
                        InvalidDescription &= " fehlen."
                    End If
                    ' A Land value longer than two characters has to resolve through the country
                    ' list to a two-letter code; values of one or two characters are used as they
                    ' are.
                    If currentAddisonDebtorRow.Land.Trim.Length > 2 Then
                        Dim foundCountry As dekodiUniversal.Countries.Country = _Countries.FindByCountryCode(currentAddisonDebtorRow.Land.Trim)
                        If foundCountry Is Nothing Then
                            InvalidDescription &= "Land " & currentAddisonDebtorRow.Land & " konnte nicht umgeschlüsselt werden." & vbCrLf & "Bitte verständigen Sie die Beispielsoft-Kundenbetreuung"
                            InvalidCount += 1
                            IsInvalid = True
                        Else
                            myLandCode = foundCountry.CountryIsoCode3166Alpha2
                        End If
                    End If
                End If
                ' Excluded and incomplete debtors both go to the not-sellable table, and HasError
                ' is set only for missing or unmapped fields.
                If InvalidCount >= 1 Then
                    Dim myInvalidCustomerRow As tabNotSellableAddisonDebtorsRow = _Session.DataSet.tabNotSellableAddisonDebtors.NewtabNotSellableAddisonDebtorsRow
                    myInvalidCustomerRow.KtoNr = currentAddisonDebtorRow.KtoNr
                    myInvalidCustomerRow.Kurzbezeichnung = currentAddisonDebtorRow.Kurzbezeichnung
                    myInvalidCustomerRow.Langbezeichnung = currentAddisonDebtorRow.Langbezeichnung
                    myInvalidCustomerRow.Name1 = currentAddisonDebtorRow.Name1
                    myInvalidCustomerRow.Name2 = currentAddisonDebtorRow.Name2
                    myInvalidCustomerRow.Strasse = currentAddisonDebtorRow.Strasse
                    myInvalidCustomerRow.PLZ = currentAddisonDebtorRow.PLZ
                    myInvalidCustomerRow.Ort = currentAddisonDebtorRow.Ort
                    myInvalidCustomerRow.USTID = currentAddisonDebtorRow.USTID
                    myInvalidCustomerRow.Sortierschluessel = currentAddisonDebtorRow.Sortierschluessel
                    myInvalidCustomerRow.Kreditlimit = currentAddisonDebtorRow.Kreditlimit
                    myInvalidCustomerRow.HasError = IsInvalid
                    myInvalidCustomerRow.Description = InvalidDescription
                    _Session.DataSet.tabNotSellableAddisonDebtors.Rows.Add(myInvalidCustomerRow)
                    myInvalidCustomerRow.AcceptChanges()
                End If

                ' Text fields are trimmed and cut to 30 characters, Ort only after the PLZ merge
                ' below.
                If InvalidCount = 0 Then
                    Dim myNewDebitor As tabSELVEVELDebtorsRow = _Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow
                    With myNewDebitor
                        ' KtoNr holds the cut number, the form used to match OPs and existing
                        ' rows.
                        .KtoNr = clsUniversal.CutDebtorNo(currentAddisonDebtorRow.KtoNr, _Addison.AddisonSettings.MandateSettingsRow.DebtorNoCutDirection)
                        .SELVEVELObligoNr = mySELVEVELObligono
                        .Name = currentAddisonDebtorRow.Name1.Trim
                        If .Name.Length > 30 Then
                            .Name = .Name.Substring(0, 30)
                        End If
                        .Name2 = currentAddisonDebtorRow.Name2.Trim
                        If .Name2.Length > 30 Then
                            .Name2 = .Name2.Substring(0, 30)
                        End If
                        .Strasse = currentAddisonDebtorRow.Strasse.Trim
                        If .Strasse.Length > 30 Then
                            .Strasse = .Strasse.Substring(0, 30)
                        End If
                        .Ort = currentAddisonDebtorRow.Ort.Trim
                        .PLZ = currentAddisonDebtorRow.PLZ
                        ' PLZ stays in its own field only when it parses as an integer up to
                        ' 99999; any other value, such as A-1010, is put in front of Ort and PLZ
                        ' is cleared.
                        Dim myPLZisValid As Boolean = True
                        Dim myPLzTest As Integer = 0
                        If Integer.TryParse(currentAddisonDebtorRow.PLZ, myPLzTest) Then
                            If myPLzTest <= 99999 Then
                                myPLZisValid = False
                            End If
                        End If
                        If myPLZisValid = True Then
                            .Ort = .PLZ.Trim & " " & .Ort
                            .PLZ = ""
                        End If
                        If .Ort.Length > 30 Then
                            .Ort = .Ort.Substring(0, 30)
                        End If
                        .Land = currentAddisonDebtorRow.Land.Trim
                        If myLandCode <> "" Then
                            .Land = myLandCode
                        End If
                        ' D and DE are stored as an empty Land.
                        If .Land = "D" Or .Land = "DE" Then
                            .Land = ""
                        End If
                        .UStIdentNo = currentAddisonDebtorRow.USTID.Trim
                        .NettoTage = 0
                        .LimitWunsch = currentAddisonDebtorRow.Kreditlimit
                        ' Without UseBookkeepingSystemLimit, every new debtor gets the mandate's
                        ' default limit instead of its Kreditlimit.
                        If _Addison.AddisonSettings.MandateSettingsRow.UseBookkeepingSystemLimit = False Then
                            .LimitWunsch = _Addison.AddisonSettings.MandateSettingsRow.SELVEVELDebtorDefaultLimit
                        End If
                        .LimitUeberwachung = 0
                        .LastExportDate = SELVEVELExportDate
                        .Description = "Neuer Debitor"
                        .Reworked = False
                        .IsNew = True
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

                        ' With AutoAcceptDebtorDataChanges set, the row starts out already
                        ' reworked.
                        If _Addison.AddisonSettings.MandateSettingsRow.AutoAcceptDebtorDataChanges Then
                            .Reworked = True
                        End If

                    End With
                    Dim IsChanged As Boolean = False
                    ' An existing row with the same cut number is updated instead of adding a
                    ' second one; the ID condition keeps the freshly created row itself out of the
                    ' match.
                    Using foundDebitor As New DataView(_Session.DataSet.tabSELVEVELDebtors, "KtoNr=" & myNewDebitor.KtoNr.ToString & " AND ID<>" & myNewDebitor.ID.ToString, "", DataViewRowState.CurrentRows)
                        If foundDebitor IsNot Nothing AndAlso foundDebitor.Count > 0 Then
                            IsChanged = True
                            Dim CurrentSELVEVELDebtorsRow As tabSELVEVELDebtorsRow = CType(foundDebitor.Item(0).Row, tabSELVEVELDebtorsRow)
                            Dim DebitorChanged As Boolean = False
                            ' Fields are compared trimmed and case-insensitively; each difference
                            ' copies the new value and sets that field's Changed flag.
                            If CurrentSELVEVELDebtorsRow.Name.Trim.ToUpper <> myNewDebitor.Name.Trim.ToUpper Then
                                DebitorChanged = True
                                CurrentSELVEVELDebtorsRow.NameChanged = True
                                CurrentSELVEVELDebtorsRow.Name = myNewDebitor.Name
                            End If
                            If CurrentSELVEVELDebtorsRow.Name2.Trim.ToUpper <> myNewDebitor.Name2.Trim.ToUpper Then
                                DebitorChanged = True
                                CurrentSELVEVELDebtorsRow.Name2Changed = True
                                CurrentSELVEVELDebtorsRow.Name2 = myNewDebitor.Name2
                            End If
                            If CurrentSELVEVELDebtorsRow.Strasse.Trim.ToUpper <> myNewDebitor.Strasse.Trim.ToUpper Then
                                DebitorChanged = True
                                CurrentSELVEVELDebtorsRow.StrasseChanged = True
                                CurrentSELVEVELDebtorsRow.Strasse = myNewDebitor.Strasse
                            End If
                            If CurrentSELVEVELDebtorsRow.PLZ.Trim.ToUpper <> myNewDebitor.PLZ.Trim.ToUpper Then
                                DebitorChanged = True
                                CurrentSELVEVELDebtorsRow.PLZChanged = True
                                CurrentSELVEVELDebtorsRow.PLZ = myNewDebitor.PLZ
                            End If
                            If CurrentSELVEVELDebtorsRow.Ort.Trim.ToUpper <> myNewDebitor.Ort.Trim.ToUpper Then
                                DebitorChanged = True
                                CurrentSELVEVELDebtorsRow.OrtChanged = True
                                CurrentSELVEVELDebtorsRow.Ort = myNewDebitor.Ort
                            End If
                            If CurrentSELVEVELDebtorsRow.Land.Trim.ToUpper <> myNewDebitor.Land.Trim.ToUpper Then
                                DebitorChanged = True
                                CurrentSELVEVELDebtorsRow.LandChanged = True
                                CurrentSELVEVELDebtorsRow.Land = myNewDebitor.Land
                            End If
                            If CurrentSELVEVELDebtorsRow.UStIdentNo.Trim.ToUpper <> myNewDebitor.UStIdentNo.Trim.ToUpper Then
                                DebitorChanged = True
                                CurrentSELVEVELDebtorsRow.UstIdentNoChanged = True
                                CurrentSELVEVELDebtorsRow.UStIdentNo = myNewDebitor.UStIdentNo
                            End If
                            ' The book-keeping limit replaces the stored one only when the stored
                            ' row is still new or the new limit is higher. For example, with 5000
                            ' stored, a new limit of 4000 keeps 5000 and a new limit of 6000
                            ' replaces it.
                            If _Addison.AddisonSettings.MandateSettingsRow.UseBookkeepingSystemLimit Then
                                Dim CurrentLimitIsNewer As Boolean = True
                                If CurrentSELVEVELDebtorsRow.IsNew = False Then
                                    If myNewDebitor.LimitWunsch <= CurrentSELVEVELDebtorsRow.LimitWunsch Then
                                        CurrentLimitIsNewer = False
                                    End If
                                End If
                                If CurrentLimitIsNewer Then
                                    DebitorChanged = True
                                    CurrentSELVEVELDebtorsRow.LimitWunschChanged = True
                                    CurrentSELVEVELDebtorsRow.LimitWunsch = myNewDebitor.LimitWunsch
                                End If
                            End If

                            ' A changed row goes back to the Date default LastExportDate so it is
                            ' exported again, while new rows and rows flagged for deletion keep
                            ' IsChanged False.
                            If DebitorChanged = True Then
                                With CurrentSELVEVELDebtorsRow
                                    .LastExportDate = SELVEVELExportDate
                                    .IsChanged = True
                                    If CurrentSELVEVELDebtorsRow.IsNew = True Then
                                        .IsChanged = False
                                    End If
                                    If CurrentSELVEVELDebtorsRow.IsToDelete = True Then
                                        .IsChanged = False
                                    End If
                                    .KeepInView = True
                                    If .IsChanged Then
                                        .Description = "Stammdaten wurden in Datev geändert."
                                    End If
                                    .Reworked = False
                                    If _Addison.AddisonSettings.MandateSettingsRow.AutoAcceptDebtorDataChanges = True Then
                                        .Reworked = True
                                    End If
                                End With
                                myNewDebitor = Nothing
                            End If
                            ' A row that has already been exported and has no pending change gets
                            ' its rework state and description cleared.
                            If CurrentSELVEVELDebtorsRow.IsNew = False And
                               CurrentSELVEVELDebtorsRow.IsToDelete = False And
                               CurrentSELVEVELDebtorsRow.IsChanged = False Then
                                If CurrentSELVEVELDebtorsRow.LastExportDate <> SELVEVELExportDate Then
                                    CurrentSELVEVELDebtorsRow.Reworked = False
                                    CurrentSELVEVELDebtorsRow.Description = ""
                                End If
                            End If
                        End If
                    End Using
                    ' myNewDebitor is added only when no existing row matched; after a match it is
                    ' either Nothing or discarded.
                    If IsChanged = False Then
                        _Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(myNewDebitor)
                    End If
                End If
            Next
            ' Commits all three tables, so later methods see these rows as Unchanged.
            With _Session.DataSet
                .tabAddisonDebtors.AcceptChanges()
                .tabNotSellableAddisonDebtors.AcceptChanges()
                .tabSELVEVELDebtors.AcceptChanges()
            End With

        End If
    End Sub
    ''' <summary>
    ''' Runs only when UseDebtorExport and ExportOnlyDebtorsWithOP are both set. It removes pending
    ''' debtor rows that have neither a transferred OP nor an erroneous not-sellable OP, and turns
    ''' not-sellable debtors without any OP rows into a plain note. It reads tabDFBOPs and
    ''' tabNotSellableAddisonOps, so its result reflects what TransformOPs wrote there.
    ''' </summary>
    Friend Sub SyncDebtors()
        Dim SELVEVELDebitorExportDate As Date
        Dim bolSyncDebtors As Boolean = True
        If _Addison.AddisonSettings.MandateSettingsRow.UseDebtorExport = False Then
            bolSyncDebtors = False
        End If
        If _Addison.AddisonSettings.MandateSettingsRow.ExportOnlyDebtorsWithOP = False Then
            bolSyncDebtors = False
        End If
        If bolSyncDebtors = True Then
            Dim LastFoundDebtors As New List(Of Integer)
            ' Debtor numbers from transferred OPs are the cut ones, those from not-sellable OPs
            ' are taken as stored in OPKtoNr, and AddDebtorToList drops duplicates.
            For Each CurrentRow In _Session.DataSet.tabDFBOPs
                AddDebtorToList(LastFoundDebtors, CurrentRow.DebitorenKontoNr)
            Next
            ' Only OPs rejected with HasError count, so exclusions such as #AS or a zero sum do
            ' not keep a debtor.
            For Each CurrentRow In _Session.DataSet.tabNotSellableAddisonOps
                If CurrentRow.HasError = True Then
                    AddDebtorToList(LastFoundDebtors, CurrentRow.OPKtoNr)
                End If
            Next
            ' SELVEVELDebitorExportDate is never assigned, so this filter selects exactly the
            ' debtor rows still waiting for export (default LastExportDate).
            Dim myFilter As String = "LastExportDate=" & dekodiUniversal.DateTime.SqlDate(SELVEVELDebitorExportDate, False)
            Using actFoundDebtorsView As New DataView(_Session.DataSet.tabSELVEVELDebtors, myFilter, "", DataViewRowState.CurrentRows)
                For Each currentDebtorRowView As DataRowView In actFoundDebtorsView
                    Dim currentDebitorRow As tabSELVEVELDebtorsRow = currentDebtorRowView.Row
                    ' The state check skips rows that are already deleted or detached.
                    If currentDebitorRow.RowState <> DataRowState.Deleted And
                       currentDebitorRow.RowState <> DataRowState.Detached Then
                        Dim FoundDebtor As Boolean = False
                        For Each currentFoundDebtor In LastFoundDebtors
                            If currentFoundDebtor = currentDebitorRow.KtoNr Then
                                FoundDebtor = True
                                Exit For
                            End If
                        Next
                        If FoundDebtor = False Then
                            currentDebitorRow.Delete()
                        End If
                    End If
                Next
            End Using
            ' Makes the deletions above final before the not-sellable debtors are reworked.
            _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
            Using actNotSellableDebtorsView As New DataView(_Session.DataSet.tabNotSellableAddisonDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
                For Each currentNotSellableDebitorRowView As DataRowView In actNotSellableDebtorsView
                    Dim currentNotSellableDebitorRow As tabNotSellableAddisonDebtorsRow = currentNotSellableDebitorRowView.Row
                    ' A not-sellable debtor with no rows in tabAddisonOP loses its error flag and
                    ' gets an explanatory description instead.
                    Using OPView As New DataView(_Session.DataSet.tabAddisonOP, "OPKtoNr=" & currentNotSellableDebitorRow.KtoNr.ToString, "", DataViewRowState.CurrentRows)
                        If OPView.Count = 0 Then
                            currentNotSellableDebitorRow.HasError = False
                            currentNotSellableDebitorRow.Description = "Debitor wird nicht übermittelt - keine OPs vorhanden."
                            currentNotSellableDebitorRow.AcceptChanges()
                        End If
                    End Using
                Next
            End Using
            _Session.DataSet.tabNotSellableAddisonDebtors.AcceptChanges()
        End If 'bolSyncDebtors = True
    End Sub
    ''' <summary>
    ''' Flags SELVEVEL debtors whose account no longer exists in tabAddisonDebtors.
    ''' </summary>
    Friend Sub SyncDebtorsToDelete()
        Dim SyncDebtors As Boolean = True
        ' Never assigned; the Date default is the "waiting for export" value compared and written
        ' below.
        Dim SELVEVELExportDate As Date
        Dim addisonDebtorKtoNrList As New List(Of Integer)
        Dim selvevelDebtorKtoNrList As New List(Of Integer)
        Dim foundDeletedDebtorKtoNrs As New List(Of Integer)
        With _Session.DataSet
            ' Committing first removes rows already marked deleted, whose fields could not be read
            ' in the loops below.
            .tabSELVEVELDebtors.AcceptChanges()
            .tabAddisonDebtors.AcceptChanges()
        End With
        _Session.DataSet.tabAddisonDebtors.AcceptChanges()

        For Each currentAddisonDebtor In _Session.DataSet.tabAddisonDebtors
            addisonDebtorKtoNrList.Add(currentAddisonDebtor.KtoNr)
        Next
        ' With an empty Addison debtor table nothing is flagged, so an empty import cannot mark
        ' every SELVEVEL debtor for deletion.
        If addisonDebtorKtoNrList.Count = 0 Then
            SyncDebtors = False
        End If
        If SyncDebtors = True Then
            For Each currentSELVEVELDebtor In _Session.DataSet.tabSELVEVELDebtors
                selvevelDebtorKtoNrList.Add(currentSELVEVELDebtor.KtoNr)
            Next
            ' An empty SELVEVEL debtor table also ends the method, since there is nothing to flag.
            If selvevelDebtorKtoNrList.Count = 0 Then
                SyncDebtors = False
            End If
        End If
        If SyncDebtors = True Then
            ' Addison debtors are indexed by their cut number, the form SELVEVEL rows store, so
            ' each SELVEVEL KtoNr can be looked up directly.
            Dim AddisonDebtorsByCutKtoNr As ILookup(Of Integer, tabAddisonDebtorsRow) = _Session.DataSet.tabAddisonDebtors.ToLookup(Function(row) clsUniversal.CutDebtorNo(row.KtoNr, _Addison.AddisonSettings.MandateSettingsRow.DebtorNoCutDirection))
            For Each currentSELVEVELDebtorNo In selvevelDebtorKtoNrList
                Try
                    ' Indexing the empty result throws IndexOutOfRangeException, which is
                    ' read as "debtor no longer in Addison"; other exceptions propagate.
                    Dim myFoundDebitor As tabAddisonDebtorsRow = AddisonDebtorsByCutKtoNr(currentSELVEVELDebtorNo).ToArray()(0)
                Catch ex As Exception
                    If TypeOf ex Is IndexOutOfRangeException Then
                        foundDeletedDebtorKtoNrs.Add(currentSELVEVELDebtorNo)
                    Else
                        Throw ex
                    End If
                End Try
            Next
            If foundDeletedDebtorKtoNrs.Count = 0 Then
                SyncDebtors = False
            End If
        End If
        If SyncDebtors Then
            addisonDebtorKtoNrList.Clear()
            selvevelDebtorKtoNrList.Clear()
            For Each currentDeletedDebtorKtoNr In foundDeletedDebtorKtoNrs
                ' Every row with that number is handled. Rows still new are deleted outright;
                ' exported rows (LastExportDate not the default) are flagged IsToDelete and reset
                ' to the default date so the deletion is exported; rows already pending are left
                ' as they are.
                Dim FoundDebtorRows() As tabSELVEVELDebtorsRow =
                    _Session.DataSet.tabSELVEVELDebtors.Select("KtoNr=" & currentDeletedDebtorKtoNr.ToString)
                For Each currentDebtorRow In FoundDebtorRows
                    If currentDebtorRow.IsNew Then
                        currentDebtorRow.Delete()
                    Else
                        If currentDebtorRow.LastExportDate <> SELVEVELExportDate Then
                            currentDebtorRow.IsToDelete = True
                            currentDebtorRow.IsChanged = False
                            currentDebtorRow.Reworked = False
                            currentDebtorRow.LastExportDate = SELVEVELExportDate
                            currentDebtorRow.Description = "Debitor existiert in Addison nicht mehr"
                            ' Accepting the row keeps the flag changes from showing as a
                            ' modification.
                            currentDebtorRow.AcceptChanges()
                        End If
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Joins field names with a comma and a space, so "Strasse" followed by "Ort" gives "Strasse,
    ''' Ort".
    ''' </summary>
    Private Function AddInvalidDescription(ByVal CurrentInvalidDescription As String, ByVal NewInvalidDescription As String) As String
        If CurrentInvalidDescription.Length > 0 Then
            CurrentInvalidDescription &= ", "
        End If
        CurrentInvalidDescription &= NewInvalidDescription
        Return CurrentInvalidDescription
    End Function

    ''' <summary>
    ''' Adds the number only if it is not already there, checking by a linear scan, which keeps the
    ''' list free of duplicates.
    ''' </summary>
    Private Sub AddDebtorToList(ByVal DebtorList As List(Of Integer), ByVal NewDebtorNo As Integer)
        Dim FoundDebtor As Boolean = False
        For Each CurrentDebtorNo In DebtorList
            If CurrentDebtorNo = NewDebtorNo Then
                FoundDebtor = True
                Exit For
            End If
        Next
        If FoundDebtor = False Then
            DebtorList.Add(NewDebtorNo)
        End If

    End Sub
    ''' <summary>
    ''' One OP grouped from tabAddisonOP rows. It starts invalid, with a zero sum and an empty row
    ''' list, and SetAddisonOpSellableStatus fills in the status, sum, key, sign, obligo and due
    ''' date.
    ''' </summary>
    Friend Class clsAddisonOP
        Private _DebitorNo As Integer
        Private _DocDate As Date
        Private _DocNo As String
        Private _WKZ As String
        Private _Sum As Decimal
        Private _IsValid As Boolean
        ''' <summary>
        ''' Created in the constructor, so OPRows is never Nothing for an object built through New.
        ''' </summary>
        Private _AddisonOPRows As List(Of tabAddisonOPRow) = Nothing
        Private _BookingKey As Integer = 0
        ''' <summary>
        ''' Stays + until a booking key result sets it.
        ''' </summary>
        Private _Sign As String = "+"
        Private _DueToDate As Date
        Private _SELVEVELObligoNr As Integer = 0
        Friend Sub New(ByVal DebitorNo As Integer, ByVal DocNo As String, ByVal DocDate As Date, ByVal WKZ As String)
            _DebitorNo = DebitorNo
            _DocDate = DocDate
            _DocNo = DocNo
            _WKZ = WKZ
            _IsValid = False
            _Sum = 0
            _AddisonOPRows = New List(Of tabAddisonOPRow)
        End Sub
        Friend Property IsValid As Boolean
            Get
                Return _IsValid
            End Get
            Set(value As Boolean)
                _IsValid = value
            End Set
        End Property
        Friend ReadOnly Property DebitorNo As Integer
            Get
                Return _DebitorNo
            End Get
        End Property
        Friend ReadOnly Property DocDate As Date
            Get
                Return _DocDate
            End Get
        End Property
        Friend Property DocNo As String
            Get
                Return _DocNo
            End Get
            Set(value As String)
                _DocNo = value
            End Set
        End Property
        Friend Property WKZ As String
            Get
                Return _WKZ
            End Get
            Set(value As String)
                _WKZ = value
            End Set
        End Property
        Friend Property DueToDate As Date
            Get
                Return _DueToDate
            End Get
            Set(value As Date)
                _DueToDate = value
            End Set
        End Property
        Friend Property SELVEVELObligoNr As Integer
            Get
                Return _SELVEVELObligoNr
            End Get
            Set(value As Integer)
                _SELVEVELObligoNr = value
            End Set
        End Property
        Friend Property Sum As Decimal
            Get
                Return _Sum
            End Get
            Set(value As Decimal)
                _Sum = value
            End Set
        End Property
        ''' <summary>
        ''' Accepts only 10, 20, 60 and 65; any other value, including 0, throws ArgumentException,
        ''' so 0 can serve as "no key" only in the result object.
        ''' </summary>
        Friend Property BookingKey As Integer
            Get
                Return _BookingKey
            End Get
            Set(value As Integer)
                Select Case value
                    Case 10, 20, 60, 65
                        _BookingKey = value
                    Case Else
                        Throw New ArgumentException("Ungültiger Buchungsschlüssel" & value.ToString)
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Accepts only + or -; an empty string throws.
        ''' </summary>
        Friend Property BookingSign As String
            Get
                Return _Sign
            End Get
            Set(value As String)
                Select Case value
                    Case "+", "-"
                        _Sign = value
                    Case Else
                        Throw New ApplicationException("Ungültiges Vorzeichen.")
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Returns the list itself, so callers add rows to it directly, as GetAddisonOPs does.
        ''' </summary>
        Friend ReadOnly Property OPRows As List(Of tabAddisonOPRow)
            Get
                Return _AddisonOPRows
            End Get
        End Property
    End Class
End Class
