Imports Microsoft.Office.Interop

Friend Class clsUniversal

    ''' <summary>
    ''' Uebertraegt Datagridview in ein EXCEL-List
    ''' </summary>
    ''' <param name="Grid"></param>
    ''' <param name="LandScape"></param>
    ''' <remarks></remarks>
    Friend Shared Sub DataGridViewToExcel(ByVal Grid As System.Windows.Forms.DataGridView, _
                                          ByVal LandScape As Boolean)

        Dim oAPP As Excel.Application = Nothing
        Dim oWkB As Excel.Workbook = Nothing
        Dim oWkS As Excel.Worksheet = Nothing
        Dim oRow As Integer = 1
        Dim oCol As Integer = 1

        Dim oData(,) As Object = Nothing

        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            oAPP = CreateObject("Excel.Application")
            oWkB = oAPP.Workbooks.Add()
            oWkS = oWkB.Worksheets(1)

            If LandScape Then
                oWkS.PageSetup.Orientation = Excel.XlPageOrientation.xlLandscape
            End If

            ' Zellen-Format für die Datumsspalten setzen
            oCol = 1
            For Each dgCol As System.Windows.Forms.DataGridViewColumn In Grid.Columns

                If dgCol.Visible Then

                    ' oCol counts only visible columns, so hidden grid columns leave no gap in the
                    ' sheet and sheet columns line up with the header and data loops below.
                    Dim rng As Excel.Range = CType(oWkS.Columns(oCol), Excel.Range)
                    rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                    Select Case dgCol.ValueType.Name

                        Case "DateTime"
                            rng.NumberFormat = "dd.MM.yyyy"
                        Case "String"
                            rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        Case "Boolean"
                            rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                        Case "Double", "Decimal"
                            rng.NumberFormat = "###,###,##0.00"
                    End Select

                    oCol += 1

                End If

            Next

            ' ColumnHeader in Exel-File schreiben
            oRow = 1
            oCol = 1

            For Each dgCol As System.Windows.Forms.DataGridViewColumn In Grid.Columns

                If dgCol.Visible Then

                    With DirectCast(oWkS.Cells(oRow, oCol), Excel.Range)
                        Dim cHeader As String = dgCol.HeaderText
                        ' CR LF becomes a single LF, since Excel breaks lines inside a cell on LF.
                        cHeader = cHeader.Replace(Chr(13) & Chr(10), Chr(10))
                        .Value = cHeader
                        .Interior.ColorIndex = 15
                        .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                        .Font.Bold = True
                    End With
                    oCol += 1

                End If

            Next

            ' Set all cell values in EXCEL sheet in one command
            If Grid.RowCount > 0 Then

                'INFO: Die nachfolgenden Schritte sind die Rohtabelle eine Grids nach Excel zu übertragen.
                'Dabei wird die Tabelle mit allen Werten in genau einem Befehl in das EXCEL übertragen.
                'In der Schleife wird das oObject Array aufgebaut. Das Array wird später in einem Befehl
                'in das EXCEL übertragen.
                'Auf Grund des Aufbaus der Datenmatrix in der Schleife müssen die Schallter (oRow und oCol)
                'dafür sorgen, dass 'alle Positionen – auch die leeren – in der Datenmatrix abgebildet sind.
                oRow = 0
                ' VB array bounds are upper bounds, so this holds RowCount+1 by ColumnCount+1
                ' slots. The resize below writes only the top-left RowCount by ColumnCount block.
                ' Slots past the last visible column stay Nothing and come out as empty cells.
                oData = New Object(Grid.RowCount, Grid.ColumnCount) {}

                For Each datagridrow As System.Windows.Forms.DataGridViewRow In Grid.Rows

                    oCol = 0
                    For Each dgCol As System.Windows.Forms.DataGridViewColumn In Grid.Columns

                        If dgCol.Visible Then

                            Select Case dgCol.ValueType.Name

                                Case "DateTime"
                                    Try
                                        ' EditedFormattedValue is the displayed text, so it is
                                        ' turned back into a DateTime for Excel to store a real
                                        ' date. If it cannot be parsed, the text itself is written
                                        ' instead.
                                        oData(oRow, oCol) = Convert.ToDateTime(datagridrow.Cells(dgCol.Index).EditedFormattedValue)
                                    Catch ex As Exception
                                        oData(oRow, oCol) = datagridrow.Cells(dgCol.Index).EditedFormattedValue
                                    End Try
                                Case "Boolean"
                                    oData(oRow, oCol) = ""
                                    ' A true value becomes "x" and false stays an empty string,
                                    ' which matches the centred alignment set for Boolean columns.
                                    If Convert.ToString(datagridrow.Cells(dgCol.Index).EditedFormattedValue) <> "" AndAlso Convert.ToBoolean(datagridrow.Cells(dgCol.Index).EditedFormattedValue) Then
                                        oData(oRow, oCol) = "x"
                                    End If
                                Case Else
                                    oData(oRow, oCol) = datagridrow.Cells(dgCol.Index).EditedFormattedValue

                            End Select

                            oCol += 1

                        End If

                    Next
                    oRow += 1

                Next

                ' Write the oObject array to the EXCEL sheet in a single command.
                oWkS.Range("A2").Resize(Grid.RowCount, Grid.ColumnCount).Value = oData
                ' Spaltenbreite optimizieren
                ' bei neuen Spalten gibt es dann eine Laufzeitfehler. Deshalb
                ' wird hier in eine Trycach Schleife geschwommen und in der das
                ' auto fit ausgeführt
                oCol = 1
                Try
                    For Each dgCol As System.Windows.Forms.DataGridViewColumn In Grid.Columns

                        If dgCol.Visible Then

                            CType(oWkS.Columns(oCol), Excel.Range).AutoFit()
                            oCol += 1

                        End If

                    Next
                    ' After the loop oCol is one past the last visible column, so stepping back
                    ' leaves the last visible column for the border range.
                    oCol -= 1
                Catch ex As Exception
                    oCol = Grid.Columns.GetColumnCount(System.Windows.Forms.DataGridViewElementStates.Visible)
                End Try



                ' Set border around the tally.
                oRow = Grid.Rows.Count + 1
                If oRow < 1 Then
                    oRow = 1
                End If
                ' oCol is below 1 only when no column is visible; the border then falls back to
                ' column A.
                If oCol < 1 Then
                    oCol = 1
                End If

                Try

                    ' The range spans the header row plus all data rows. For example, 10 grid rows
                    ' and 4 visible columns give A1 to D11.
                    With oWkS.Range(oWkS.Cells(1, 1), oWkS.Cells(oRow, oCol))

                        With .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                            .Weight = Excel.XlBorderWeight.xlThin
                        End With
                        With .Borders(Excel.XlBordersIndex.xlEdgeTop)
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                            .Weight = Excel.XlBorderWeight.xlThin
                        End With
                        With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                            .Weight = Excel.XlBorderWeight.xlThin
                        End With
                        With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                            .Weight = Excel.XlBorderWeight.xlThin
                        End With
                        With .Borders(Excel.XlBordersIndex.xlInsideVertical)
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                            .Weight = Excel.XlBorderWeight.xlThin
                        End With
                        With .Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                            .Weight = Excel.XlBorderWeight.xlThin
                        End With

                    End With

                Catch ex As Exception
                End Try

            End If ' If Grid.RowCount > 0 Then

            ' The workbook is left open and visible for the user, so Excel is not quit or closed
            ' here.
            oAPP.Visible = True
            oWkB.Activate()
            oWkS.Activate()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' Dropping the references and collecting lets the COM objects be released, so
            ' EXCEL.EXE can end once the user closes it.
            oData = Nothing
            oWkS = Nothing
            oWkB = Nothing
            oAPP = Nothing

            GC.Collect()

        Catch ex As Exception

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' auch hier sind die Exel Objekte = nothing zu setzen
            ' andernfalls verbleiben EXCEL.EXE Leichen im RAM => Speicherschwund
            oWkS = Nothing
            oWkB = Nothing
            oAPP = Nothing
            GC.Collect()

            ' The error is rethrown only after the cursor is reset and the references are
            ' released, so the caller still sees it.
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Liefert eine rendom Vorgabe
    ''' </summary>
    ''' <param name="minimum"></param>
    ''' <param name="maximum"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetRandom(ByVal minimum As Integer, _
                                     ByVal maximum As Integer) As Integer
        ' Rnd returns a value in [0, 1), so the result lies between minimum and maximum, both
        ' included. For example, minimum 1 and maximum 6 give Floor(6 * Rnd) in 0..5, plus 1, so
        ' 1..6.
        Return CInt(Math.Floor((maximum - minimum + 1) * Rnd())) + minimum
    End Function

    ''' <summary>
    ''' The checks run in order: grid cell, grid column, TextBox, ComboBox, CheckBox. The first one
    ''' whose type matches sets Exec and skips the rest. Any other type, a missing binding or an
    ''' exception yields "".
    ''' </summary>
    Friend Shared Function GetControlDataProperty(ByVal c As Object) As String
        ' Liefert die Eigenschaft oder den ValueMember aus einer Control.DataBindings Property 
        Dim CDP As String = ""
        Dim Exec As Boolean = False

        ' Das DataPropertyName Attribut
        ' Gilt für die Spalten eines Grids
        Try
            If TypeOf c Is DataGridViewCell Then
                Dim Column As DataGridViewCell = CType(c, DataGridViewCell)
                ' A cell not attached to a grid throws here, and the result is then "".
                CDP = Column.DataGridView.Columns(Column.ColumnIndex).DataPropertyName
                Exec = True
            End If
        Catch ex As Exception
            CDP = ""
        End Try

        ' das muss ein Spaltencodiertee sein
        If Not Exec Then
            Try
                If TypeOf c Is DataGridViewColumn Then
                    CDP = CType(c, DataGridViewColumn).DataPropertyName
                    Exec = True
                End If
            Catch ex As Exception
                CDP = ""
            End Try
        End If

        ' es muss sich um einen TextCOntrol handeln
        If Not Exec Then

            Try
                If TypeOf c Is System.Windows.Forms.TextBox Then
                    Dim TX As TextBox = CType(c, TextBox)
                    For Each B As Binding In TX.DataBindings
                        ' Only a binding on Text counts; bindings on other TextBox properties are
                        ' ignored.
                        If B.PropertyName = "Text" Then
                            CDP = B.BindingMemberInfo.BindingField
                            Exec = True
                            Exit For
                        End If
                    Next

                End If
            Catch ex As Exception
                CDP = ""
            End Try

        End If

        ' handelt es sich um einen Combobox ?
        If Not Exec Then

            Try
                If TypeOf c Is System.Windows.Forms.ComboBox Then
                    Dim CB As ComboBox = CType(c, ComboBox)
                    ' Exec is set before the search, so a ComboBox always ends the lookup here,
                    ' even with no matching binding.
                    Exec = True
                    If CType(CB.DataBindings, System.Object) IsNot Nothing Then
                        CDP = ""
                        For Each B As Binding In CB.DataBindings
                            If B.PropertyName = "SelectedValue" Then
                                CDP = B.BindingMemberInfo.BindingField
                                Exit For
                            End If
                        Next
                    End If

                    ' Without a SelectedValue binding, ValueMember is returned instead.
                    If CDP = "" Then CDP = CB.ValueMember
                End If
            Catch ex As Exception
                CDP = ""
            End Try
        End If

        ' handelt es sich um einen checkbox ?
        If Not Exec Then
            Try
                If TypeOf c Is System.Windows.Forms.CheckBox Then
                    Dim CK As CheckBox = CType(c, CheckBox)
                    ' Unlike the ComboBox, a CheckBox has no fallback, so no Checked binding
                    ' yields "".
                    Exec = True
                    If CType(CK.DataBindings, System.Object) IsNot Nothing Then
                        CDP = ""
                        For Each Bx As Binding In CK.DataBindings
                            If Bx.PropertyName = "Checked" Then
                                CDP = Bx.BindingMemberInfo.BindingField
                                Exit For
                            End If
                        Next
                    End If

                End If
            Catch ex As Exception
                CDP = ""
            End Try
        End If


        Return CDP
    End Function

    ''' <summary>
    ''' Kuerzung der Deptiornummer
    ''' </summary>
    ''' <param name="DebtorNo"></param>
    ''' <param name="Direction"></param>
    ''' <returns></returns>
    ''' <remarks>Es geht um die DEBIS Nummern, die netto in SALES Datenbank max. 6 Stellen haben
    ''' Wenn die DB aber 7 stellen hat, wird Debtor No von vorne oder hinten abgeschnittan um die Join bewegungsdaten
    ''' mit Adressen zu verkoppeln. Denn bei systemuebergreifender Verarbeitung werden Bewegungsdaten aus SALES
    ''' und Adressen aus SELVEVEL genommen. in Sales ist die Deptior max 6 stellig, aber SELVEVEL erlaubt 7 stellig
    ''' naturgemaess gibt es mehre Adressen, die sich nur in der First oder letzen stelle unterscheiden.
    ''' </remarks>
    Friend Shared Function CutDebtorNo(ByVal DebtorNo As Integer, ByVal Direction As clsSELVEVELBase.DebtorNoCutDirection) As Integer
        Dim rv As Integer = DebtorNo
        Dim sdebtorno As String = DebtorNo.ToString.Trim
        ' Values with up to six characters are returned unchanged.
        If sdebtorno.Length > 6 Then
            If Direction = clsSELVEVELBase.DebtorNoCutDirection.FromLeft Then
                ' Example: 1234567 cut FromLeft gives 234567, and cut FromRight it gives 123456.
                ' The minus sign counts as a character, so -1234567 cut FromLeft gives 234567.
                Do Until sdebtorno.Length <= 6
                    sdebtorno = sdebtorno.Substring(1, sdebtorno.Length - 1)
                Loop
            End If
            If Direction = clsSELVEVELBase.DebtorNoCutDirection.FromRight Then
                Do Until sdebtorno.Length <= 6
                    sdebtorno = sdebtorno.Substring(0, sdebtorno.Length - 1)
                Loop
            End If
            ' If Direction is neither value, the string is unchanged and the original number comes
            ' back.
            rv = CInt(sdebtorno)
        End If
        Return rv
    End Function

End Class
