' Migrates an XML-stored database, a main DataSet file plus one XML file per mandate, from an
' older version up to a required one. Update reads the main file, backs up every file in the
' converter's data folder, then runs the version steps in a fixed order, each one advancing the
' version string the next step checks. Each step changes the main DataSet in memory and rewrites
' the mandate files listed in tabMandateList one by one, keeping a _SIC copy of each so that a
' failing mandate can be rolled back. The main file is written only after the last step succeeds;
' any exception restores the whole folder from the backup.
Imports System.IO

Friend Class clsSELVEVELUpdater
    ''' <summary>
    ''' Supplies DataPath, the folder in which every mandate file, _SIC copy and backup directory is
    ''' built.
    ''' </summary>
    Private _Converter As SELVEVEL.clsSELVEVELBase = Nothing
    ''' <summary>
    ''' Set at the start of each Update call and read by BackupData to name the backup directory, so
    ''' BackupData must only run after Update has stored them.
    ''' </summary>
    Private _FromVersion As String = ""
    Private _RequiredVersion As String = ""
    Friend Sub New(ByVal Converter As clsSELVEVELBase)
        _Converter = Converter
    End Sub

    ''' <summary>
    ''' Compares names case-insensitively by upper-casing both sides, so "opfrom" matches an
    ''' existing "OPFrom"; a table with no columns returns False.
    ''' </summary>
    Private Function ColumnExists(ByVal Table As DataTable, ByVal ColumnName As String) As Boolean
        ColumnExists = False

        ColumnName = ColumnName.ToUpper

        For Each Column As DataColumn In Table.Columns
            If Column.ColumnName.ToUpper = ColumnName Then
                ColumnExists = True
                Exit For
            End If
        Next Column
    End Function

    ''' <summary>
    ''' A missing table makes the Tables indexer return Nothing, and the Rows access on Nothing
    ''' throws; that exception is what turns the result into False. Any other exception on that line
    ''' would also read as "table missing".
    ''' </summary>
    Private Function TableExists(ByVal DataSet As DataSet, ByVal TableName As String) As Boolean
        TableExists = True

        Try
            Dim RowCount As Integer = DataSet.Tables(TableName).Rows.Count
        Catch ex As Exception
            TableExists = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every file directly in DataPath whose name contains _SIC in any letter case;
    ''' subfolders are not searched.
    ''' </summary>
    Private Sub CleanDataPath(ByVal DataPath As String)
        Dim Files As String() = System.IO.Directory.GetFiles(DataPath)

        ' An empty folder yields an empty array, so nothing is deleted.
        If Not Files Is Nothing AndAlso Files.Length > 0 Then
            For Each f As String In Files
                If System.IO.Path.GetFileName(f).ToUpper.Contains("_SIC") Then
                    System.IO.File.Delete(f)
                End If
            Next f
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one step ran and the result matched RequiredDataBaseVersion;
    ''' throws on any failure after the folder has been restored from the backup. Calls the steps in
    ''' ascending order, and a later step relies on columns added by an earlier one within the same
    ''' in-memory DataSet.
    ''' </summary>
    Friend Function Update(ByVal DataSetFileName As String, ByVal CurrentDataBaseVersion As String, ByVal RequiredDataBaseVersion As String) As Boolean
        ' Stays False when CurrentDataBaseVersion already equals RequiredDataBaseVersion: no step
        ' runs, the target check passes, and the unchanged file is written back and the backup
        ' removed.
        Update = False

        Dim Proceed As Boolean = True
        Dim TempDataSet As System.Data.DataSet = Nothing
        Dim BackupDirectory As String = ""
        Dim StartVersion As String = ""
        Dim BackupCreated As Boolean = False

        _FromVersion = CurrentDataBaseVersion
        _RequiredVersion = RequiredDataBaseVersion

        ' The main file is read before any backup exists, so a read failure propagates without
        ' touching the folder.
        If Proceed Then
            TempDataSet = New System.Data.DataSet
            TempDataSet.ReadXml(DataSetFileName)
        End If

        ' Each step copies mandate files to _SIC names with File.Copy, which does not overwrite,
        ' so a leftover _SIC file would make that copy throw; removing them first also keeps them
        ' out of the backup.
        CleanDataPath(_Converter.DataPath)
        Try
            If Proceed Then
                ' BackupCreated is set only after the copy finished, so a failure inside
                ' BackupData does not trigger a restore from an incomplete backup.
                BackupDirectory = BackupData()
                BackupCreated = True
            End If

            If Proceed Then
                ' The checks are separate Ifs, not ElseIf, so one call runs every step from the
                ' start version to the last. Starting at "15.1.1" runs the 15.1.1, 16.3.1, 17.6.1,
                ' 17.7.1, 17.7.2 and 17.10.1 steps and ends at "18.3.1".
                If CurrentDataBaseVersion = "14.4.1" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_14_4_1_To_14_9_1(TempDataSet)
                    CurrentDataBaseVersion = "14.9.1"
                    Update = True
                End If

                If CurrentDataBaseVersion = "14.9.1" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_14_9_1_To_15_1_1(TempDataSet)
                    CurrentDataBaseVersion = "15.1.1"
                    Update = True
                End If

                If CurrentDataBaseVersion = "15.1.1" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_15_1_1_To_16_3_1(TempDataSet)
                    CurrentDataBaseVersion = "16.3.1"
                    Update = True
                End If

                If CurrentDataBaseVersion = "16.3.1" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_16_3_1_To_17_6_1(TempDataSet)
                    CurrentDataBaseVersion = "17.6.1"
                    Update = True
                End If

                If CurrentDataBaseVersion = "17.6.1" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_17_6_1_To_17_7_1(TempDataSet)
                    CurrentDataBaseVersion = "17.7.1"
                    Update = True
                End If

                If CurrentDataBaseVersion = "17.7.1" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_17_7_1_To_17_7_2(TempDataSet)
                    CurrentDataBaseVersion = "17.7.2"
                    Update = True
                End If

                If CurrentDataBaseVersion = "17.7.2" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_17_7_2_To_17_10_1(TempDataSet)
                    CurrentDataBaseVersion = "17.10.1"
                    Update = True
                End If

                ' Last step in the chain; no step exists beyond "18.3.1", so a new step must be
                ' appended after this block for the chain to reach it.
                If CurrentDataBaseVersion = "17.10.1" Then
                    If StartVersion.Length = 0 Then StartVersion = CurrentDataBaseVersion
                    Update_17_10_1_To_18_3_1(TempDataSet)
                    CurrentDataBaseVersion = "18.3.1"
                    Update = True
                End If
            End If

            'Überprüfung des Konvertierungsziels
            If Proceed AndAlso CurrentDataBaseVersion <> RequiredDataBaseVersion Then
                ' Catches both an unknown start version (no step runs and the version is
                ' unchanged) and a required version below "18.3.1": since the chain always runs to
                ' its end, "14.4.1" with required "17.6.1" ends at "18.3.1" and throws here, which
                ' restores the backup.
                Throw New System.ApplicationException("Die Datenbank konnte nicht von Version " & CurrentDataBaseVersion & " auf die Version " & RequiredDataBaseVersion & " aktualisiert werden!")
            End If

            If Proceed Then
                ' The main file is overwritten only here, after every step and the target check
                ' have passed.
                TempDataSet.AcceptChanges()
                TempDataSet.WriteXml(DataSetFileName)
                TempDataSet.Dispose()
            End If

            If Proceed Then
                ' Deleted only on success; the Catch path removes it through RestoreBackupData
                ' instead.
                Me.ClearBackupData(BackupDirectory)
            End If

        Catch ex As Exception
            ' Mandate files already rewritten by earlier successful steps are overwritten again
            ' with their backed-up copies, so the folder returns to the state before this Update
            ' call.
            If BackupCreated Then
                RestoreBackupData(BackupDirectory)
            End If
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For DataPath "C:\Data", from "14.9.1" to "18.3.1" this gives "C:\Data\BackUp_14_9_1_18_3_1",
    ''' so the same version pair always reuses the same directory.
    ''' </summary>
    Private Function BackupData() As String
        '***********************************************************
        'Beschreibung:  Erzeugt ein Backup der relevanten Daten, so 
        'dass ein Wiederherstellen im Fehlerfall möglich ist
        'Rückgabewert: Name des Backup-Directories
        '***********************************************************
        BackupData = Me._Converter.DataPath & "\" & "BackUp_" & Me._FromVersion.Replace(".", "_") & "_" & Me._RequiredVersion.Replace(".", "_")

        ' Emptying a reused directory first is needed because File.Copy below does not overwrite
        ' existing files.
        If Not Directory.Exists(BackupData) Then Directory.CreateDirectory(BackupData)

        ' Evtl. vorhandene Dateien in diesem Verzeichnis löschen
        For Each s As String In System.IO.Directory.GetFiles(BackupData)
            File.Delete(s)
        Next s

        ' Only files directly in DataPath are copied; subfolders, including this backup directory
        ' itself, are not.
        Dim Files As String() = Directory.GetFiles(Me._Converter.DataPath)

        For Each s As String In Files
            Dim f As New FileInfo(s)

            Dim DestFile As String = BackupData & "\" & f.Name

            File.Copy(s, DestFile)
        Next s
    End Function

    ''' <summary>
    ''' Directory.Delete without the recursive flag only removes an empty directory, so the files
    ''' are deleted first; a subfolder inside the backup directory would make it throw.
    ''' </summary>
    Private Sub ClearBackupData(ByVal BackUpDirectoryName As String)
        '***********************************************************
        'Beschreibung:  Löscht das Backup des Directories
        '***********************************************************
        For Each s As String In System.IO.Directory.GetFiles(BackUpDirectoryName)
            File.Delete(s)
        Next s

        Directory.Delete(BackUpDirectoryName)
    End Sub

    ''' <summary>
    ''' Files with the same name in DataPath are replaced by the backed-up copies; files created
    ''' after the backup that have no copy there are left in place.
    ''' </summary>
    Private Sub RestoreBackupData(ByVal BackupDirectoryName As String)
        '***********************************************************
        'Beschreibung:  Wiederherstellen der Backup-Daten
        '***********************************************************

        Dim Files As String() = Directory.GetFiles(BackupDirectoryName)

        For Each s As String In Files
            Dim f As New FileInfo(s)

            Dim DestFile As String = Me._Converter.DataPath & "\" & f.Name

            ' File.Copy does not overwrite, hence the delete before it.
            If File.Exists(DestFile) Then File.Delete(DestFile)

            File.Copy(s, DestFile)
        Next s

        ' The backup is removed after restoring, so a later Update call with the same versions
        ' starts from a fresh backup.
        Me.ClearBackupData(BackupDirectoryName)
    End Sub

    ''' <summary>
    ''' Only stamps the version on each mandate file and on the main DataSet; the per-mandate loop
    ''' here is the pattern every other step repeats.
    ''' </summary>
    Private Sub Update_14_4_1_To_14_9_1(TempDataSet As System.Data.DataSet)
        '******************************************************************************
        'Beschreibung:	Aktualisierung der Datenbank von 14.4.1 auf 14.9.1
        '******************************************************************************
        Dim ex As Exception = Nothing

        ' A main file without tabMandateList has no mandate files to update, and only the version
        ' stamp below is applied.
        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each row As DataRow In .Rows
                    ' The value is converted to Integer, so a missing or non-numeric MandateID
                    ' throws before any copy of that mandate exists.
                    Dim sMandateID As Integer = row("MandateID")

                    ' MandateID 42 gives DataPath\42.XML as the mandate file and
                    ' DataPath\42_SIC.XML as its copy.
                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    ' The copy is made before the mandate file is rewritten, so the list only ever
                    ' holds copies of files that may have been changed.
                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    ' Each mandate file is read, changed and written back in place; the _SIC copy
                    ' holds its state from before this step.
                    Try
                        Dim SessionData As New DataSet
                        SessionData.ReadXml(SourceFileName)
                        SessionUpdate_14_4_1_To_14_9_1(SessionData)
                        SessionData.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        ' Stops at the first failing mandate; mandates after it were neither
                        ' copied nor changed.
                        Exit For
                    End Try
                Next

                ' On success the copies are no longer needed, leaving only the updated mandate
                ' files.
                If CreateOK Then
                    For Each f As String In FileList
                        If File.Exists(f) Then File.Delete(f)
                    Next
                End If

                ' Every processed mandate, including the failing one, is restored by moving its
                ' copy back over the rewritten file: DataPath\42_SIC.XML becomes DataPath\42.XML
                ' again.
                If Not CreateOK Then
                    For Each f As String In FileList
                        Dim destFile As String = f.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(f, destFile)
                    Next f
                    ' The main DataSet has not been stamped yet, so Update's Catch sees the
                    ' failure and restores the full backup as well.
                    Throw ex
                End If
            End With
        End If

        ' tabDataBaseVersion must exist and hold at least one row; the version lives in its first
        ' row.
        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "14.9.1"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Only stamps the mandate file's own version row; this step changes no other mandate data.
    ''' </summary>
    Private Sub SessionUpdate_14_4_1_To_14_9_1(SessionDataSet As System.Data.DataSet)
        With SessionDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "14.9.1"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Same per-mandate copy, update and rollback pattern as the 14.4.1 step; the mandate change
    ''' itself is in SessionUpdate_14_9_1_To_15_1_1.
    ''' </summary>
    Private Sub Update_14_9_1_To_15_1_1(TempDataSet As System.Data.DataSet)
        '******************************************************************************
        'Beschreibung:	Aktualisierung der Datenbank von 14.9.1 auf 15.1.1
        '******************************************************************************
        Dim ex As Exception = Nothing

        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each row As DataRow In .Rows
                    Dim sMandateID As Integer = row("MandateID")

                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    Try
                        Dim SessionData As New DataSet
                        SessionData.ReadXml(SourceFileName)
                        SessionUpdate_14_9_1_To_15_1_1(SessionData)
                        SessionData.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        Exit For
                    End Try
                Next

                If CreateOK Then
                    For Each f As String In FileList
                        If File.Exists(f) Then File.Delete(f)
                    Next
                End If

                If Not CreateOK Then
                    For Each f As String In FileList
                        Dim destFile As String = f.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(f, destFile)
                    Next f
                    Throw ex
                End If
            End With
        End If

        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "15.1.1"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Mandate files without tabSELVEVELObligos only get the version stamp.
    ''' </summary>
    Private Sub SessionUpdate_14_9_1_To_15_1_1(SessionDataSet As System.Data.DataSet)
        Dim Table As DataTable

        If TableExists(SessionDataSet, "tabSELVEVELObligos") Then
            Table = SessionDataSet.Tables("tabSELVEVELObligos")

            ' Columns are added only when missing, so running this on a file that already has them
            ' does not throw a duplicate-column error.
            If Not ColumnExists(Table, "OPFrom") Then Table.Columns.Add(New DataColumn("OPFrom", GetType(Date)))
            If Not ColumnExists(Table, "OPTo") Then Table.Columns.Add(New DataColumn("OPTo", GetType(Date)))

            For Each Row As DataRow In Table.Rows
                ' Every row, including one with existing values, is set to the range 2000-01-01 to
                ' 2050-12-31; "OpFrom" finds the "OPFrom" column because DataRow lookup by name
                ' falls back to a case-insensitive match.
                Row("OpFrom") = New Date(2000, 1, 1)
                Row("OpTo") = New Date(2050, 12, 31)
                Row.AcceptChanges()
            Next
        End If

        With SessionDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "15.1.1"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Same per-mandate pattern as the earlier steps; the mandate change is in
    ''' SessionUpdate_15_1_1_To_16_3_1.
    ''' </summary>
    Private Sub Update_15_1_1_To_16_3_1(TempDataSet As System.Data.DataSet)
        '******************************************************************************
        'Beschreibung:	Aktualisierung der Datenbank von 15.1.1 auf 16.3.1
        '******************************************************************************
        Dim ex As Exception = Nothing

        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each row As DataRow In .Rows
                    Dim sMandateID As Integer = row("MandateID")

                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    Try
                        Dim SessionData As New DataSet
                        SessionData.ReadXml(SourceFileName)
                        SessionUpdate_15_1_1_To_16_3_1(SessionData)
                        SessionData.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        Exit For
                    End Try
                Next

                If CreateOK Then
                    For Each f As String In FileList
                        If File.Exists(f) Then File.Delete(f)
                    Next
                End If

                If Not CreateOK Then
                    For Each f As String In FileList
                        Dim destFile As String = f.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(f, destFile)
                    Next f
                    Throw ex
                End If
            End With
        End If

        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "16.3.1"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    Private Sub SessionUpdate_15_1_1_To_16_3_1(SessionDataSet As System.Data.DataSet)
        Dim Table As DataTable

        If TableExists(SessionDataSet, "tabMandateSettings") Then
            Table = SessionDataSet.Tables("tabMandateSettings")

            ' Added as a Boolean column only if missing; existing values are still overwritten
            ' below.
            If Not ColumnExists(Table, "SetDueToDate") Then Table.Columns.Add(New DataColumn("SetDueToDate", GetType(Boolean)))

            For Each Row As DataRow In Table.Rows
                ' The text "true" is converted to the column's Boolean type on assignment, so
                ' every row ends up True.
                Row("SetDueToDate") = "true"
                Row.AcceptChanges()
            Next
        End If

        With SessionDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "16.3.1"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Adds ASPMode to the main settings and only stamps the mandate files; the 17.7.2 step later
    ''' reads ASPMode from the first row.
    ''' </summary>
    Private Sub Update_16_3_1_To_17_6_1(TempDataSet As System.Data.DataSet)
        '******************************************************************************
        'Beschreibung:	Aktualisierung der Datenbank von 16.3.1 auf 17.6.1
        'Besonderheit:  Es wird der ASP Mode hinzugef.
        '******************************************************************************
        Dim Table As System.Data.DataTable

        'Datenbank aktualisieren

        ' tabGeneralSettings ergänzen
        If TableExists(TempDataSet, "tabGeneralSettings") Then
            Table = TempDataSet.Tables("tabGeneralSettings")

            ' The column is added only if missing, yet the first row is set to false in both
            ' cases.
            If Not ColumnExists(Table, "ASPMode") Then Table.Columns.Add(New System.Data.DataColumn("ASPMode", GetType(Boolean)))

            ' Rows(0) requires tabGeneralSettings to hold at least one row; an empty table throws
            ' here and fails the whole update.
            With Table.Rows(0)
                .Item("ASPMode") = "false"
                .AcceptChanges()
            End With
        End If

        ' Session updaten (nur bei FMN. Beim Einzelrechner gibt es kein Mandantenobjekt)
        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim ex As Exception = Nothing
                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each row As DataRow In .Rows
                    Dim sMandateID As Integer = row("MandateID")

                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    Try
                        Dim SessionDateSet As New System.Data.DataSet
                        SessionDateSet.ReadXml(SourceFileName)
                        SessionUpdate_16_3_1_To_17_6_1(SessionDateSet)
                        SessionDateSet.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        Exit For
                    End Try
                Next

                If CreateOK Then
                    For Each s As String In FileList
                        If File.Exists(s) Then File.Delete(s)
                    Next
                End If

                If Not CreateOK Then
                    For Each s As String In FileList
                        Dim destFile As String = s.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(s, destFile)
                    Next s
                    Throw ex
                End If
            End With
        End If

        ' Datenbankversion festschreiben
        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.6.1"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    Private Sub SessionUpdate_16_3_1_To_17_6_1(SessionDataSet As System.Data.DataSet)
        ' Datenbankversion festschreiben
        With SessionDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.6.1"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Adds a lookup table of cut directions to the main DataSet and a DebtorNoCutDirection setting
    ''' to each mandate file.
    ''' </summary>
    Private Sub Update_17_6_1_To_17_7_1(TempDataSet As System.Data.DataSet)
        '******************************************************************************
        'Beschreibung:	Aktualisierung der Datenbank von 17.6.1 auf 17.7.1
        'Besonderheit:  Datenfeld für das Kürzen der Debitorennummer 
        '******************************************************************************
        Dim Table As System.Data.DataTable

        'Datenbank aktualisieren

        ' tabDebtorNoCutDirections
        If Not TableExists(TempDataSet, "tabDebtorNoCutDirections") Then
            ' Built only when missing, so an existing table and its rows are kept unchanged.
            Table = New DataTable("tabDebtorNoCutDirections")
            TempDataSet.Tables.Add(Table)
            Table.Columns.Add(New System.Data.DataColumn("DebtorNoCutDirection", GetType(Integer)))
            Table.Columns.Add(New System.Data.DataColumn("Description", GetType(String)))

            ' Two rows: direction 0 with "von links" and 1 with "von rechts"; the mandate step
            ' stores one of these numbers, defaulting to 1.
            Dim Row As DataRow = Table.NewRow
            Row("DebtorNoCutDirection") = 0
            Row("Description") = "von links"
            Table.Rows.Add(Row)

            Dim Row2 As DataRow = Table.NewRow
            Row2("DebtorNoCutDirection") = 1
            Row2("Description") = "von rechts"
            Table.Rows.Add(Row2)

            Table.AcceptChanges()
        End If

        ' Session updaten (nur bei FMN. Beim Einzelrechner gibt es kein Mandantenobjekt)
        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim ex As Exception = Nothing
                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each Row As DataRow In .Rows
                    Dim sMandateID As Integer = Row("MandateID")

                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    Try
                        Dim SessionDateSet As New System.Data.DataSet
                        SessionDateSet.ReadXml(SourceFileName)
                        SessionUpdate_17_6_1_To_17_7_1(SessionDateSet)
                        SessionDateSet.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        Exit For
                    End Try
                Next

                If CreateOK Then
                    For Each s As String In FileList
                        If File.Exists(s) Then File.Delete(s)
                    Next
                End If

                If Not CreateOK Then
                    For Each s As String In FileList
                        Dim destFile As String = s.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(s, destFile)
                    Next s
                    Throw ex
                End If
            End With
        End If

        ' Datenbankversion festschreiben
        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.7.1"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    Private Sub SessionUpdate_17_6_1_To_17_7_1(SessionDataSet As System.Data.DataSet)
        Dim Table As DataTable

        If TableExists(SessionDataSet, "tabMandateSettings") Then
            Table = SessionDataSet.Tables("tabMandateSettings")

            ' Existing values are kept when the column is already there; only a newly added column
            ' has every row set to 1.
            If Not ColumnExists(Table, "DebtorNoCutDirection") Then
                Table.Columns.Add(New System.Data.DataColumn("DebtorNoCutDirection", GetType(Integer)))
                For Each Row As DataRow In Table.Rows
                    Row("DebtorNoCutDirection") = 1
                Next
            End If

            Table.AcceptChanges()
        End If

        ' Datenbankversion festschreiben
        With SessionDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.7.1"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Adds the filter operator lookup table to the main DataSet and converts the two old exclusion
    ''' flags in each mandate file into one Datev filter.
    ''' </summary>
    Private Sub Update_17_7_1_To_17_7_2(TempDataSet As System.Data.DataSet)
        '******************************************************************************
        'Beschreibung:	Aktualisierung der Datenbank von 17.7.1 auf 17.7.2
        'Besonderheit:  Erweiterung der Filtereinstellungen. Default-Filteroperator 
        'beim ExportToFileSettin je Datev-Meta-Tabelle.
        '******************************************************************************
        Dim Table As System.Data.DataTable

        'Datenbank aktualisieren

        ' tabOperatorInfos
        If Not TableExists(TempDataSet, "tabOperatorInfos") Then
            ' Created only when missing. IDs 0 to 8 map to the operator texts; only ID 3 ("ist
            ' leer") and ID 4 ("ist nicht leer") have OperatorValueRequired false, as they compare
            ' against no value.
            Table = New DataTable("tabOperatorInfos")
            With Table.Columns
                .Add(New System.Data.DataColumn("ID", GetType(Integer)))
                .Add(New System.Data.DataColumn("OperatorText", GetType(String)))
                .Add(New System.Data.DataColumn("OperatorValueRequired", GetType(Boolean)))
            End With

            TempDataSet.Tables.Add(Table)

            Dim NewRow As DataRow = Table.NewRow
            NewRow("ID") = 0
            NewRow("OperatorText") = "nicht ausgewählt"
            NewRow("OperatorValueRequired") = "true"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 1
            NewRow("OperatorText") = "enthält"
            NewRow("OperatorValueRequired") = "true"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 2
            NewRow("OperatorText") = "enthält nicht"
            NewRow("OperatorValueRequired") = "true"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 3
            NewRow("OperatorText") = "ist leer"
            NewRow("OperatorValueRequired") = "false"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 4
            NewRow("OperatorText") = "ist nicht leer"
            NewRow("OperatorValueRequired") = "false"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 5
            NewRow("OperatorText") = "beginnt mit"
            NewRow("OperatorValueRequired") = "true"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 6
            NewRow("OperatorText") = "endet mit"
            NewRow("OperatorValueRequired") = "true"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 7
            NewRow("OperatorText") = "ist gleich"
            NewRow("OperatorValueRequired") = "true"
            Table.Rows.Add(NewRow)

            NewRow = Table.NewRow
            NewRow("ID") = 8
            NewRow("OperatorText") = "ist nicht gleich"
            NewRow("OperatorValueRequired") = "true"
            Table.Rows.Add(NewRow)

            Table.AcceptChanges()
        End If

        ' Session updaten (nur bei FMN. Beim Einzelrechner gibt es kein Mandantenobjekt)
        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim ex As Exception = Nothing
                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each Row As DataRow In .Rows
                    Dim sMandateID As Integer = Row("MandateID")

                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    Try
                        Dim SessionDateSet As New System.Data.DataSet
                        SessionDateSet.ReadXml(SourceFileName)
                        SessionUpdate_17_7_1_To_17_7_2(SessionDateSet)
                        SessionDateSet.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        Exit For
                    End Try
                Next

                If CreateOK Then
                    For Each s As String In FileList
                        If File.Exists(s) Then File.Delete(s)
                    Next
                End If

                If Not CreateOK Then
                    For Each s As String In FileList
                        Dim destFile As String = s.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(s, destFile)
                    Next s
                    Throw ex
                End If
            End With
        End If

        ' Datenbankversion festschreiben
        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.7.2"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Mandate files without tabMandateSettings only get the version stamp.
    ''' </summary>
    Private Sub SessionUpdate_17_7_1_To_17_7_2(SessionDataSet As System.Data.DataSet)
        Dim Table As DataTable

        If TableExists(SessionDataSet, "tabMandateSettings") Then
            Table = SessionDataSet.Tables("tabMandateSettings")

            ' The five filter columns are added independently, so a file that already has some of
            ' them gets only the missing ones.
            If Not ColumnExists(Table, "UseDatevFields") Then Table.Columns.Add(New System.Data.DataColumn("UseDatevFields", GetType(Boolean)))
            If Not ColumnExists(Table, "DatevFieldName") Then Table.Columns.Add(New System.Data.DataColumn("DatevFieldName", GetType(String)))
            If Not ColumnExists(Table, "DatevFieldUseMode") Then Table.Columns.Add(New System.Data.DataColumn("DatevFieldUseMode", GetType(Integer)))
            If Not ColumnExists(Table, "DatevFieldOperator") Then Table.Columns.Add(New System.Data.DataColumn("DatevFieldOperator", GetType(String)))
            If Not ColumnExists(Table, "DatevFieldValue") Then Table.Columns.Add(New System.Data.DataColumn("DatevFieldValue", GetType(String)))

            ' Every row is first reset to the no-filter defaults, then the two old exclusion flags
            ' are mapped onto the single Datev filter. If both flags are true, the AnsprechpKund
            ' filter wins because it is assigned last: DatevFieldName AnsprechpKunde with value P.
            For Each Row As DataRow In Table.Rows
                Row("UseDatevFields") = "false"
                Row("DatevFieldName") = ""
                Row("DatevFieldUseMode") = clsDatevDebtors.DatevFieldUseMode.None
                ' The operator is stored as its text, the same strings as OperatorText in
                ' tabOperatorInfos ("nicht ausgewählt" for ID 0, "ist gleich" for ID 7), not as
                ' the numeric ID.
                Row("DatevFieldOperator") = "nicht ausgewählt"
                Row("DatevFieldValue") = ""

                ' Both ExcludeInfoInhalt10 and ExcludeAccountAnsprechpKund must exist and hold a
                ' value in every row; a missing column or an empty value makes this line or the
                ' next check throw, which rolls back the mandate files of this step.
                If CBool(Row("ExcludeInfoInhalt10")) = True Then
                    Row("UseDatevFields") = "true"
                    Row("DatevFieldName") = "Infoinhalt10"
                    Row("DatevFieldUseMode") = clsDatevDebtors.DatevFieldUseMode.Exclude
                    Row("DatevFieldOperator") = "ist gleich"
                    Row("DatevFieldValue") = "10"
                End If

                If CBool(Row("ExcludeAccountAnsprechpKund")) = True Then
                    Row("UseDatevFields") = "true"
                    Row("DatevFieldName") = "AnsprechpKunde"
                    Row("DatevFieldUseMode") = clsDatevDebtors.DatevFieldUseMode.Exclude
                    Row("DatevFieldOperator") = "ist gleich"
                    Row("DatevFieldValue") = "P"
                End If
            Next

            Table.AcceptChanges()
        End If

        ' Datenbankversion festschreiben
        With SessionDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.7.2"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Copies ASPMode into a new startup setting in the main DataSet and only stamps the mandate
    ''' files.
    ''' </summary>
    Private Sub Update_17_7_2_To_17_10_1(TempDataSet As System.Data.DataSet)
        ' tabGeneralSettings
        With TempDataSet.Tables("tabGeneralSettings")
            ' Unlike the other steps this one does not check that tabGeneralSettings exists, and
            ' its first row must be present; the new column is a String column holding "true" or
            ' "false".
            If Not ColumnExists(TempDataSet.Tables("tabGeneralSettings"), "ActivateASPModeFromStart") Then
                TempDataSet.Tables("tabGeneralSettings").Columns.Add("ActivateASPModeFromStart", GetType(String))
            End If
            With .Rows(0)
                .Item("ActivateASPModeFromStart") = "false"
                ' "ASPMODE" finds the ASPMode column through the case-insensitive name lookup;
                ' CBool accepts either a Boolean value or the text "true"/"false" read back from
                ' XML.
                If CBool(TempDataSet.Tables("tabGeneralSettings").Rows(0).Item("ASPMODE")) = True Then
                    .Item("ActivateASPModeFromStart") = "true"
                End If
            End With
            .AcceptChanges()
        End With

        ' Session updaten (nur bei FMN. Beim Einzelrechner gibt es kein Mandantenobjekt)
        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim ex As Exception = Nothing
                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each Row As DataRow In .Rows
                    Dim sMandateID As Integer = Row("MandateID")

                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    Try
                        Dim SessionData As New DataSet
                        SessionData.ReadXml(SourceFileName)
                        SessionUpdate_17_7_2_To_17_10_1(SessionData)
                        SessionData.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        Exit For
                    End Try
                Next

                If CreateOK Then
                    For Each f As String In FileList
                        If File.Exists(f) Then File.Delete(f)
                    Next
                End If

                If Not CreateOK Then
                    For Each f As String In FileList
                        Dim destFile As String = f.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(f, destFile)
                    Next f
                    Throw ex
                End If
            End With
        End If

        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.10.1"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    Private Sub SessionUpdate_17_7_2_To_17_10_1(SessionDataSet As System.Data.DataSet)
        With SessionDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "17.10.1"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Changes only the mandate files, then stamps "18.3.1" on the main DataSet.
    ''' </summary>
    Private Sub Update_17_10_1_To_18_3_1(TempDataSet As System.Data.DataSet)
        '******************************************************************************
        'Beschreibung:	Aktualisierung der Datenbank von 17.10.1 auf 18.3.1
        '******************************************************************************
        If TableExists(TempDataSet, "tabMandateList") Then
            With TempDataSet.Tables("tabMandateList")

                Dim ex As Exception = Nothing
                Dim FileList As New List(Of String)
                Dim CreateOK As Boolean = True

                For Each row As DataRow In .Rows
                    Dim sMandateID As Integer = row("MandateID")

                    Dim SourceFileName As String = sMandateID.ToString.Trim & ".XML"
                    Dim DestFileName As String = sMandateID.ToString.Trim & "_SIC.XML"

                    SourceFileName = _Converter.DataPath & "\" & SourceFileName
                    DestFileName = _Converter.DataPath & "\" & DestFileName

                    File.Copy(SourceFileName, DestFileName)
                    FileList.Add(DestFileName)

                    Try
                        Dim SessionData As New DataSet
                        SessionData.ReadXml(SourceFileName)
                        SessionUpdate_17_10_1_To_18_3_1(SessionData)
                        SessionData.WriteXml(SourceFileName)
                    Catch tex As Exception
                        CreateOK = False
                        ex = tex
                        Exit For
                    End Try
                Next

                If CreateOK Then
                    For Each f As String In FileList
                        If File.Exists(f) Then File.Delete(f)
                    Next
                End If

                If Not CreateOK Then
                    For Each f As String In FileList
                        Dim destFile As String = f.Replace("_SIC", "")
                        If File.Exists(destFile) Then File.Delete(destFile)
                        File.Move(f, destFile)
                    Next f
                    Throw ex
                End If
            End With
        End If

        With TempDataSet.Tables("tabDataBaseVersion")
            .Rows(0)("Version") = "18.3.1"
            .AcceptChanges()
        End With
        TempDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Adds financial-year and Datev settings to each mandate and rewrites its due dates into the
    ''' XML date form.
    ''' </summary>
    Private Sub SessionUpdate_17_10_1_To_18_3_1(SessionDataSet As System.Data.DataSet)
        Dim Table As DataTable

        ' tabMandateSettings
        Table = SessionDataSet.Tables("tabMandateSettings")

        If Not ColumnExists(Table, "FinancialYearBeginDay") Then Table.Columns.Add(New DataColumn("FinancialYearBeginDay", GetType(Integer)))
        If Not ColumnExists(Table, "FinancialYearBeginMonth") Then Table.Columns.Add(New DataColumn("FinancialYearBeginMonth", GetType(Integer)))

        If Not ColumnExists(Table, "DatevOPDataCategoryID") Then Table.Columns.Add(New DataColumn("DatevOPDataCategoryID", GetType(String)))
        If Not ColumnExists(Table, "DatevOPDataFormatVersion") Then Table.Columns.Add(New DataColumn("DatevOPDataFormatVersion", GetType(String)))
        If Not ColumnExists(Table, "DatevDebtorsCategoryID") Then Table.Columns.Add(New DataColumn("DatevDebtorsCategoryID", GetType(String)))
        If Not ColumnExists(Table, "DatevDebtorsFormatVersion") Then Table.Columns.Add(New DataColumn("DatevDebtorsFormatVersion", GetType(String)))

        If Not ColumnExists(Table, "DatevDataPath") Then Table.Columns.Add(New DataColumn("DatevDataPath", GetType(String)))

        ' Only the first row receives the defaults: a financial year starting on day 1 of month 1,
        ' the four Datev IDs and versions as the strings shown, and an empty data path.
        With Table.Rows(0)
            .Item("FinancialYearBeginMonth") = 1
            .Item("FinancialYearBeginDay") = 1

            .Item("DatevOPDataCategoryID") = "37"
            .Item("DatevOPDataFormatVersion") = "3"
            .Item("DatevDebtorsCategoryID") = "16"
            .Item("DatevDebtorsFormatVersion") = "5"
            .Item("DatevDataPath") = ""
            Table.AcceptChanges()
        End With

        ' Datevop anpassen
        If TableExists(SessionDataSet, "tabDatevOP") Then
            ' Due dates are converted only when both tabDatevOP and its Faelligkeit column are
            ' present.
            Table = SessionDataSet.Tables("tabDatevOP")

            If ColumnExists(Table, "Faelligkeit") Then
                For Each Row As DataRow In Table.Rows
                    Dim Faelligkeit As String = Row("Faelligkeit").ToString.Trim
                    ' Every row first gets this fixed value, and an empty or "0000" due date keeps
                    ' it.
                    Row("Faelligkeit") = "0001-01-01T00:00:00+01:00"

                    ' Expects year, month and day as eight characters: 20180315 becomes
                    ' 2018-03-15T00:00:00, read back as that day at 00:00 local time. Any other
                    ' non-empty length throws, which fails this step for all clients.
                    If Faelligkeit.Length > 0 AndAlso Faelligkeit <> "0000" Then
                        If Faelligkeit.Length <> 8 Then
                            Throw New ApplicationException("Fehler bei der Aufbereitung des Datev-Fälligkeitsdatums")
                        Else
                            Dim Year As String = Faelligkeit.Substring(0, 4)
                            Dim Month As String = Faelligkeit.Substring(4, 2)
                            Dim Day As String = Faelligkeit.Substring(6, 2)

                            ' The date is rebuilt from the three substrings without checking they
                            ' are digits or a valid day, so "20181399" is written as
                            ' 2018-13-99T00:00:00 unchanged.
                            Row("Faelligkeit") = Year & "-" & Month & "-" & Day & "T00:00:00"
                        End If
                    End If
                Next
                Table.AcceptChanges()
            End If

        End If

        ' Datenbankversion festschreiben
        With SessionDataSet.Tables("tabDataBaseVersion")
            ' Stamped last, so a due date that throws above leaves this file's version at
            ' "17.10.1" when the rollback restores it.
            .Rows(0)("Version") = "18.3.1"
            .AcceptChanges()
        End With

        SessionDataSet.AcceptChanges()
    End Sub
End Class
