' Imports the open-item export and, when the mandate settings ask for it, the debtor export from
' the configured Addison import folder into the session data set. Read asks the user to confirm,
' clears the session's import level, checks that the files exist, then loads open items before
' debtors and finally records the import time and status on the settings row. Both loaders read a
' header line, map recognised column names to table columns by position, and refuse the file if a
' required column is missing. Rows whose account number lies outside the configured debtor range
' are skipped, and any parse failure is rethrown with the file name or line count.
Imports System.IO

Friend Class clsAddisonReader

    Private _Addison As clsAddison = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    ''' <summary>
    ''' Taken from the session's parent once in the constructor so Read can show its confirmation
    ''' prompt.
    ''' </summary>
    Private _Messenger As ixnoviaUniversal.Messenger = Nothing

    Friend Sub New(ByVal Addison As clsAddison)
        _Addison = Addison
        _Session = _Addison.Parent
        _Messenger = _Session.Parent.Messenger
    End Sub

    Friend ReadOnly Property Parent As clsAddison
        Get
            Return _Addison
        End Get
    End Property

    ''' <summary>
    ''' Order matters: the prompt comes before Clear, so any answer other than Yes throws
    ''' ReadAbortedByUserException without clearing, while the file checks run after Clear. Each
    ''' failure has its own exception type so the caller can tell them apart.
    ''' </summary>
    Friend Sub Read()
        Dim Ordner As String = ""
        Dim OpDatei As String = ""
        Dim DebDatei As String = ""
        Ordner = _Addison.AddisonSettings.MandateSettingsRow.AddisonImportFolder
        If Ordner.EndsWith("\") Or Ordner.EndsWith("/") Then Ordner = Ordner.Substring(0, Ordner.Length - 1)
        OpDatei = Ordner & "\OPExport.csv"
        DebDatei = Ordner & "\DebExport.csv"
        'Sind Sie sicher, dass Sie einen neuen Import durchführen...
        If _Messenger.Message(674).Show <> vbYes Then Throw New ReadAbortedByUserException
        _Session.Clear(clsSELVEVELBase.ClearLevels.Import)
        If Not File.Exists(OpDatei) Then Throw New AddisonOPFileNotFoundException()
        ' The debtor file is required, and later read, only when UseDebtorExport is set.
        If _Addison.AddisonSettings.MandateSettingsRow.UseDebtorExport AndAlso Not File.Exists(DebDatei) Then Throw New AddisonDebFileNotFoundException
        ReadAddisonOPFile(OpDatei)
        If _Addison.AddisonSettings.MandateSettingsRow.UseDebtorExport Then ReadAddisonDebFile(DebDatei)
        With _Addison.AddisonSettings.MandateSettingsRow
            ' Reached only when both loaders returned; any exception above leaves the previous
            ' import date and status as they were.
            .LastImportDate = Now
            .LastImportStatus = "Import erfolgreich abgeschlossen."
            .AcceptChanges()
        End With
    End Sub

    ''' <summary>
    ''' Parses OPExport.csv with TextFieldParser, so quoted fields may contain semicolons. Each data
    ''' line becomes a new tabAddisonOP row filled column by column through the mapping. The row is
    ''' dropped at the first failed check: document date before the factoring start date, account
    ''' number outside the debtor range, or a non-zero currency rate or currency amount.
    ''' </summary>
    Private Sub ReadAddisonOPFile(ByVal AddisonOpFileName As String)

        Dim LineCount As Integer = 0
        Dim ValidOPKtoNrStart As Integer = _Addison.AddisonSettings.MandateSettingsRow.DebtorsNoCircleStart
        Dim ValidOPKtoNrEnd As Integer = _Addison.AddisonSettings.MandateSettingsRow.DebtorsNoCircleEnd
        Dim FactoringStartDate As Date = _Addison.Parent.MandateSettings.MandateSettingsRow.SELVEVELFactoringStartDate.Date

        Dim ImportMapping As List(Of AddisonDebtorFileImportFieldMapping) = Nothing
        Dim datei As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        ' Code page 1252 decodes umlauts in headers such as WÄHRUNGSKURS, so they can match the
        ' names in the mapping.
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

        Try
            datei = New Microsoft.VisualBasic.FileIO.TextFieldParser(AddisonOpFileName, enc)
            datei.HasFieldsEnclosedInQuotes = True
            datei.Delimiters = {";"}
            Dim Felder As String()
            ' The first line is the header. If the file is empty, ReadFields returns Nothing, the
            ' mapping comes out empty and the required-column check throws before any data is
            ' read.
            Felder = datei.ReadFields()
            ImportMapping = GetAddisonOPFileImportMapping(Felder)
            Dim r As dtsSELVEVELSession.tabAddisonOPRow = Nothing
            Dim ImportRow As Boolean

            Do While Not datei.EndOfData

                Felder = datei.ReadFields()
                ' Counts data lines only, and is raised before the line is parsed, so an error
                ' message names the failing data line with 1 as the first line after the header.
                LineCount += 1

                If Not Felder Is Nothing AndAlso Felder.Length > 0 Then
                    r = _Session.DataSet.tabAddisonOP.NewtabAddisonOPRow
                    ImportRow = True
                    ' The mapping follows the header's column order, so the checks run in that
                    ' order, and Exit For leaves any later columns of a dropped row unset.
                    For Each mapping As AddisonDebtorFileImportFieldMapping In ImportMapping

                        Select Case mapping.TableColumnName
                            Case "BelegDatum"
                                r.Item(mapping.TableColumnName) = Convert.ToDateTime(Felder(mapping.ImportFileColumnNo))
                                ' Compared by date only: an item dated on the factoring start day
                                ' is kept and one dated the day before is dropped.
                                ' Convert.ToDateTime parses with the current culture.
                                If r.BelegDatum.Date < _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringStartDate.Date Then
                                    ImportRow = False
                                    Exit For
                                End If
                            Case "Faelligkeitsdatum"
                                r.Item(mapping.TableColumnName) = Convert.ToDateTime(Felder(mapping.ImportFileColumnNo))
                            Case "OPKtoNr"
                                Dim ktoNr As Integer = Convert.ToInt32(Felder(mapping.ImportFileColumnNo))
                                ' Inclusive range: with 10000 to 69999, account 69999 is imported
                                ' and 70000 is skipped.
                                If (ktoNr < ValidOPKtoNrStart) Or (ktoNr > ValidOPKtoNrEnd) Then
                                    ImportRow = False
                                    Exit For
                                Else
                                    r.OPKtoNr = ktoNr
                                End If
                            Case "GegenKto", "Sortierschluessel"
                                r.Item(mapping.TableColumnName) = Convert.ToInt32(Felder(mapping.ImportFileColumnNo))
                            Case "Betrag"
                                r.Item(mapping.TableColumnName) = Convert.ToDecimal(Felder(mapping.ImportFileColumnNo))
                            Case "Währungsschlüssel"
                                'interessiert nicht
                            Case "Währungskurs", "Währungsbetrag"
                                ' Only items without a foreign-currency part are kept: a rate of
                                ' 1.1 drops the row, and an empty cell fails to convert and aborts
                                ' the whole import.
                                Dim value As Decimal = Convert.ToDecimal(Felder(mapping.ImportFileColumnNo))
                                If value <> 0 Then
                                    ImportRow = False
                                    Exit For
                                End If
                            Case Else
                                ' The remaining mapped columns, BelegNr and Buchungstext, are
                                ' stored as trimmed text.
                                r.Item(mapping.TableColumnName) = Felder(mapping.ImportFileColumnNo).ToString.Trim
                        End Select
                    Next

                    If ImportRow Then
                        ' Only rows that passed every check are added, and AcceptChanges leaves
                        ' them with no pending addition.
                        _Session.DataSet.tabAddisonOP.Rows.Add(r)
                        r.AcceptChanges()
                    Else
                        r = Nothing
                    End If
                End If
            Loop

            _Session.DataSet.tabAddisonOP.AcceptChanges()
            datei.Close()
            datei.Dispose()
        Catch ex As Exception
            If Not datei Is Nothing Then
                datei.Close()
                datei.Dispose()
            End If
            If TypeOf (ex) Is AddisonCSVLineErrorException Then
                Dim msg As String
                msg = "Anzahl der Felder Addison-Op-Datei " & AddisonOpFileName & ", Zeile " & LineCount.ToString & " enspricht nicht der erwarteten Länge."
                Throw New AddisonCSVLineErrorException(msg)
            Else
                Throw New ApplicationException("OPExport.csv Zeile:" & LineCount.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Headers are compared trimmed, upper-cased and with every space removed, so "Beleg nummer 1"
    ''' maps to BelegNr. Unknown headers are ignored. A header that appears twice is mapped at both
    ''' positions, and the later column is written last for each row.
    ''' </summary>
    Private Function GetAddisonOPFileImportMapping(ByVal Headerfields As String()) As List(Of AddisonDebtorFileImportFieldMapping)

        Dim mappingTable As New List(Of AddisonDebtorFileImportFieldMapping)
        Dim requiredFields() As String = {"Belegdatum", "BelegNr", "OPKtoNr", "GegenKto", "Betrag", "Buchungstext",
                                          "Währungsschlüssel", "Währungskurs", "Währungsbetrag", "Faelligkeitsdatum"}
        Dim errorFields As String = ""

        If Not Headerfields Is Nothing AndAlso Headerfields.Length > 0 Then
            For i As Integer = 0 To Headerfields.Length - 1
                Dim fieldHeader As String = Headerfields(i).Trim.ToUpper
                fieldHeader = fieldHeader.Replace(" ", "")
                Dim mappingFieldName As String = ""
                Select Case fieldHeader
                    Case "BELEGDATUM"
                        mappingFieldName = "BelegDatum"
                    Case "BELEGNUMMER1"
                        mappingFieldName = "BelegNr"
                    Case "KONTO"
                        mappingFieldName = "OPKtoNr"
                    Case "GEGENKONTO"
                        mappingFieldName = "GegenKto"
                    Case "BETRAG"
                        mappingFieldName = "Betrag"
                    Case "BUCHUNGSTEXT"
                        mappingFieldName = "Buchungstext"
                    Case "WÄHRUNGSSCHLÜSSEL"
                        mappingFieldName = "Währungsschlüssel"
                    Case "WÄHRUNGSKURS"
                        mappingFieldName = "Währungskurs"
                    Case "WÄHRUNGSBETRAG"
                        mappingFieldName = "Währungsbetrag"
                    Case "FÄLLIGKEITSDATUM"
                        mappingFieldName = "Faelligkeitsdatum"
                End Select
                If mappingFieldName <> "" Then
                    Dim mapping As AddisonDebtorFileImportFieldMapping
                    mapping.TableColumnName = mappingFieldName
                    mapping.ImportFileColumnNo = i
                    mappingTable.Add(mapping)
                End If
            Next
        End If

        'Ist jedes Pflichtfeld jetzt in der Mapping-Tabelle enthalten?
        errorFields = ""
        For Each requiredField As String In requiredFields
            Dim fieldFound As Boolean = False
            For Each mapping As AddisonDebtorFileImportFieldMapping In mappingTable
                ' Comparing without case lets the required name "Belegdatum" match the mapped name
                ' "BelegDatum".
                If mapping.TableColumnName.Trim.ToUpper = requiredField.Trim.ToUpper Then
                    fieldFound = True
                    Exit For
                End If
            Next
            If Not fieldFound Then
                If errorFields <> "" Then errorFields &= vbCrLf
                errorFields &= requiredField
            End If
        Next

        ' Missing names are joined by line breaks, and the first one follows the colon directly.
        If errorFields <> "" Then
            Throw New ApplicationException("Die Addison-OP-Tabelle enthält nicht alle erforderlichen Spalten:" & errorFields)
        End If

        Return mappingTable

    End Function

    ''' <summary>
    ''' Parses DebExport.csv with a plain StreamReader and Split on ";", so quotes are not
    ''' interpreted. A line with fewer fields than the header counts as a record broken by an
    ''' embedded line break and is held in zeile until later lines fill it up. A record that ends up
    ''' with more fields than the header stops the import.
    ''' </summary>
    Private Sub ReadAddisonDebFile(ByVal AddisonDebFileName As String)

        Dim LineCount As Integer = 0
        Dim ValidKtoNrStart As Integer = _Addison.AddisonSettings.MandateSettingsRow.DebtorsNoCircleStart
        Dim ValidKtoNrEnd As Integer = _Addison.AddisonSettings.MandateSettingsRow.DebtorsNoCircleEnd
        Dim ImportMapping As List(Of AddisonDebtorFileImportFieldMapping) = Nothing
        Dim datei As StreamReader = Nothing
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

        Try
            Dim Header As String()
            datei = New StreamReader(AddisonDebFileName, enc)
            ' An empty file makes ReadLine return Nothing, and the failing Split is reported as a
            ' wrapped error with a count of 0.
            Header = datei.ReadLine.Split(Convert.ToChar(";"))
            ImportMapping = GetAddisonDebtorFileImportMapping(Header)
            Dim Values As String() = Nothing
            Dim zeile As String = ""
            Dim r As dtsSELVEVELSession.tabAddisonDebtorsRow

            Do While Not datei.EndOfStream

                ' Lines are joined without any separator, so when a record breaks after "Haupt"
                ' and the next line starts with "str. 5;", the joined field reads "Hauptstr. 5". A
                ' partial record still pending at the end of the file is never added.
                zeile &= datei.ReadLine
                Values = zeile.Split(Convert.ToChar(";"))
                ' Counts every physical line after the header, partial ones included.
                LineCount += 1

                If Values.Length = Header.Length Then
                    If Not Values Is Nothing AndAlso Values.Length > 0 Then
                        r = _Session.DataSet.tabAddisonDebtors.NewtabAddisonDebtorsRow
                        For Each mapping As AddisonDebtorFileImportFieldMapping In ImportMapping
                            Select Case mapping.TableColumnName
                                Case "KtoNr", "Sortierschluessel"
                                    r.Item(mapping.TableColumnName) = Convert.ToInt32(Values(mapping.ImportFileColumnNo))
                                Case "Kreditlimit"

                                    'Kommazahlen in der Kreditlimit-Spalte!? Nehme nur die Zahlen vor dem Komma...

                                    Dim s As String = Values(mapping.ImportFileColumnNo)
                                    ' Keeps only the digits before the first comma, so "5000,50"
                                    ' gives 5000, while an empty cell fails to convert and aborts
                                    ' the import.
                                    Dim KommaPos As Integer = s.IndexOf(",")
                                    If KommaPos >= 0 Then s = s.Substring(0, KommaPos)
                                    r.Item(mapping.TableColumnName) = Convert.ToInt32(s)
                                Case Else
                                    r.Item(mapping.TableColumnName) = Values(mapping.ImportFileColumnNo).ToString.Trim
                            End Select
                        Next

                        'Debitor nur berücksichtigen, wenn dessen Nummer im gültigen Kreis liegt, Debitor verstorbener Kunden etc. scheiden aus...

                        If (r.KtoNr >= ValidKtoNrStart) And (r.KtoNr <= ValidKtoNrEnd) Then
                            _Session.DataSet.tabAddisonDebtors.Rows.Add(r)
                            r.AcceptChanges()
                        Else
                            'Kundenstammsatz ignorieren
                            r = Nothing
                        End If
                    End If
                    ' Reset only after a complete record, kept or skipped, so the next line starts
                    ' a new record.
                    zeile = ""
                ElseIf Values.Length > Header.Length Then
                    ' Joining has overshot the header's field count, so the record can't be
                    ' rebuilt and the whole import stops.
                    Throw New AddisonCSVLineErrorException("Zu viele Felder.")
                End If
            Loop

            datei.Close()
            datei.Dispose()
        Catch ex As Exception
            If Not datei Is Nothing Then
                datei.Close()
                datei.Dispose()
            End If

            ' The line-error text names the file and the physical line count reached.
            If TypeOf (ex) Is AddisonCSVLineErrorException Then
                Dim msg As String
                msg = "Anzahl der Felder Addison-Kundenstamm-Datei " & AddisonDebFileName & ", Zeile " & LineCount.ToString & " enspricht nicht der erwarteten Länge."
                Throw New AddisonCSVLineErrorException(msg)
            Else
                Throw New ApplicationException("DebExport.csv Zeile:" & LineCount.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same normalisation and required-column check as the open-item mapping, applied to
    ''' the debtor headers. "UST-IdNummer" keeps its hyphen because only spaces are removed, and
    ''' "Sortierschlüssel 1" becomes SORTIERSCHLÜSSEL1.
    ''' </summary>
    Private Function GetAddisonDebtorFileImportMapping(ByVal Headerfields As String()) As List(Of AddisonDebtorFileImportFieldMapping)

        Dim mappingTable As New List(Of AddisonDebtorFileImportFieldMapping)
        Dim requiredFields() As String = {"KtoNr", "Kurzbezeichnung", "Langbezeichnung", "Name1", "Name2",
                                          "Strasse", "Land", "PLZ", "Ort", "USTID", "Sortierschluessel", "Kreditlimit"}
        Dim errorFields As String = ""

        If Not Headerfields Is Nothing AndAlso Headerfields.Length > 0 Then
            For i As Integer = 0 To Headerfields.Length - 1
                Dim fieldHeader As String = Headerfields(i).Trim.ToUpper
                fieldHeader = fieldHeader.Replace(" ", "")
                Dim mappingFieldName As String = ""
                Select Case fieldHeader
                    Case "KONTONUMMER"
                        mappingFieldName = "KtoNr"
                    Case "KURZBEZEICHNUNG"
                        mappingFieldName = "Kurzbezeichnung"
                    Case "LANGBEZEICHNUNG"
                        mappingFieldName = "Langbezeichnung"
                    Case "NAME1"
                        mappingFieldName = "Name1"
                    Case "NAME2"
                        mappingFieldName = "Name2"
                    Case "STRASSE"
                        mappingFieldName = "Strasse"
                    Case "LAND"
                        mappingFieldName = "Land"
                    Case "PLZ"
                        mappingFieldName = "PLZ"
                    Case "ORT"
                        mappingFieldName = "Ort"
                    Case "UST-IDNUMMER"
                        mappingFieldName = "USTID"
                    Case "KREDITLIMIT"
                        mappingFieldName = "Kreditlimit"
                    Case "SORTIERSCHLÜSSEL1"
                        mappingFieldName = "Sortierschluessel"
                End Select
                If mappingFieldName <> "" Then
                    Dim mapping As AddisonDebtorFileImportFieldMapping
                    mapping.TableColumnName = mappingFieldName
                    mapping.ImportFileColumnNo = i
                    mappingTable.Add(mapping)
                End If
            Next
        End If

        'Ist jedes Pflichtfeld jetzt in der Mapping-Tabelle enthalten?
        errorFields = ""
        For Each requiredField As String In requiredFields
            Dim fieldFound As Boolean = False
            For Each mapping As AddisonDebtorFileImportFieldMapping In mappingTable
                If mapping.TableColumnName.Trim.ToUpper = requiredField.Trim.ToUpper Then
                    fieldFound = True
                    Exit For
                End If
            Next
            If Not fieldFound Then
                If errorFields <> "" Then errorFields &= vbCrLf
                errorFields &= requiredField
            End If
        Next

        If errorFields <> "" Then
            Throw New ApplicationException("Die Addison-Debitorentabelle enthält nicht alle erforderlichen Spalten:" & errorFields)
        End If

        Return mappingTable

    End Function

    ''' <summary>
    ''' Checks the load prerequisites and returns 767 when the mandate settings fail import
    ''' validation, 770 when the Addison settings fail it, 782 when no obligos exist, or -1. A
    ''' failed mandate check skips the rest. A failed Addison settings check leaves MustValidate
    ''' True, so a missing obligo then replaces 770 with 782.
    ''' </summary>
    Friend Function Validate(ByVal Levels As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult

        Dim result As clsSELVEVELBase.ValidateResult = Nothing

        result.MessageID = -1
        result.MsgParams = {}
        result.InvalidFieldName = ""
        result.LogicObject = Me
        Dim MustValidate As Boolean = True

        ' sind Mandantendaten OK? Wenn nicht, kann auch nicht geladen werden...

        If _Session.MandateSettings.Validate(clsSELVEVELBase.ValdiationLevels.Import).MessageID <> -1 Then
            result.MessageID = 767
            MustValidate = False
        End If

        ' alle Ladeparameter vorhanden?

        If MustValidate Then
            If _Addison.AddisonSettings.Validate(clsSELVEVELBase.ValdiationLevels.Import).MessageID <> -1 Then
                result.MessageID = 770
            End If
        End If

        ' Debitoren vorhanden?

        If MustValidate Then
            If Not _Session.SELVEVEL.SELVEVELObligos.HasObligos Then
                result.MessageID = 782
                MustValidate = False
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Read throws these separate exception types so callers can tell a missing open-item file, a
    ''' missing debtor file, a user abort and a malformed CSV line apart.
    ''' </summary>
    Friend Class AddisonOPFileNotFoundException
        Inherits ApplicationException
    End Class

    Friend Class AddisonDebFileNotFoundException
        Inherits ApplicationException
    End Class

    Friend Class ReadAbortedByUserException
        Inherits ApplicationException
    End Class

    ''' <summary>
    ''' Inside the debtor loop it is thrown with a short text, and the catch block then rethrows it
    ''' with a message naming the file and the line count.
    ''' </summary>
    Friend Class AddisonCSVLineErrorException
        Inherits ApplicationException
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a target table column name with the zero-based position of its header in the file;
    ''' both loaders use it.
    ''' </summary>
    Private Structure AddisonDebtorFileImportFieldMapping
        Dim TableColumnName As String
        Dim ImportFileColumnNo As Integer
    End Structure

End Class
