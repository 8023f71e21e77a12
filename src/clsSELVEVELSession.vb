' Opens and manages the working data of one mandate, kept in an XML database file named after the
' mandate ID. The constructor loads or creates that file through an xmlDBManager, makes a backup,
' checks the database version and then aligns the shadow tables with the lookup tables of the
' parent object. The Datev, Addison, settings and account-collection objects are created on first
' access and receive this session, so they all share its data set. Clear, GetDataStatus, Save and
' DeleteDataSet act on that shared data set and manager, and Dispose releases them.
Option Explicit On
Option Infer Off
Option Strict On
Imports ixnoviaUniversal

''' <summary>
''' Klasse, die die gesamte Basis für eine Session beinhaltet
''' </summary>
Friend Class clsSELVEVELSession
    Implements IDisposable


    ''' <summary>
    ''' Thrown by the constructor when the database manager reports the mandate's database as
    ''' locked, so callers can tell a lock apart from other start-up failures.
    ''' </summary>
    Friend Class MandateLockedException
        Inherits ApplicationException

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Carries a ready-made, user-facing message text for any other failure while the session
    ''' starts.
    ''' </summary>
    Friend Class SessionInitFailedException
        Inherits ApplicationException

        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    ''' <summary>
    ''' Has no message text, so a caller can recognise a cancel by its type alone.
    ''' </summary>
    Friend Class OperationAbortedByUserException
        Inherits ApplicationException
        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Ein Mandant wurde geändert. Ändere auch die Mandantendaten im übergeordneten Objekt
    ''' </summary>
    Friend Event MandateSettingsChanged(NewMandateNo As Integer, NewMandateName As String)
    ''' <summary>
    ''' Die Datenbank wird gerade gespeichert
    ''' </summary>
    Friend Event Saving()
    ''' <summary>
    ''' Die Datenbank wurde gerade gespeichert
    ''' </summary>
    Friend Event Saved()
    ''' <summary>
    ''' Die Session wird initialisiert.
    ''' </summary>
    Friend Event Initializing()
    ''' <summary>
    ''' Raised as the last step of a successful start, after the version check has passed.
    ''' </summary>
    Friend Event InitializingComplete()
    ''' <summary>
    ''' Raised in the error path before the manager is disposed and the exception is translated, so
    ''' the start has already failed when it fires.
    ''' </summary>
    Friend Event InitializingFailed()


    ''' <summary>
    ''' Die XML Datenbank der Session
    ''' </summary>
    Private _XMLDBManager As xmlDBManager = Nothing
    ''' <summary>
    ''' Der Datensatz der Session
    ''' </summary>
    Private _DataSet As dtsSELVEVELSession = Nothing
    ''' <summary>
    ''' Parent object given to the constructor; it supplies the messenger, the mandate list, the
    ''' expected database version, the lock file name and the lookup tables mirrored into the shadow
    ''' tables.
    ''' </summary>
    Private _Converter As clsSELVEVELBase = Nothing

    ''' <summary>
    ''' Message texts used to build the SessionInitFailedException messages.
    ''' </summary>
    Private _Messenger As Messenger = Nothing
    ''' <summary>
    ''' ID des zugehörigen Mandanten
    ''' </summary>
    Private _MandateID As Integer = -1
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Datev Klasse
    ''' </summary>
    Private _Datev As clsDatev = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf den Modul Addison
    ''' </summary>
    Private _Addison As clsAddison = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die SELVEVEL Klasse
    ''' </summary>
    Private _SELVEVEL As clsSELVEVEL = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Mandantendaten
    ''' </summary>
    Private _MandateSettings As clsMandateSettings = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Datev-Einstellungen
    ''' </summary>
    Private _DatevSettings As clsDatevSettings = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Addison-Einstellungen
    ''' </summary>
    Private _AddisonSettings As clsAddisonSettings = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Sammlung der Bankkonten
    ''' </summary>
    Private _BankAccounts As clsBankAccounts = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Sammlung der Erlöskonten
    ''' </summary>
    Private _RevenueAccounts As clsRevenueAccounts = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Sammlung der Kassenkonten
    ''' </summary>
    Private _CashAccounts As clsCashAccounts = Nothing
    ''' <summary>
    ''' Instanzvariable für den Zugriff auf die Sammlung der zu Berücksichtigenden Konten
    ''' </summary>
    Private _IncludedAccounts As clsIncludedAccounts = Nothing
    ''' <summary>
    ''' Instanzvariable für die Liste der Ausschlusskonten
    ''' </summary>
    Private _KnockAccounts As clsKnockAccounts = Nothing

    ''' <summary>
    ''' Flag, das anzeigt, ob die Session freigegeben wurde
    ''' </summary>
    Private _DisposedValue As Boolean

    ''' <summary>
    ''' Starts as True; Save copies this field to the manager before every save, and the
    ''' EnableProgressForms property keeps the two in step.
    ''' </summary>
    Private _EnableProgressForms As Boolean = True

    ''' <summary>
    ''' Any failure inside the Try leaves the constructor as one of the exception types declared
    ''' above, or as the manager's own UserAbortedException, and the manager is disposed first. The
    ''' shadow sync after the Try therefore runs only when loading succeeded.
    ''' </summary>
    Friend Sub New(Parent As clsSELVEVELBase, RegistryPath As String, MandateID As Integer, EnableProgressForms As Boolean)
        ' Declared before the Try with neutral values so the error path can still build its
        ' messages if the mandate lookup itself fails.
        Dim MandateNo As Integer = 0
        Dim MandateName As String = ""

        _Converter = Parent
        _Messenger = _Converter.Messenger
        _MandateID = MandateID
        RaiseEvent Initializing()
        Try


            _DataSet = New dtsSELVEVELSession
            ' Constraint checking is switched on before loading, so rows that break the schema's
            ' keys or relations make the load fail.
            Me.DataSet.EnforceConstraints = True


            ' FindByMandateID returns Nothing for an unknown ID; the member access then throws,
            ' and the error path reports it as a general start-up failure.
            With _Converter.DataSet.tabMandateList.FindByMandateID(MandateID)

                MandateNo = .MandateNo
                MandateName = .MandateName

            End With

            ' Both file names come only from the mandate ID; for example, ID 7 gives the database
            ' "7.XML" and the backup "7_SIC.XML".
            Dim InternalDataBaseName As String = MandateID.ToString & ".XML"
            Dim InternalSicBackupName As String = MandateID.ToString & "_SIC.XML"

            ' CreateDataBase is handed over as the routine that fills a new, empty data set. The
            ' converter's version and lock file name are passed in so the manager can check and
            ' lock the file.
            _XMLDBManager = New xmlDBManager(RegistryPath, _DataSet, InternalDataBaseName, _Converter.DataBaseVersion, _Converter.LockFileName, AddressOf CreateDataBase, Nothing)
            With _XMLDBManager
                .LoadWhenLocked = False
                .ThrowExceptionWhenLocked = False
                .EnableProgressForms = EnableProgressForms
                ' With this flag the manager creates a missing database through CreateDataBase, so
                ' the first session for a mandate does not fail on a missing file.
                .CreateIfDoesntExist = True
                .MinimumShowTime = 1000    'Für Test von Testform aus
            End With
            _XMLDBManager.Load()
            ' Set again after Load, so the data set checks constraints from here on whatever Load
            ' did with the flag.
            _DataSet.EnforceConstraints = True


            ' The backup name must be set before AutoBackUp is called, because the backup is
            ' written under this name.
            _XMLDBManager.AutoBackupFileName = InternalSicBackupName
            _XMLDBManager.AutoBackUp()

            ' Compares the trimmed version string stored in the file with the parent's version. A
            ' mismatch throws and ends up as a SessionInitFailedException that includes the
            ' message and stack trace.
            If Me.DataBaseVersion <> _Converter.DataBaseVersion Then
                Throw New ApplicationException("Datenbankversion der Session " & Me.DataBaseVersion & " weicht von der angeforderen Datenbankversion " & _Converter.DataBaseVersion & " ab.")
            End If
            RaiseEvent InitializingComplete()
        Catch ex As Exception
            RaiseEvent InitializingFailed()
            ' Releases the manager before rethrowing, so a failed session does not keep the
            ' database open.
            If _XMLDBManager IsNot Nothing Then
                _XMLDBManager.Dispose()
                _XMLDBManager = Nothing
            End If

            ' Maps each known manager failure to this class's own exceptions. The lock and unlock
            ' failures get messages that include the mandate number and name, and the create
            ' failure gets a message without parameters.
            If TypeOf ex Is xmlDBManager.DataBaseIsLockedException Then

                Throw (New MandateLockedException)
            ElseIf TypeOf ex Is xmlDBManager.DataBaseCanNotLockException Then
                Throw (New SessionInitFailedException(_Messenger(30).Text(MandateNo.ToString, MandateName)))

            ElseIf TypeOf ex Is xmlDBManager.DataBaseCanNotUnlockException Then
                Throw (New SessionInitFailedException(_Messenger(31).Text(MandateNo.ToString, MandateName)))

            ElseIf TypeOf ex Is xmlDBManager.DataBaseCreateException Then
                Throw (New SessionInitFailedException(_Messenger(32).Text))

            ElseIf TypeOf ex Is xmlDBManager.UserAbortedException Then
                ' A user cancel is passed on unchanged, so callers see the manager's own exception
                ' type rather than a generic start-up failure.
                Throw ex

            Else
                ' Every other error, including the version mismatch and a missing mandate, is
                ' reported with its message and stack trace joined by a line break.
                Throw (New SessionInitFailedException(_Messenger(33).Text(ex.Message & vbCrLf & ex.StackTrace)))
            End If


        End Try

        ' Runs only after a successful load, because every branch of the Catch rethrows.
        SyncShadowsWithSELVEVELBase()


    End Sub

    ''' <summary>
    ''' Keeps both shadow tables matched to the parent's factoring types and bookkeeping systems,
    ''' each compared by its ID column.
    ''' </summary>
    Private Sub SyncShadowsWithSELVEVELBase()
        SyncShadowsGeneric(_Converter.DataSet.tabSELVEVELFactoringTypes, Me.DataSet.tabSELVEVELFactoringTypesShadow, "SELVEVELFactoringTypeID")
        SyncShadowsGeneric(_Converter.DataSet.tabBookkeepingSystems, Me.DataSet.tabBookkeepingSystemsShadow, "BookkeepingSystemID")
    End Sub


    ''' <summary>
    ''' Makes dtShadow hold exactly one row for each ID found among the non-deleted rows of
    ''' dtSource, copying only the ID column. For example, source IDs {1,2,3} and shadow {2,4}
    ''' become {2,4,1,3} after the first pass and {2,1,3} after the second. Every row in both tables
    ''' needs a value in SyncFieldName, because Convert.ToInt32 cannot convert DBNull.
    ''' </summary>
    Private Sub SyncShadowsGeneric(dtSource As DataTable, dtShadow As DataTable, SyncFieldName As String)
        For Each Sourcerow As DataRow In dtSource.Rows
            ' Rows marked as deleted in the source are not copied, and reading their fields would
            ' throw anyway.
            If Sourcerow.RowState <> DataRowState.Deleted Then

                'Prüfe ob Source existiert
                Dim SourceExists As Boolean = False
                ' Linear search: each source row scans the whole shadow table, so the cost grows
                ' with the product of the two row counts.
                For Each ShadowRow As DataRow In dtShadow.Rows
                    Dim SourceID As Integer = Convert.ToInt32(Sourcerow(SyncFieldName))
                    Dim ShadowID As Integer = Convert.ToInt32(ShadowRow(SyncFieldName))
                    If SourceID = ShadowID Then SourceExists = True : Exit For
                Next
                'Wenn Quelle fehlt, dann neu in Shadow aufnehmen
                If SourceExists = False Then
                    ' A new shadow row gets only the ID; its other columns keep their schema
                    ' defaults.
                    Dim NewShadow As DataRow = dtShadow.NewRow
                    NewShadow(SyncFieldName) = Sourcerow(SyncFieldName)
                    dtShadow.Rows.Add(NewShadow)
                End If

            End If
        Next
        ' Commits the added rows, so later deletes remove rows at once instead of leaving them
        ' marked as deleted.
        dtShadow.AcceptChanges()

        Dim NeedsAnotherCheck As Boolean = True
        ' After each removal the scan starts again from the top, because deleting and committing a
        ' row changes dtShadow.Rows while the For Each is still running over it.
        Do While NeedsAnotherCheck = True
            NeedsAnotherCheck = False
            For Each ShadowRow As DataRow In dtShadow.Rows
                Dim HasSource As Boolean = False
                For Each Sourcerow As DataRow In dtSource.Rows
                    ' Deleted source rows do not count as a source, so their shadow rows are
                    ' removed too.
                    If Sourcerow.RowState <> DataRowState.Deleted Then
                        Dim SourceID As Integer = Convert.ToInt32(Sourcerow(SyncFieldName))
                        Dim ShadowID As Integer = Convert.ToInt32(ShadowRow(SyncFieldName))
                        If SourceID = ShadowID Then HasSource = True : Exit For
                    End If

                Next
                'Wenn Quelle fehlt, dann aus Shadow entfernen
                If HasSource = False Then
                    ' Delete followed by AcceptChanges removes the row from the table completely,
                    ' so the pending deletion is not saved later.
                    ShadowRow.Delete()
                    dtShadow.AcceptChanges()
                    NeedsAnotherCheck = True
                    Exit For
                End If
            Next
        Loop

        ' Final commit, so the synchronised shadow table counts as unchanged data.
        dtShadow.AcceptChanges()


    End Sub


    ''' <summary>
    ''' Referenz zum übergeordneten Objekt
    ''' </summary>
    Friend ReadOnly Property Parent As clsSELVEVELBase
        Get
            Return _Converter
        End Get
    End Property

    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Datev Klasse
    ''' </summary>
    Friend ReadOnly Property Datev As clsDatev
        Get
            ' Creates the object on first access and hands it this session. After Dispose no new
            ' object is created, and whatever this field already holds is returned, because
            ' Dispose does not clear it.
            If _DisposedValue = False Then
                If _Datev Is Nothing Then
                    _Datev = New clsDatev(Me)
                End If
            End If
            Return _Datev
        End Get
    End Property
    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Addison Klasse
    ''' </summary>
    Friend ReadOnly Property Addison As clsAddison
        Get
            ' Same lazy creation as Datev, and Dispose likewise leaves this field as it is.
            If _DisposedValue = False Then
                If _Addison Is Nothing Then
                    _Addison = New clsAddison(Me)
                End If
            End If
            Return _Addison
        End Get
    End Property
    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die SELVEVEL Klasse
    ''' </summary>
    Friend ReadOnly Property SELVEVEL As clsSELVEVEL
        Get
            ' Same lazy creation; Dispose does not clear this field either.
            If _DisposedValue = False Then
                If _SELVEVEL Is Nothing Then
                    _SELVEVEL = New clsSELVEVEL(Me)
                End If
            End If
            Return _SELVEVEL
        End Get
    End Property

    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Mandanteneinstellungen
    ''' </summary>
    Friend ReadOnly Property MandateSettings As clsMandateSettings
        Get
            ' Created on first access; Clear and GetDataStatus read MandateSettingsRow through
            ' this property. After Dispose it returns Nothing, because Dispose clears the field
            ' and no new object is created.
            If _DisposedValue = False Then
                If _MandateSettings Is Nothing Then
                    _MandateSettings = New clsMandateSettings(Me)
                End If
            End If
            Return _MandateSettings
        End Get
    End Property
    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Sammlung der Bankkonten
    ''' </summary>
    Friend ReadOnly Property BankAccounts As clsBankAccounts
        Get
            ' Lazy creation that is stopped after Dispose, which also clears the field, so the
            ' property then returns Nothing.
            If _DisposedValue = False Then
                If _BankAccounts Is Nothing Then
                    _BankAccounts = New clsBankAccounts(Me)
                End If
            End If
            Return _BankAccounts
        End Get
    End Property
    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Sammlung der Erlöskonten
    ''' </summary>
    Friend ReadOnly Property RevenueAccounts As clsRevenueAccounts
        Get
            ' Same pattern: created on first access, Nothing after Dispose.
            If _DisposedValue = False Then
                If _RevenueAccounts Is Nothing Then
                    _RevenueAccounts = New clsRevenueAccounts(Me)
                End If
            End If
            Return _RevenueAccounts
        End Get
    End Property
    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Sammlung der Kassenkonten
    ''' </summary>
    Friend ReadOnly Property CashAccounts As clsCashAccounts
        Get
            ' Same pattern: created on first access, Nothing after Dispose.
            If _DisposedValue = False Then
                If _CashAccounts Is Nothing Then
                    _CashAccounts = New clsCashAccounts(Me)
                End If
            End If
            Return _CashAccounts
        End Get
    End Property
    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Sammlung der zu Berücksichtigenden Konten
    ''' </summary>
    Friend ReadOnly Property IncludedAccounts As clsIncludedAccounts
        Get
            ' Same pattern: created on first access, Nothing after Dispose.
            If _DisposedValue = False Then
                If _IncludedAccounts Is Nothing Then
                    _IncludedAccounts = New clsIncludedAccounts(Me)
                End If
            End If
            Return _IncludedAccounts
        End Get
    End Property

    ''' <summary>
    ''' Bereitstellen einer Instanz für den Zugriff auf die Sammlung der Ausschlusskonten
    ''' </summary>
    Friend ReadOnly Property KnockAccounts As clsKnockAccounts
        Get
            ' Same pattern: created on first access, Nothing after Dispose.
            If _DisposedValue = False Then
                If _KnockAccounts Is Nothing Then
                    _KnockAccounts = New clsKnockAccounts(Me)
                End If
            End If
            Return _KnockAccounts
        End Get
    End Property


    ''' <summary>
    ''' Der Datensatz der Session
    ''' </summary>
    Friend ReadOnly Property DataSet As dtsSELVEVELSession
        Get
            Return _DataSet
        End Get
    End Property
    ''' <summary>
    ''' Version der Datenbank
    ''' </summary>
    Friend ReadOnly Property DataBaseVersion As String
        Get
            ' Reads the first row only, so the table must hold at least one row; CreateDataBase
            ' writes exactly one for a new database.
            Return _DataSet.tabDataBaseVersion.Rows(0)("Version").ToString.Trim
        End Get
    End Property

    ''' <summary>
    ''' Liefert die ID des Mandanten in der Sessiondatenbank
    ''' </summary>
    Friend ReadOnly Property MandateID As Integer
        Get
            Return _MandateID
        End Get
    End Property

    ''' <summary>
    ''' Wenn True, ist der Datenbankmanager aktiv und die Fortschrittsanzeigen können erscheinen
    ''' </summary>
    Friend Property EnableProgressForms As Boolean
        Get
            Return _EnableProgressForms
        End Get
        Set(value As Boolean)
            ' The value is stored even while no manager exists, and it is passed on at once only
            ' when a manager is present.
            _EnableProgressForms = value
            If _XMLDBManager IsNot Nothing Then
                _XMLDBManager.EnableProgressForms = _EnableProgressForms
            End If

        End Set
    End Property

    ''' <summary>
    ''' Erzeugt die Standardwerte in einem leeren Datensatz
    ''' </summary>
    Friend Sub CreateDataBase(ByVal DataSetToFill As System.Data.DataSet)
        ' The manager passes a general DataSet, and the cast fails unless it is the
        ' dtsSELVEVELSession it was given in the constructor.
        Dim Fill As dtsSELVEVELSession = DirectCast(DataSetToFill, dtsSELVEVELSession)

        ' Seeds one shadow row for each bookkeeping system the parent knows, so a new database
        ' starts already in step with the parent.
        For Each BookkeepingSystem As dtsSELVEVELBase.tabBookkeepingSystemsRow In _Converter.DataSet.tabBookkeepingSystems
            Dim NewBookkeepingSystemShadow As dtsSELVEVELSession.tabBookkeepingSystemsShadowRow = Fill.tabBookkeepingSystemsShadow.NewtabBookkeepingSystemsShadowRow

            NewBookkeepingSystemShadow.BookkeepingSystemID = BookkeepingSystem.BookkeepingSystemID

            Fill.tabBookkeepingSystemsShadow.AddtabBookkeepingSystemsShadowRow(NewBookkeepingSystemShadow)
        Next
        ' Committing makes the seeded rows unchanged data instead of pending additions.
        Fill.tabBookkeepingSystemsShadow.AcceptChanges()

        For Each SELVEVELFactoringType As dtsSELVEVELBase.tabSELVEVELFactoringTypesRow In _Converter.DataSet.tabSELVEVELFactoringTypes
            Dim NewSELVEVELFactoringTypesShadow As dtsSELVEVELSession.tabSELVEVELFactoringTypesShadowRow = Fill.tabSELVEVELFactoringTypesShadow.NewtabSELVEVELFactoringTypesShadowRow
            NewSELVEVELFactoringTypesShadow.SELVEVELFactoringTypeID = SELVEVELFactoringType.SELVEVELFactoringTypeID

            Fill.tabSELVEVELFactoringTypesShadow.AddtabSELVEVELFactoringTypesShadowRow(NewSELVEVELFactoringTypesShadow)
        Next
        Fill.tabSELVEVELFactoringTypesShadow.AcceptChanges()

        ' Takes ID and name from the mandate list entry; every other setting starts from a fixed
        ' default value.
        With _Converter.DataSet.tabMandateList.FindByMandateID(MandateID)

            Fill.tabMandateSettings.Clear()

            Dim NewMandateSettingsRow As dtsSELVEVELSession.tabMandateSettingsRow = Fill.tabMandateSettings.NewtabMandateSettingsRow
            NewMandateSettingsRow.MandateID = .MandateID
            NewMandateSettingsRow.MandateName = .MandateName

            NewMandateSettingsRow.DatevProgFolder = ""
            NewMandateSettingsRow.DatevExportFolder = ""
            NewMandateSettingsRow.ImpersonalAccountLength = 4
            ' The default debtor number circle runs from 10000 to 69999.
            NewMandateSettingsRow.DebtorsNoCircleStart = 10000
            NewMandateSettingsRow.DebtorsNoCircleEnd = 69999
            NewMandateSettingsRow.DatevBeraterNo = 1001
            NewMandateSettingsRow.MandateNo = 1
            NewMandateSettingsRow.ScontoAccount = 0
            NewMandateSettingsRow.SELVEVELDebtorDefaultLimit = 0
            With NewMandateSettingsRow
                ' CurrentYear takes the calendar year at the moment the database is created.
                .CurrentYear = Now.Year
                .FinancialYearBeginDay = 1
                .FinancialYearBeginMonth = 1

                .SELVEVELExportFolder = ""
                .SELVEVELFactoringTypeID = 0
                ' The date 01.01.1900 together with a "no import/export" status marks actions that
                ' have not happened yet; Clear writes the same date back when it resets these
                ' fields.
                .SELVEVELFactoringStartDate = Convert.ToDateTime("01.01.1900")
                .LastImportDate = Convert.ToDateTime("01.01.1900")
                .LastImportStatus = "Kein Import durchgeführt"
                .LastExportOPDate = Convert.ToDateTime("01.01.1900")
                .LastExportOPFileName = ""
                .LastExportOPStatus = "Kein Export durchgeführt"
                .LastExportDebtorDate = Convert.ToDateTime("01.01.1900")
                .LastExportDebtorFileName = ""
                .LastExportDebtorStatus = "Kein Export durchgeführt"
                .LastExportOPPresentationListNo = 0
                .LastOPExportBalanceDate = Convert.ToDateTime("01.01.1900")
                .LastOPExportBalanceFileName = ""
                .LastOPExportBalanceStatus = "Kein Export durchgeführt"

                .OpExportBalancesTransitAccount = 0
                .FitFibuOPNr = False
                .UseDebtorExport = True
                .ExportOnlyDebtorsWithOP = False
                .IgnoreForeignCurrencies = False
                ' This later assignment overrides the True set above, so a new database starts
                ' with debtor export turned off.
                .UseDebtorExport = False
                .ExcludeAccountSortierschluessel = 0
                .BookkeepingSystemID = 0
                .AddisonImportFolder = ""
                .LastDatevAbrechnungsNr = 0
                .DeleteOldSELVEVELExportFiles = False
                .AutoAcceptDebtorDataChanges = False
                .BookStornosAlwaysAsCreditItem = False
                .SetDeleteFlagIfDebtorDoesNotExist = False
                .UseBookkeepingSystemLimit = False
                .SetDueToDate = False
                .DebtorNoCutDirection = 1
                .UseDatevFields = False
                .DatevFieldName = ""
                ' The field use mode starts at -1 and the operator at its "not selected" text, so
                ' no Datev field filter is active at first.
                .DatevFieldUseMode = -1
                .DatevFieldOperator = "nicht ausgewählt"
                .DatevFieldValue = ""
                .DatevOPDataCategoryID = "37"           'Datev Offene Posten Datenbeschreibung des Datenbestands 37=Offene Posten, 38= Anlagenbuchhaltung, 39 = Lagerdateien
                .DatevOPDataFormatVersion = "3"
                .DatevDebtorsCategoryID = "16"
                .DatevDebtorsFormatVersion = "5"        'Datev: Formatversion der Kunden/Lieferantendaten
                .DatevDataPath = ""

            End With

            Fill.tabMandateSettings.AddtabMandateSettingsRow(NewMandateSettingsRow)
            ' Accepting the row means the new defaults do not show up as pending changes.
            NewMandateSettingsRow.AcceptChanges()
        End With

        With Fill.tabDataBaseVersion
            .Clear()
            ' Stores the parent's version as the only row, so the version check in the constructor
            ' passes for a freshly created database.
            .AddtabDataBaseVersionRow(_Converter.DataBaseVersion)
            .AcceptChanges()
        End With

    End Sub

    ''' <summary>
    ''' Löscht den Bestand von Daten je nach Ebene
    ''' </summary>
    Friend Sub Clear(Level As clsSELVEVELBase.ClearLevels)
        Select Case Level
            ' The widest level: it empties all imported and derived OP and debtor tables of both
            ' bookkeeping systems and resets the import and all export statuses.
            Case clsSELVEVELBase.ClearLevels.Import
                _DataSet.tabDatevOP.Clear()
                _DataSet.tabNotSellableDatevOPs.Clear()
                _DataSet.tabDatevDebtors.Clear()
                _DataSet.tabNotSellableDatevDebtors.Clear()
                _DataSet.tabAddisonOP.Clear()
                _DataSet.tabNotSellableAddisonOps.Clear()
                _DataSet.tabAddisonDebtors.Clear()
                _DataSet.tabNotSellableAddisonDebtors.Clear()
                _DataSet.tabDFBOPs.Clear()
                _DataSet.tabSELVEVELObligoSums.Clear()
                With MandateSettings.MandateSettingsRow
                    .LastImportDate = Convert.ToDateTime("01.01.1900")
                    .LastImportStatus = "Import noch nicht erfolgt."
                    .LastExportOPDate = Convert.ToDateTime("01.01.1900")
                    .LastExportOPFileName = ""
                    .LastExportOPStatus = "Kein Export durchgeführt"
                    .LastExportDebtorDate = Convert.ToDateTime("01.01.1900")
                    .LastExportDebtorFileName = ""
                    .LastExportDebtorStatus = "Kein Export durchgeführt"
                    .LastOPExportBalanceDate = Convert.ToDateTime("01.01.1900")
                    .LastOPExportBalanceFileName = "Keine Datei erzeugt."
                    .LastOPExportBalanceStatus = "Kein Export durchgeführt."

                End With

            ' Resets only the OP export statuses and the obligo sums; the imported data stays.
            Case clsSELVEVELBase.ClearLevels.ExportOP
                With MandateSettings.MandateSettingsRow
                    .LastExportOPDate = Convert.ToDateTime("01.01.1900")
                    ' Unlike the Import level, the file name and status here record a failed
                    ' export rather than "no export".
                    .LastExportOPFileName = "Keine Datei erzeugt."
                    .LastExportOPStatus = "Export fehlgeschlagen."
                    .LastOPExportBalanceDate = Convert.ToDateTime("01.01.1900")
                    .LastOPExportBalanceFileName = "Keine Datei erzeugt."
                    .LastOPExportBalanceStatus = "Kein Export durchgeführt."
                End With
                DataSet.tabSELVEVELObligoSums.Clear()
            ' Changes only the debtor export statuses; no table is emptied.
            Case clsSELVEVELBase.ClearLevels.ExportDebtors
                With MandateSettings.MandateSettingsRow
                    .LastExportDebtorDate = Convert.ToDateTime("01.01.1900")
                    .LastExportDebtorFileName = "Keine Datei erzeugt."
                    .LastExportDebtorStatus = "Export fehlgeschlagen."
                End With
            ' Removes the results of the OP transformation but keeps the imported OPs and debtors,
            ' so the transformation can run again on the same import.
            Case clsSELVEVELBase.ClearLevels.TransformOPsOnly
                _DataSet.tabNotSellableDatevOPs.Clear()
                _DataSet.tabNotSellableAddisonOps.Clear()
                _DataSet.tabDFBOPs.Clear()
                _DataSet.tabSELVEVELObligoSums.Clear()
                With MandateSettings.MandateSettingsRow
                    .LastExportOPDate = Convert.ToDateTime("01.01.1900")
                    .LastExportOPFileName = ""
                    .LastExportOPStatus = "Kein Export durchgeführt"
                End With

        End Select

        ' Commits the whole data set, so cleared rows and reset fields are not left as pending
        ' changes.
        _DataSet.AcceptChanges()

    End Sub
    ''' <summary>
    ''' Fragt die verschiedene Zustände der Sessiondaten bzw. der Konvertierung ab.
    ''' </summary>
    ''' <returns>Ein Ergebnis aus der Klasse GetDataStatusResult, die für jede Fehlersituation einen entsprechend klaren Wert hinterlässt.</returns>
    Friend Function GetDataStatus() As GetDataStatusResult
        Dim Result As New GetDataStatusResult With {
            .SellableOPs = 0,
            .NotSellableOPsWithFailure = 0,
            .NotSellabledDebtorsWithFailure = 0,
            .SELVEVELDebtorsToRework = 0,
            .Status = 0
            }

        ' An empty table gives 0 sellable OPs.
        If DataSet.tabDFBOPs IsNot Nothing Then
            Result.SellableOPs = DataSet.tabDFBOPs.Count
        End If

        ' BookkeepingSystemID 0 reads the Datev tables and 1 reads the Addison tables. Any other
        ' ID leaves the error counts at 0.
        If MandateSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then
            ' The filter counts only current rows whose HasError flag is True.
            Using dv As New DataView(DataSet.tabNotSellableDatevOPs, "HasError=True", "", DataViewRowState.CurrentRows)
                Result.NotSellableOPsWithFailure = dv.Count
            End Using
        End If
        If MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then
            Using dv As New DataView(DataSet.tabNotSellableAddisonOps, "HasError=True", "", DataViewRowState.CurrentRows)
                Result.NotSellableOPsWithFailure = dv.Count
            End Using
        End If
        If MandateSettings.MandateSettingsRow.UseDebtorExport = True Then
            ' A debtor needs rework if it is new, changed or marked for deletion, or if it has no
            ' obligo number yet.
            Using dv As New DataView(_DataSet.tabSELVEVELDebtors, "IsNew=True or IsChanged=True or IsToDelete=True or SELVEVELObligoNr=0", "", DataViewRowState.CurrentRows)
                Result.SELVEVELDebtorsToRework = dv.Count
            End Using

            If MandateSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then
                Using dv As New DataView(DataSet.tabNotSellableDatevDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
                    Result.NotSellabledDebtorsWithFailure = dv.Count
                End Using
            End If
            If MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then
                Using dv As New DataView(DataSet.tabNotSellableAddisonDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
                    Result.NotSellabledDebtorsWithFailure = dv.Count
                End Using
            End If

        End If

        ' Starts at "no data"; the checks below overwrite it, and an error check runs after the
        ' matching OK check, so errors win.
        Result.Status = 3
        Result.StatusDescription = "Keine Daten vorhanden."

        If MandateSettings.MandateSettingsRow.UseDebtorExport = False Then

            ' Without debtor export, only OP errors and the number of sellable OPs decide the
            ' status.
            If Result.NotSellableOPsWithFailure = 0 And Result.SellableOPs > 0 Then
                Result.Status = 0
                Result.StatusDescription = "Der Datenbestand hat keine Fehler und ist in Ordnung."
            End If
            If Result.NotSellableOPsWithFailure > 0 Then
                Result.Status = 2
                Result.StatusDescription = "Der Datenbestand ist fehlerhaft."
            End If

        End If
        If MandateSettings.MandateSettingsRow.UseDebtorExport = True Then
            ' Status 1 needs sellable OPs and all three problem counts at 0.
            If Result.NotSellableOPsWithFailure = 0 And Result.NotSellabledDebtorsWithFailure = 0 And Result.SELVEVELDebtorsToRework = 0 And Result.SellableOPs > 0 Then
                Result.Status = 1
                Result.StatusDescription = "Der Datenbestand hat keine Fehler und ist in Ordnung."
            End If
            ' Any one problem count above 0 gives status 2, even when there are no sellable OPs.
            If Result.NotSellableOPsWithFailure > 0 Or Result.NotSellabledDebtorsWithFailure > 0 Or Result.SELVEVELDebtorsToRework > 0 Then
                Result.Status = 2
                Result.StatusDescription = "Der Datenbestand ist fehlerhaft. bzw. muss überarbeitet werden."
            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Speichert die Daten des Mandanten
    ''' </summary>
    Friend Sub Save(Emergency As Boolean)
        ' Saving is skipped without any event when there is no manager, or when it is read-only or
        ' already deleted.
        Dim HasDBManager As Boolean = True
        If _XMLDBManager Is Nothing Then HasDBManager = False
        If HasDBManager = True Then
            If _XMLDBManager.IsReadonly Then HasDBManager = False
        End If
        If HasDBManager = True Then
            If _XMLDBManager.IsDeleted Then HasDBManager = False
        End If
        If HasDBManager = True Then
            RaiseEvent Saving()

            ' Copies the current setting to the manager so a change made through the property
            ' applies to this save.
            _XMLDBManager.EnableProgressForms = _EnableProgressForms
            _XMLDBManager.Save(Emergency)

            RaiseEvent Saved()
        End If

    End Sub

    ''' <summary>
    ''' Löscht die Datenbank und beendet den Datenbankmanager
    ''' </summary>
    Friend Sub DeleteDataSet()
        ' Uses the same three guards as Save, so deleting twice or after Dispose does nothing.
        Dim HasDBManager As Boolean = True
        If _XMLDBManager Is Nothing Then HasDBManager = False
        If HasDBManager = True Then
            If _XMLDBManager.IsReadonly Then HasDBManager = False
        End If
        If HasDBManager = True Then
            If _XMLDBManager.IsDeleted Then HasDBManager = False
        End If
        If HasDBManager = True Then
            ' Delete, Close and Dispose run in this order, and then the field is cleared so later
            ' Save and DeleteDataSet calls are skipped.
            _XMLDBManager.Delete()
            _XMLDBManager.Close()
            _XMLDBManager.Dispose()
            _XMLDBManager = Nothing
        End If
    End Sub

    Friend Event BookkeepingSystemChanged()


    ''' <summary>
    ''' Lets the objects that receive this session raise the session's event, because a Visual Basic
    ''' event can only be raised inside the class that declares it.
    ''' </summary>
    Friend Sub OnBookkepingSystemChanged()
        RaiseEvent BookkeepingSystemChanged()
    End Sub
    ''' <summary>
    ''' Passes the new mandate number and name on to handlers, which, as its summary says, update
    ''' the parent's mandate data.
    ''' </summary>
    Friend Sub OnMandateSettingsChanged(NewMandateNo As Integer, NewMandateName As String)
        RaiseEvent MandateSettingsChanged(NewMandateNo, NewMandateName)
    End Sub

    Friend Event UseDebtorsExportChanged()
    ''' <summary>
    ''' Same forwarding for changes to the debtor export setting.
    ''' </summary>
    Friend Sub OnUseDebtorExportChanged()
        RaiseEvent UseDebtorsExportChanged()
    End Sub

    ''' <summary>
    ''' Drops the cached settings and account objects and disposes the manager. The flag is set
    ''' afterwards, so the lazy properties stop creating objects and a second call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _DisposedValue Then
            If disposing Then
                If _MandateSettings IsNot Nothing Then _MandateSettings = Nothing
                If _DatevSettings IsNot Nothing Then _DatevSettings = Nothing
                If _AddisonSettings IsNot Nothing Then _AddisonSettings = Nothing
                If _BankAccounts IsNot Nothing Then _BankAccounts = Nothing
                If _RevenueAccounts IsNot Nothing Then _RevenueAccounts = Nothing
                If _CashAccounts IsNot Nothing Then _CashAccounts = Nothing
                If _IncludedAccounts IsNot Nothing Then _IncludedAccounts = Nothing
                If _KnockAccounts IsNot Nothing Then _KnockAccounts = Nothing
                If _XMLDBManager IsNot Nothing Then
                    _XMLDBManager.Dispose()
                    _XMLDBManager = Nothing
                End If
            End If

        End If
        _DisposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in "Dispose(disposing As Boolean)" weiter oben ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returned by GetDataStatus. Each count is 0 when nothing was counted, and Status is always
    ''' set to 0, 1, 2 or 3 before it is returned.
    ''' </summary>
    Friend Structure GetDataStatusResult
        ''' <summary>
        ''' Anzahl valider Offener Posten
        ''' </summary>
        Public SellableOPs As Integer
        ''' <summary>
        ''' Anzahl der Offenen Posten mit Fehlern
        ''' </summary>
        Public NotSellableOPsWithFailure As Integer
        ''' <summary>
        ''' Anzahl der Debitoren mit Fehlern
        ''' </summary>
        Public NotSellabledDebtorsWithFailure As Integer
        ''' <summary>
        ''' Anzahl der SELVEVELDebitoren, die noch in Bearbeitung sind
        ''' </summary>
        Public SELVEVELDebtorsToRework As Integer
        ''' <summary>
        ''' Gesamtstatus mit den Werten<br/>
        ''' <b>0</b> ok mit OPs<br/>
        ''' <b>1</b> ok mit OPs und Debis<br/>
        ''' <b>2</b> fehlerhaft mit OPs und/oder Debis<br/>
        ''' <b>3</b> keine Daten
        ''' </summary>
        Public Status As Integer
        ''' <summary>
        ''' Bezeichnung des Zustands
        ''' </summary>
        Public StatusDescription As String
    End Structure

End Class
