' Keeps the session's debtor table in step with user edits and writes pending debtors to a
' semicolon-separated export file. Grid edits pass through the Validate overloads. The table's
' ColumnChanged event calls SetCurrentDebtorState, which compares the row with the snapshot in
' tabSELVEVELDebtorsOriginal and updates IsChanged, the per-column change flags, Description and
' LastExportDate. A row is pending while LastExportDate holds the Nothing date, and it becomes
' exportable once validation sets Reworked. WriteDebtorsMain picks a writer that emits the lines,
' marks rows exported, moves deleted debtors to the knock-out list and retakes the snapshot.
Imports SELVEVEL.clsSELVEVELSession
Imports System.IO

Imports dekodiUniversal.Validators

''' <summary>
''' Holds no debtor data itself; all state lives in tables of the session DataSet, reached through
''' the clsSELVEVEL parent passed to the constructor.
''' </summary>
Friend Class clsSELVEVELDebtors

  '#######################################################################################################################
  '########################################################## Members for object behaviour ###############################
  '#######################################################################################################################

  Private _SELVEVEL As clsSELVEVEL = Nothing
  ''' <summary>
  ''' Session taken from the parent; its DataSet holds the debtor table, the snapshot, the
  ''' knock-out, include, obligo and DFBOP tables and the mandate settings used throughout.
  ''' </summary>
  Private _Session As clsSELVEVELSession = Nothing
  ''' <summary>
  ''' Resolves message IDs from validation results into text for column and row errors or into
  ''' dialogs.
  ''' </summary>
  Private _Messenger As dekodiUniversal.Messenger = Nothing
  ''' <summary>
  ''' Declared WithEvents so that ColumnChanged on the session's debtor table reaches
  ''' _tabSELVEVELDebtors_ColumnChanged once the constructor assigns it.
  ''' </summary>
  Private WithEvents _tabSELVEVELDebtors As dtsSELVEVELSession.tabSELVEVELDebtorsDataTable = Nothing
  ''' <summary>
  ''' Columns compared with the snapshot in SetCurrentDebtorState. Each name plus "Changed" must
  ''' also be a column of the table, e.g. "NettoTage" gives "NettoTageChanged", because the flag is
  ''' set through that built name.
  ''' </summary>
  Private SurveillancedColumns() As String = {"SELVEVELObligoNr", "NettoTage", "LimitWunsch", "KtoNr"}

  Private _drSELVEVELDebtorBeforeChanging As dtsSELVEVELSession.tabSELVEVELDebtorsRow = Nothing

  ''' <summary>
  ''' The four validators are built once by SetValidators and used only by the per-field Validate;
  ''' for the two limits their bounds are also passed as message parameters.
  ''' </summary>
  Private _ObligoValidator As dekodiUniversal.Validators.IntegerValidator = Nothing
  Private _NettoTageValidator As dekodiUniversal.Validators.IntegerValidator = Nothing
  Private _LimitWunschValidator As dekodiUniversal.Validators.IntegerValidator = Nothing
  Private _LimitUeberwachungValidator As dekodiUniversal.Validators.IntegerValidator = Nothing

  ''' <summary>
  ''' Backing field of SurveillanceColumnChanges; while False, column edits are not compared with
  ''' the snapshot.
  ''' </summary>
  Private _SurveillanceColumnChanges As Boolean


  '#####################################################################################################################################
  '################################################### Consructor Implementation #######################################################
  '#####################################################################################################################################
  Friend Sub New(SELVEVEL As clsSELVEVEL)

    _SELVEVEL = SELVEVEL
    _Session = _SELVEVEL.Parent
    ' The messenger is taken from two parent levels up, from the object that owns the session.
    _Messenger = _SELVEVEL.Parent.Parent.Messenger

    ' Assigning the WithEvents field attaches the ColumnChanged handler to the live session table,
    ' so from here on every column write on a debtor row raises it, gated only by
    ' SurveillanceColumnChanges.
    _tabSELVEVELDebtors = _SELVEVEL.Parent.DataSet.tabSELVEVELDebtors

    ' Monitoring starts switched off. The export writers and SetObligoNrToAllSELVEVELDebtors
    ' switch it on when they finish.
    SurveillanceColumnChanges = False
    SetValidators()

    ' The defaults make a row added from the grid start as pending and unworked: New Date equals
    ' the VB Nothing date that the export filters look for, and Reworked False keeps it out of the
    ' writers until a passed validation sets it.
    With _SELVEVEL.Parent.DataSet.tabSELVEVELDebtors
      .KtoNrColumn.DefaultValue = 0
      .SELVEVELObligoNrColumn.DefaultValue = 0
      .LimitWunschColumn.DefaultValue = 0
      .LimitUeberwachungColumn.DefaultValue = 0
      .LastExportDateColumn.DefaultValue = New Date
      .ReworkedColumn.DefaultValue = False
    End With

  End Sub

  '#####################################################################################################################################
  '################################################### Create Debtor Validators ########################################################
  '#####################################################################################################################################
  Private Sub SetValidators()

    ' Each validator pairs bounds and flags with a general message ID. ObligoNr is set to 1–9999
    ' and NettoTage to 1–999, both with ZeroAllowed False. Neither allows an empty value.
    _ObligoValidator = New dekodiUniversal.Validators.IntegerValidator("ObligoNr")
    With _ObligoValidator
      .BasicType = GetType(Integer)
      .LowerBound = 1
      .UpperBound = 9999
      .ZeroAllowed = False
      .EmptyAllowed = False
      DirectCast(_ObligoValidator, dekodiUniversal.Validators.Validator).GeneralMessage = 646
    End With

    _NettoTageValidator = New dekodiUniversal.Validators.IntegerValidator("NettoTageValidator")
    With _NettoTageValidator
      .BasicType = GetType(Integer)
      .LowerBound = 1
      .UpperBound = 999
      .ZeroAllowed = False
      .EmptyAllowed = False
      DirectCast(_NettoTageValidator, dekodiUniversal.Validators.Validator).GeneralMessage = 712
    End With

    _LimitWunschValidator = New dekodiUniversal.Validators.IntegerValidator("LimitWunsch")
    With _LimitWunschValidator
      .BasicType = GetType(Integer)
      ' LimitWunsch starts at 1000 and LimitUeberwachung at 0. The row-level checks also require
      ' that LimitUeberwachung does not exceed LimitWunsch.
      .LowerBound = 1000
      .UpperBound = 9999999
      .ZeroAllowed = True
      .EmptyAllowed = False
      DirectCast(_LimitWunschValidator, dekodiUniversal.Validators.Validator).GeneralMessage = 53
    End With

    _LimitUeberwachungValidator = New dekodiUniversal.Validators.IntegerValidator("LimitUeberwachnung")
    With _LimitUeberwachungValidator
      .BasicType = GetType(Integer)
      .LowerBound = 0
      .UpperBound = 9999999
      .ZeroAllowed = True
      .EmptyAllowed = False
      DirectCast(_LimitUeberwachungValidator, dekodiUniversal.Validators.Validator).GeneralMessage = 715
    End With

  End Sub

  '########################################################################################################################
  '############################################## Parent property #########################################################
  '########################################################################################################################
  Friend ReadOnly Property Parent As clsSELVEVEL
    Get
      Return _SELVEVEL
    End Get
  End Property

  '########################################################################################################################
  '############################################## SELVEVEL Debtors View for Export #############################################
  '########################################################################################################################
  Friend ReadOnly Property SELVEVELDebtorsView As DataView
    Get
      ' Builds a new view of all current rows, sorted by KtoNr, on every call; the caller owns it
      ' and must dispose it. SetObligoNrToAllSELVEVELDebtors relies on the KtoNr sort to find rows
      ' of the same account as neighbours.
      Return New DataView(_SELVEVEL.Parent.DataSet.tabSELVEVELDebtors, "", "KtoNr", DataViewRowState.CurrentRows)
    End Get
  End Property

  '########################################################################################################################
  '############################################## Searches for unworked SELVEVELDebtors ########################################
  '########################################################################################################################
  Friend Function HasUnWorkedDebtors() As Boolean

    Dim hasDebtors As Boolean = False
    ' Pending rows whose LastExportDate matches the literal SqlDate builds for Nothing, and which
    ' Validate(dr) has not yet marked as Reworked.
    Dim selvevelDebtorsView As DataView = New DataView(_SELVEVEL.Parent.DataSet.tabSELVEVELDebtors, "LastExportDate=" & dekodiUniversal.DateTime.SqlDate(Nothing, False) & " AND Reworked=false", "", DataViewRowState.CurrentRows)

    Using (selvevelDebtorsView)
      If (selvevelDebtorsView.Count > 0) Then
        hasDebtors = True
      End If
    End Using

    Return hasDebtors
  End Function


  Friend Function HasDebtorsToExport() As Boolean

    Dim hasDebtors As Boolean = False
    ' Same pending filter but with Reworked=true; this is exactly the selection the three writers
    ' use, so True means the next export has rows to process.
    Dim selvevelDebtorsView As DataView = New DataView(_SELVEVEL.Parent.DataSet.tabSELVEVELDebtors, "LastExportDate=" & dekodiUniversal.DateTime.SqlDate(Nothing, False) & " AND Reworked=true", "", DataViewRowState.CurrentRows)

    Using (selvevelDebtorsView)
      If (selvevelDebtorsView.Count > 0) Then
        hasDebtors = True
      End If
    End Using

    Return hasDebtors
  End Function
  '########################################################################################################################
  '############################################ Adjusts all debtors to the desired obligo ################################
  '########################################################################################################################
  Friend Property SurveillanceColumnChanges As Boolean
    Get
      Return _SurveillanceColumnChanges
    End Get
    Set(value As Boolean)
      _SurveillanceColumnChanges = value
    End Set
  End Property

  ''' <summary>
  ''' Gives every debtor the same obligo after reducing rows that share a KtoNr to one. Surveillance
  ''' is off for the whole run and is switched on again only after the final validation.
  ''' </summary>
  Friend Sub SetObligoNrToAllSELVEVELDebtors(ObligoNr As Integer)

    SurveillanceColumnChanges = False

    Using dv As DataView = SELVEVELDebtorsView
      ' Walks the KtoNr-sorted view backwards and compares each row with its predecessor, so
      ' deleting the later row of a pair does not shift indexes still to be visited. E.g. KtoNr
      ' 10000, 10000, 10001: at i=2, 10001 differs from 10000 and stays; at i=1 the pair matches
      ' and index 1 is deleted, leaving one 10000 row.
      For i As Integer = dv.Count - 1 To 1 Step -1

        Dim row1 As dtsSELVEVELSession.tabSELVEVELDebtorsRow = dv.Item(i).Row
        Dim row2 As dtsSELVEVELSession.tabSELVEVELDebtorsRow = dv.Item(i - 1).Row

        If (row1.KtoNr = row2.KtoNr) Then
          row1.Delete()
        End If

      Next
      ' AcceptChanges removes the deleted duplicates from the table before the second view is
      ' built.
      _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
    End Using


    Using dv As DataView = SELVEVELDebtorsView
      For Each drowDV As DataRowView In dv

        Dim row As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowDV.Row
        If row.SELVEVELObligoNr <> ObligoNr Then '###### Otherwise the ColumnChanged Event is fired every time and for every row !!
          row.SELVEVELObligoNr = ObligoNr
          ' A reassigned row becomes a pending change again: Reworked False and the Nothing date
          ' put it back among the unworked rows until the validation below runs.
          row.SELVEVELObligoNrChanged = True
          row.Reworked = False
          row.LastExportDate = Nothing
          row.Description = "Obligo wurde neu zugewiesen"
          row.IsChanged = True
        End If
        ' Committing each row keeps RowState Unchanged; the status flags, not the DataSet's own
        ' change tracking, carry what counts as edited.
        row.AcceptChanges()
      Next
    End Using


    _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
    ' Marks column errors on every row. Validate(dr) sets Reworked True again on each row that
    ' passes, so valid reassigned rows become exportable while failing rows stay unworked.
    Validate(clsSELVEVELBase.ValdiationLevels.Export)

    SurveillanceColumnChanges = True

  End Sub

  '########################################################################################################################
  '############################################## Sets the debtors to condition after export #############################
  '########################################################################################################################
  Friend Sub CleanUPDFBDebtors()

    ' Deletes pending debtors that the session's account lists exclude and leaves exported rows
    ' alone. If tabIncludedAccounts has rows, any pending debtor not listed there goes. Any
    ' pending debtor listed in tabKnockAccounts goes as well. E.g. includes {10001} and knocks
    ' {10002}: pending 10000 and 10002 are removed and 10001 stays.
    Dim Sql4Date As String = dekodiUniversal.DateTime.SqlDate(Nothing, False)

    With _Session.DataSet
      ' Committing all three tables first leaves the deletions below as the only pending changes,
      ' and the final AcceptChanges makes them permanent.
      .tabIncludedAccounts.AcceptChanges()
      .tabKnockAccounts.AcceptChanges()
      .tabSELVEVELDebtors.AcceptChanges()

      Using dv As DataView = New DataView(_Session.DataSet.tabSELVEVELDebtors, "LastExportDate=" & Sql4Date, "", DataViewRowState.CurrentRows)
        If (dv.Count > 0) Then
          For Each drowv As DataRowView In dv
            Dim KnockOut As Boolean = False
            Dim dr As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowv.Row

            '##################### Only debtors on temporary include list ####################################
            If (_Session.DataSet.tabIncludedAccounts.Count > 0) Then
              ' A non-empty include list turns removal into the default; only a matching
              ' IncludedAccountNo keeps the row.
              KnockOut = True
              For Each drIncl As dtsSELVEVELSession.tabIncludedAccountsRow In _Session.DataSet.tabIncludedAccounts

                If drIncl.IncludedAccountNo = dr.KtoNr Then
                  KnockOut = False
                End If

              Next
            End If

            '#################### Or from knock account list ################################################
            If Not KnockOut Then
              If _Session.DataSet.tabKnockAccounts.Count >= 0 Then
                For Each drKnockOut As dtsSELVEVELSession.tabKnockAccountsRow In _Session.DataSet.tabKnockAccounts

                  If drKnockOut.KnockAccountNo = dr.KtoNr Then
                    KnockOut = True
                  End If

                Next
              End If
            End If

            '#################################################################################################
            If KnockOut Then
              dr.Delete()
            End If

          Next

        End If
      End Using

      ' Removes the rows deleted above from the table, so none remain in Deleted state.
      _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
    End With

  End Sub

  '#####################################################################################################################################
  '##################################### Resets the LastExportDate to Nothing #########################################################
  '#####################################################################################################################################
  Friend Sub ResetLastExportDate()

    ' Puts every debtor back into the state of a first export. The empty date makes it pending,
    ' Reworked True makes it eligible, and IsNew makes the writers emit change code N with all
    ' fields. Each row is committed, so RowState stays Unchanged.
    With _Session.DataSet.tabSELVEVELDebtors
      .AcceptChanges()

      For Each dr As dtsSELVEVELSession.tabSELVEVELDebtorsRow In _Session.DataSet.tabSELVEVELDebtors
        dr.LastExportDate = New Date
        dr.IsNew = True
        dr.IsChanged = False
        dr.Reworked = True
        dr.AcceptChanges()
      Next

    End With

  End Sub

  '#####################################################################################################################################
  '###################################### Adjusts the IsNew, IsChanged and Reworked Bits for Debtors ##################################
  '#####################################################################################################################################
  Friend Sub RebuildSELVEVELDebtorsStatus()

    ' Recomputes the status flags of every debtor from its obligo number and Description text. The
    ' first non-empty LastExportDate in table order serves as the fallback export date for rows
    ' that need one; if no row has one, Now is used.
    Dim NoDateValue As New Date
    Dim LastExportDateBefore As Date = Now()

    For Each drExport As dtsSELVEVELSession.tabSELVEVELDebtorsRow In _Session.DataSet.tabSELVEVELDebtors
      If drExport.LastExportDate <> NoDateValue Then
        LastExportDateBefore = drExport.LastExportDate
        Exit For
      End If
    Next

    ' The branches below run in order, and noaction stops at the first one that applies. Every row
    ' with an obligo above 0 takes the first branch and is treated as exported and unchanged, so
    ' the later branches see only rows whose obligo is 0 or below.
    For Each row As dtsSELVEVELSession.tabSELVEVELDebtorsRow In _Session.DataSet.tabSELVEVELDebtors

      With row
        Dim noaction As Boolean = False

        '######################## Set IsNew to false and IsChanged to false when row contains valid data
        If row.SELVEVELObligoNr > 0 Then
          .IsNew = False
          .IsChanged = False
          .Reworked = False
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
          .Description = ""
          If .LastExportDate = NoDateValue Then .LastExportDate = LastExportDateBefore
          noaction = True
        End If

        '######################## New row has added but not worked
        If (Not noaction) AndAlso ((Not row.IsNew And Not row.IsChanged) Or row.Description.Trim.Length = 0) Then
          .IsNew = False
          .IsChanged = False
          .Reworked = False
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
          .Description = ""
          If .LastExportDate = NoDateValue Then .LastExportDate = LastExportDateBefore
          If .SELVEVELObligoNr = Nothing Then
            .IsNew = True
            .Description = "Neuer Debitor"
            .LastExportDate = NoDateValue
          End If
          noaction = True
        End If

        '###################### New row has been worked on, but not validated
        If Not noaction AndAlso row.Description.Trim.StartsWith("Neuer Debitor") Then
          .IsNew = True
          .IsChanged = False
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
          .LastExportDate = NoDateValue
          noaction = True
        End If

        '###################### Existing rows with valid data
        If Not noaction AndAlso row.Description.Trim.Length <> 0 Then
          .IsNew = False
          .IsChanged = True

          If Not .SELVEVELObligoNrChanged And Not .NameChanged And
             Not .Name2Changed And Not .StrasseChanged And
             Not .OrtChanged And Not .PLZChanged And
             Not .LandChanged And Not .UstIdentNoChanged And
             Not .NettoTageChanged And Not .LimitWunschChanged Then
            .IsChanged = False
            .Description = ""
            .LastExportDate = LastExportDateBefore
            .Reworked = False
          End If

          If .IsChanged Then
            .LastExportDate = NoDateValue
          End If

          noaction = True
        End If

      End With

      ' Committing per row keeps RowState Unchanged; only the flags record the status.
      row.AcceptChanges()

    Next

    _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()

  End Sub

  '#####################################################################################################################################
  '######################################Copies a specified debtor to a destination obligo number
  '#####################################################################################################################################
  Friend Function CopyDebtor(SELVEVELDebtorIDSource As Integer, DestObligoNr As Integer) As Integer

    ' Adds a copy of an existing debtor under another obligo and returns the new row's ID.
    ' SELVEVELDebtorIDSource must exist in the table. The copy keeps its KtoNr, so the
    ' KtoNr/obligo uniqueness check in Validate (message 654) fails if DestObligoNr already holds
    ' that account.
    Dim dr_Source As dtsSELVEVELSession.tabSELVEVELDebtorsRow = Nothing, dr_Dest As dtsSELVEVELSession.tabSELVEVELDebtorsRow = Nothing

    dr_Source = _Session.DataSet.tabSELVEVELDebtors.FindByID(SELVEVELDebtorIDSource)
    dr_Dest = _Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow

    For Each col As DataColumn In _Session.DataSet.tabSELVEVELDebtors.Columns

      ' ID is skipped so that the new row does not take the source row's key.
      If col.ColumnName <> "ID" Then
        dr_Dest(col) = dr_Source(col)
      End If

    Next

    dr_Dest.SELVEVELObligoNr = DestObligoNr
    dr_Dest.SELVEVELObligoNrChanged = False
    dr_Dest.NameChanged = False
    dr_Dest.Name2Changed = False
    dr_Dest.StrasseChanged = False
    dr_Dest.PLZChanged = False
    dr_Dest.OrtChanged = False
    dr_Dest.LandChanged = False
    dr_Dest.UstIdentNoChanged = False
    dr_Dest.NettoTageChanged = False
    dr_Dest.LimitWunschChanged = False
    ' The copy starts as a new, pending, not yet validated debtor. A passed validation must set
    ' Reworked before the writers pick it up, and it is then sent with change code N.
    dr_Dest.IsNew = True
    dr_Dest.IsChanged = False
    dr_Dest.Reworked = False
    dr_Dest.LastExportDate = Nothing
    dr_Dest.Description = "Obligo wurde zusätzlich zugewiesen"

    _Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(dr_Dest)
    ' Committed at once, so its RowState is Unchanged like every other row handled in this class.
    dr_Dest.AcceptChanges()

    Return dr_Dest.ID

  End Function

  '##########################################################################################################################
  '############################################ save the debtors table to compare records #####################################
  '##########################################################################################################################
  Friend Sub SaveSELVEVELDebtorTable()

    ' Replaces the snapshot that SetCurrentDebtorState compares against. The old snapshot is
    ' cleared and committed first. The debtor table is committed before ImportRow, so the copies
    ' carry Unchanged state and rows marked Deleted are dropped rather than copied; in the writers
    ' this is where rows deleted after export leave the table.
    With _Session.DataSet.tabSELVEVELDebtorsOriginal
      .Clear()
      .AcceptChanges()
    End With

    If _Session.DataSet.tabSELVEVELDebtors IsNot Nothing And _Session.DataSet.tabSELVEVELDebtors.Count > 0 Then
      _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
      For Each row As dtsSELVEVELSession.tabSELVEVELDebtorsRow In _Session.DataSet.tabSELVEVELDebtors
        _Session.DataSet.tabSELVEVELDebtorsOriginal.ImportRow(row)
      Next
    End If

  End Sub

  '###########################################################################################################################
  '################################Sets the reworked flag for all debtors
  '###########################################################################################################################
  Friend Function SetAllReworked() As Integer

    ' Validates each pending, unworked debtor and returns how many passed. E.g. five such rows
    ' with two failing give 3; the two failing rows keep the column and row errors set by
    ' Validate(dr).
    Dim ReworkedCount As Integer = 0
    Dim DebtorsToReWorkView As DataView = SELVEVELDebtorsView

    ' Reuses the view from SELVEVELDebtorsView with a narrower filter; it is disposed explicitly
    ' at the end.
    DebtorsToReWorkView.RowFilter = "Reworked=False And LastExportDate=" & dekodiUniversal.DateTime.SqlDate(Nothing, False)

    For Each drowv As DataRowView In DebtorsToReWorkView

      Dim drDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowv.Row
      Dim ValidateResult As clsSELVEVELBase.ValidateResult = Validate(drDebtor)

      If ValidateResult.MessageID = -1 Then
        drDebtor.Reworked = True
        drDebtor.AcceptChanges()
        ReworkedCount += 1
      End If


    Next

    DebtorsToReWorkView.Dispose()

    Return ReworkedCount

  End Function

  '###########################################################################################################################
  '########################### Sets the current state of the edited debtor with respect to the original
  '###########################################################################################################################
  Friend Sub SetCurrentDebtorState(drCurrentDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow)

    ' Acts only on rows present in the snapshot taken by SaveSELVEVELDebtorTable; rows added after
    ' it are left untouched. The three locals make at most one of the four branches below
    ' (restore, delete notice, undelete, content change) apply.
    Dim CurrentDebtorcanBeExported As Boolean = True
    Dim ContentChanged As Boolean = False
    Dim isTobeDeleted As Boolean = False

    If (drCurrentDebtor IsNot Nothing) Then

      Dim drOriginal As dtsSELVEVELSession.tabSELVEVELDebtorsOriginalRow = _Session.DataSet.tabSELVEVELDebtorsOriginal.FindByID(drCurrentDebtor.ID)

      If (drOriginal IsNot Nothing) Then

        '#################################### First check if the specified columns been changed
        For Each ScolumnName As String In SurveillancedColumns

          ' Compares with Object.Equals on the boxed column values, so DBNull on one side and a
          ' value on the other counts as a change.
          Dim IsChanged As Boolean = Not (drCurrentDebtor(ScolumnName).Equals(drOriginal(ScolumnName)))

          '##################################### For changed surveillance colums set the IsChanged Flag and prepare for full export
          If IsChanged Then
            ContentChanged = True
            ' Builds the matching flag column, e.g. LimitWunsch gives LimitWunschChanged. Flags
            ' are set only for existing debtors; a new debtor is sent in full by the writers, so
            ' its flags stay False.
            Dim ColChanged As String = ScolumnName & "Changed"

            If Not drCurrentDebtor.IsNew Then
              drCurrentDebtor(ColChanged) = True
              drCurrentDebtor.Description = "Datenänderung durch Anwender"
            Else
              drCurrentDebtor(ColChanged) = False
            End If

            '################################# Clear potential previous errors
            drCurrentDebtor.SetColumnError(ScolumnName, "")
            ' Any change to a monitored column makes the row pending again, because the Nothing
            ' date puts it back under the writers' filter.
            drCurrentDebtor.LastExportDate = Nothing
          End If

        Next

        '########################################### Test if Delete and IsNew = true, throw exception
        If (drCurrentDebtor.IsNew And drCurrentDebtor.IsToDelete) Then
          ' A new debtor cannot be flagged for deletion. The exception passes through the
          ' ColumnChanged handler to the code that wrote the column; the field validator reports
          ' the same combination as message 779.
          Throw New System.ApplicationException("Gleichzeitige Neuanlage und Löschung ist nicht möglich!")
        End If

        '########################################### Check if in deleted state
        If drCurrentDebtor.IsToDelete <> drOriginal.IsToDelete Then
          ' Only a toggle of IsToDelete relative to the snapshot counts here; a row already
          ' flagged in the snapshot does not set this.
          isTobeDeleted = True
        End If

        '######################################### If content has not been changed restore 
        If (Not ContentChanged And Not isTobeDeleted) Then
          '######################################### Restore content but not in case a previosly changed debtor has been fully restored
          For Each ScolumnName As String In SurveillancedColumns
            '##################################### Check the content of the debtor record and restore original values, set export record to false in case of changed records
            If (Not drCurrentDebtor(ScolumnName).Equals(drOriginal(ScolumnName))) Then
              drCurrentDebtor(ScolumnName) = drOriginal(ScolumnName)
            End If
          Next
          ' Nothing differs from the snapshot, so the row must not be exported again; the three
          ' branches below are skipped.
          CurrentDebtorcanBeExported = False
        End If

        '########################################## In case a changed record has been deleted from the list (after restore) remove it from the export file
        If (CurrentDebtorcanBeExported And drCurrentDebtor.IsToDelete) Then

          ' Reached when IsToDelete is set and either the flag was toggled or content changed. The
          ' row goes pending with the deletion notice as Description. The writers give IsToDelete
          ' priority and send change code L for it.
          CurrentDebtorcanBeExported = False

          '######################################### If a change has been deleted set the last export date to nothing so that the record will not bee selected by the view
          '######################################### for export
          drCurrentDebtor.LastExportDate = Nothing
          drCurrentDebtor.IsChanged = False
          drCurrentDebtor.Description = "Löschmeldung an SELVEVEL durch Anwender"

        End If

        '######################################################## Check if change has been set to toDelete from false
        If (CurrentDebtorcanBeExported) Then

          '########################################### Reset if from to Delete if the row is deleted from change register
          If (Not drCurrentDebtor.IsToDelete And drOriginal.IsToDelete) Then
            '######################################### Suppress the export of a record after restoration of a change flagged for deletion from the deleted state
            CurrentDebtorcanBeExported = False

            '######################################### Set the last export date from the current date to the last export date in mandatesettings
            Dim LastExportDate As Date = _Session.MandateSettings.MandateSettingsRow.LastExportDebtorDate
            ' A mandate date that is still Nothing, or equal to the 01.01.1900 value, is replaced
            ' by Now.
            If LastExportDate = Nothing Or LastExportDate = Convert.ToDateTime("01.01.1900") Then LastExportDate = Now()

            '######################################### Reset the change record completely, bring it back to the original state as if the delete operation had not been (de local file)
            drCurrentDebtor.LastExportDate = LastExportDate
            drCurrentDebtor.Description = ""
            drCurrentDebtor.Reworked = False
            drCurrentDebtor.IsToDelete = False
            drCurrentDebtor.IsChanged = False
            drCurrentDebtor.IsNew = False

          End If

        End If

        '##################################################### Otherwise the changes will be resetted when record is set to deleted
        If (CurrentDebtorcanBeExported AndAlso ContentChanged And Not drCurrentDebtor.IsToDelete) Then
          '######################################### If a deleted record will be recovered, set it as changed record with recent change of content in surveilanced columns
          With drCurrentDebtor
            ' Remaining case: content changed on a row that is not flagged for deletion. The row
            ' becomes pending with the user-change text. IsChanged is set only for existing
            ' debtors, so a new one keeps IsNew and goes out as N. E.g. LimitWunsch 5000 changed
            ' to 8000 on an existing row yields an A line carrying only the limit and the trailing
            ' S.
            .LastExportDate = Nothing
            .Description = "Datenänderung durch Anwender"
            If Not .IsNew Then
              .IsChanged = True
            End If
          End With
        End If

      End If

    End If

  End Sub

  '##########################################################################################################################
  '######################################## Marks a debtor for deletion ####################################################
  '##########################################################################################################################
  Friend Function MoveSELVEVELDebtorsToKnockOutList() As Integer

    ' Moves every current debtor to the knock-out list and returns the number of rows the view
    ' held before the moves. Each move also removes the account's rows in tabDFBOPs, and the final
    ' AcceptChanges drops the deleted debtors.
    Dim DebtorsToKnockCount As Integer = 0

    Using dvKnockOut As DataView = New DataView(_Session.DataSet.tabSELVEVELDebtors, "", "KtoNr", DataViewRowState.CurrentRows)
      DebtorsToKnockCount = dvKnockOut.Count
      For Each drowv As DataRowView In dvKnockOut
        Dim drKnoked As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowv.Row
        MoveSELVEVELDebtorToKnockOutList(drKnoked.ID)
      Next
      _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
    End Using

    Return DebtorsToKnockCount
  End Function

  Friend Sub MoveSELVEVELDebtorToKnockOutList(SELVEVELDebtorID As Integer)
    MoveSELVEVELDebtorToKnockOutList(SELVEVELDebtorID, "")
  End Sub

  Private Sub MoveSELVEVELDebtorToKnockOutList(SELVEVELDebtorID As Integer, Description As String)
    ' SELVEVELDebtorID must exist. If no row matches, Select returns an empty array and indexing
    ' it with (0) throws IndexOutOfRangeException.
    Dim drDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = _Session.DataSet.tabSELVEVELDebtors.Select("ID=" & SELVEVELDebtorID.ToString())(0)
    If drDebtor IsNot Nothing Then

      ' Knock-out entries are keyed by account number; each call creates the entry for this KtoNr
      ' or extends the one that is there.
      Using KnockAccounts As New DataView(_Session.DataSet.tabKnockAccounts, "KnockAccountNo=" & drDebtor.KtoNr.ToString().Trim(), "", DataViewRowState.CurrentRows)

        Dim drNew As dtsSELVEVELSession.tabKnockAccountsRow = Nothing

        If KnockAccounts.Count = 0 Then
          ' The text of a new entry is Name, " - " and Description, trimmed; with an empty
          ' Description, a Name of "X" becomes "X -".
          drNew = _Session.DataSet.tabKnockAccounts.AddtabKnockAccountsRow(drDebtor.KtoNr, (drDebtor.Name & " - " & Description).Trim())
          drNew.AcceptChanges()
        Else
          drNew = DirectCast(KnockAccounts.Item(0).Row, dtsSELVEVELSession.tabKnockAccountsRow)
          If (drNew.Description.Trim.Length = 0) Then
            drNew.Description = drDebtor.Name
          End If
          ' An existing entry accumulates suffixes: each call appends " - " plus Description, so
          ' calls with "A" and then "B" on "X" give "X - A - B".
          drNew.Description += " - " + Description
          drNew.Description = drNew.Description.Trim()
          drNew.AcceptChanges()
        End If

      End Using

      ' Removes and commits the account's rows in tabDFBOPs. The debtor row itself is only marked
      ' Deleted and is removed by the caller's AcceptChanges.
      Using dv = New DataView(_Session.DataSet.tabDFBOPs, "DebitorenKontoNr=" & drDebtor.KtoNr.ToString(), "", DataViewRowState.CurrentRows)
        For Each drowv As DataRowView In dv
          Dim DFBOP As dtsSELVEVELSession.tabDFBOPsRow = drowv.Row
          DFBOP.Delete()
        Next
        _Session.DataSet.tabDFBOPs.AcceptChanges()
      End Using

      drDebtor.Delete()

    End If
  End Sub

  Private Sub MoveDeletedDebtorsToKnockedAccountList(DeletedSELVEVELDebtors As List(Of dtsSELVEVELSession.tabSELVEVELDebtorsRow))
    ' Handles the rows the writers sent with change code L. A knock-out entry, stamped with the
    ' transmission time, is created only for accounts that still exist in the configured
    ' bookkeeping system; for any system other than DATEV or ADDISON, AccountExists stays False.
    ' Each row is then deleted, and the AcceptChanges in SaveSELVEVELDebtorTable removes it.
    If DeletedSELVEVELDebtors IsNot Nothing AndAlso DeletedSELVEVELDebtors.Count > 0 Then
      For Each RowToMove As dtsSELVEVELSession.tabSELVEVELDebtorsRow In DeletedSELVEVELDebtors
        Dim AccountExists As Boolean = False
        Select Case _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID
          Case clsSELVEVELBase.BookkeepingSystemsID.DATEV
            AccountExists = _Session.Datev.DatevDebtors.DoesDebtorExist(RowToMove.KtoNr)
          Case clsSELVEVELBase.BookkeepingSystemsID.ADDISON
            AccountExists = _Session.Addison.AddisonDebtors.DoesDebtorExist(RowToMove.KtoNr)
        End Select
        If AccountExists Then
          MoveSELVEVELDebtorToKnockOutList(RowToMove.ID, "Löschung an SELVEVEL übermittelt am " & Format(Now, "dd.MM.yyyy HH:mm"))
        End If
        RowToMove.Delete()
      Next
    End If
  End Sub

  '##########################################################################################################################
  '##########################################################################################################################
  '#################################### Schreibt die Datev Debitoren in eine CSV Datei. #####################################
  '##########################################################################################################################
  '##########################################################################################################################
  Friend Function WriteDebtorsMain() As Integer

    ' Runs one debtor export and returns the number of lines written. It clears session data at
    ' the ExportDebtors level and may delete older export files. It then builds the file name,
    ' lets the writer chosen by date and bookkeeping system produce the file, and records date and
    ' status in the mandate settings. An exception from a writer leaves the settings untouched.
    Dim retValue As Integer
    Dim DebtorsFileName As String

    '####################################### Call the session clear function for inclusion of accounts
    _Session.Clear(clsSELVEVELBase.ClearLevels.ExportDebtors)

    Dim ExportDirectory As String = _SELVEVEL.GetExportPath()

    If _Session.MandateSettings.MandateSettingsRow.DeleteOldSELVEVELExportFiles Then

      Dim AllFiles() As String = Directory.GetFiles(ExportDirectory)

      If AllFiles IsNot Nothing Then
        For Each FileName As String In AllFiles
          ' Removes only files whose extension is .txt in any letter case and whose name starts
          ' with "Debitoren_", where the case must match exactly.
          Dim SplitFile As dekodiUniversal.Files.SplitFileNameResult = dekodiUniversal.Files.SplitFileName(FileName)
          If SplitFile.Extension.ToLower() = ".txt" Then
            If SplitFile.FileName.StartsWith("Debitoren_") Then
              System.IO.File.Delete(FileName)
            End If
          End If
        Next
      End If
    End If


    retValue = 0
    DebtorsFileName = ""

    ' DATEV names carry the mandate number, as <dir>\Debitoren_<MandateNo>_<ddMMyyyy>.txt; ADDISON
    ' names leave it out. For any other bookkeeping system the name stays empty.
    If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = clsSELVEVELBase.BookkeepingSystemsID.DATEV Then
      DebtorsFileName = ExportDirectory & "\Debitoren_" & _Session.MandateSettings.MandateSettingsRow.MandateNo.ToString & "_" & Format(Now, "ddMMyyyy") & ".txt"
    End If

    If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = clsSELVEVELBase.BookkeepingSystemsID.ADDISON Then
      DebtorsFileName = ExportDirectory & "\Debitoren_" & Format(Now, "ddMMyyyy") & ".txt"
    End If


    '############################################### Check the SELVEVELFormat

    Dim F115Format As Date = New Date(2013, 11, 30)
    ' While Now is at or before the fixed date, the F115 writer runs for every system. After it,
    ' DATEV uses F415 and ADDISON uses F425; any other system runs no writer and returns 0.
    If Now <= F115Format Then
      retValue = WriteDebtorsSubCSV_F115(DebtorsFileName)
    End If

    If Now > F115Format Then
      Select Case _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID
        Case clsSELVEVELBase.BookkeepingSystemsID.DATEV
          retValue = WriteDebtorsSubCSV_F415(DebtorsFileName)
        Case clsSELVEVELBase.BookkeepingSystemsID.ADDISON
          retValue = WriteDebtorsSubCSV_F425(DebtorsFileName)
      End Select
    End If


    With _Session.MandateSettings.MandateSettingsRow
      '############################################## Always update the export date for files that have been written
      .LastExportDebtorDate = Now
      ' The export date is stamped on every run, but success is recorded only when at least one
      ' line was written. A run with nothing pending is therefore reported as failed and keeps the
      ' previous file name.
      .LastExportDebtorStatus = "Export fehlgeschlagen."

      If retValue > 0 Then
        .LastExportDebtorStatus = "Export erfolgreich abgeschlossen."
        .LastExportDebtorFileName = DebtorsFileName
      End If

      .AcceptChanges()

    End With


    Return retValue

  End Function

  '############################################## write main file for Accounts
  Private Function WriteDebtorsSubCSV_F115(ByVal DebtorsFileName As String) As Integer

    ' Writes pending, validated debtors in the F115 layout, one line each, and returns the line
    ' count. The target file is deleted first and recreated only if at least one row qualifies, so
    ' a run with nothing pending leaves no file. Rows with change code L are collected and handled
    ' after the file is closed.
    Dim retValue As Integer = 0
    Dim sw As StreamWriter = Nothing
    Dim enc As System.Text.Encoding = Nothing
    Dim KnockOutedDebtors As New List(Of dtsSELVEVELSession.tabSELVEVELDebtorsRow)

    If System.IO.File.Exists(DebtorsFileName) Then
      System.IO.File.Delete(DebtorsFileName)
    End If

    '######################################## Use try catch to restore the column changed event handler
    '######################################## if an exception in bypassed up (OK shall best be performed by finally but since here
    '######################################## no catch is performed it simply does not work.
    Try

      SurveillanceColumnChanges = False
      Cursor.Current = Cursors.WaitCursor

      Using dv As DataView = New DataView(_Session.DataSet.tabSELVEVELDebtors, "LastExportDate=" & dekodiUniversal.DateTime.SqlDate(Nothing, False) & " AND Reworked=true", "", DataViewRowState.CurrentRows)

        If dv.Count > 0 Then

          ' Lines are encoded with code page 1252, and the file is overwritten because append is
          ' False.
          enc = System.Text.Encoding.GetEncoding(1252)
          sw = New StreamWriter(DebtorsFileName, False, enc)
          For Each drowv As DataRowView In dv

            Dim dr As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowv.Row

            If (Not dr.RowState = DataRowState.Deleted) And (Not dr.RowState = DataRowState.Detached) Then

              Dim SELVEVELExportLine As String = ""

              '################################### zeilenkennzeichen
              SELVEVELExportLine = SELVEVELExportLine & "F115;" & Format(dr.SELVEVELObligoNr, "0000") & ";"

              '################################### Änderungskennzeichen
              Dim ChangeCode As String = ""
              ' Later checks override earlier ones, so IsToDelete beats IsNew and IsNew beats
              ' IsChanged; e.g. a row that is both new and changed goes out as N. A row with none
              ' of the three flags aborts the whole export below.
              If dr.IsChanged Then
                ChangeCode = "A"
              End If

              If dr.IsNew Then
                ChangeCode = "N"
              End If

              If dr.IsToDelete Then
                ChangeCode = "L"
                KnockOutedDebtors.Add(dr)
              End If

              If ChangeCode = "" Then
                Throw New System.ApplicationException("Das Änderungskennzeichen für Debitor " & dr.KtoNr.ToString() & " konnte nicht ermittelt werden.")
              End If

              SELVEVELExportLine = SELVEVELExportLine & ChangeCode & ";"

              '##################################### Debitoren Nummer. Muss auf jeden Fall gesendet werden.
              Dim DebtorsNumber As String = dr.KtoNr.ToString().Trim()
              SELVEVELExportLine = SELVEVELExportLine & DebtorsNumber & ";"

              '##################################### Name
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.NameChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Name.Trim()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### Name2
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.Name2Changed) Then SELVEVELExportLine = SELVEVELExportLine & dr.Name2.Trim()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### Strasse
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.StrasseChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Strasse.Trim()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### PLZ
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.PLZChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.PLZ.Trim()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### Ort
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.OrtChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Ort.Trim()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### Land
              If (dr.IsNew Or
               dr.IsToDelete Or ' if deleted it is not in the view
               dr.LandChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Land.Trim()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### Limit Wunsch
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.LimitWunschChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.LimitWunsch.ToString()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### Open fields (no need for us)
              SELVEVELExportLine = SELVEVELExportLine & ";;;;"

              '##################################### Netto tage and Branche. And customer group
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.NettoTageChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.NettoTage.ToString()
              SELVEVELExportLine = SELVEVELExportLine & ";"

              '##################################### UST Ident No
              If (dr.IsNew Or
                 dr.UstIdentNoChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.UStIdentNo.ToString()
              SELVEVELExportLine = SELVEVELExportLine & ";;;;;;"

              ' The trailing S goes after the last separator and is added under the same condition
              ' as the LimitWunsch field.
              If (dr.IsNew Or
                dr.IsToDelete Or ' if deleted it is not in the view
                dr.LimitWunschChanged) Then SELVEVELExportLine = SELVEVELExportLine & "S"

              If SELVEVELExportLine Is Nothing Then SELVEVELExportLine = ""
              Dim FieldCount As Integer = 0

              ' The count guards the layout. "F115;" and the obligo give 2 and the code and KtoNr
              ' 4; the six address fields reach 10 and LimitWunsch 11; four empty fields give 15,
              ' NettoTage 16, and UStIdentNo with six more separators 22. A semicolon inside any
              ' emitted value raises the count and aborts the export.
              For i = 0 To SELVEVELExportLine.Length - 1
                If SELVEVELExportLine.Substring(i, 1) = ";" Then
                  FieldCount = FieldCount + 1
                End If
              Next

              If FieldCount <> 22 Then
                Throw New System.ApplicationException("Anzahl der Felder in der Ausgabezeile ist falsch!")
              End If

              sw.WriteLine(SELVEVELExportLine)
              retValue = retValue + 1

              '############################### Update the selvevel file control fields
              dr.LastExportDate = Now
              dr.IsNew = False
              dr.IsChanged = False
              dr.SELVEVELObligoNrChanged = False
              dr.LandChanged = False
              dr.LimitWunschChanged = False
              dr.NameChanged = False
              dr.Name2Changed = False
              dr.PLZChanged = False
              dr.OrtChanged = False
              dr.NettoTageChanged = False
              dr.StrasseChanged = False
              dr.UstIdentNoChanged = False
              dr.Reworked = False
              dr.Description = ""

            End If

          Next

          With sw
            .Close()
            .Dispose()
          End With

          sw = Nothing
          _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()

        End If
      End Using

      ' The file is closed and the table committed first. After that, deleted debtors are moved
      ' and the snapshot is retaken, so the snapshot reflects the exported state.
      MoveDeletedDebtorsToKnockedAccountList(KnockOutedDebtors)
      SaveSELVEVELDebtorTable()

      SurveillanceColumnChanges = True
      Cursor.Current = Cursors.Default

    Catch ex As Exception
      '############################### close and dispose sw
      SurveillanceColumnChanges = True
      Cursor.Current = Cursors.Default
      If sw IsNot Nothing Then
        With sw
          .Close()
          .Dispose()
        End With
        sw = Nothing
      End If
      Throw ex
    End Try

    Return retValue

  End Function


  '############################################## write main file for Accounts F415
  Private Function WriteDebtorsSubCSV_F415(ByVal DebtorsFileName As String) As Integer

    ' Same flow as WriteDebtorsSubCSV_F115 but with the F415 layout. It has no NettoTage field and
    ' no trailing S. A row without a change code is skipped instead of aborting the export, yet
    ' its flags are still reset below, so it leaves the pending set without being written.
    Dim retValue As Integer = 0
    Dim sw As StreamWriter = Nothing
    Dim enc As System.Text.Encoding = Nothing
    Dim KnockOutedDebtors As New List(Of dtsSELVEVELSession.tabSELVEVELDebtorsRow)

    If System.IO.File.Exists(DebtorsFileName) Then
      System.IO.File.Delete(DebtorsFileName)
    End If

    '######################################## Use try catch to restore the column changed event handler
    '######################################## if an exception in bypassed up (OK shall best be performed by finally but since here
    '######################################## no catch is performed it simply does not work.
    Try

      SurveillanceColumnChanges = False
      Cursor.Current = Cursors.WaitCursor

      Using dv As DataView = New DataView(_Session.DataSet.tabSELVEVELDebtors, "LastExportDate=" & dekodiUniversal.DateTime.SqlDate(Nothing, False) & " AND Reworked=true", "", DataViewRowState.CurrentRows)

        If dv.Count > 0 Then

          enc = System.Text.Encoding.GetEncoding(1252)
          sw = New StreamWriter(DebtorsFileName, False, enc)

          For Each drowv As DataRowView In dv

            Dim dr As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowv.Row

            If (Not dr.RowState = DataRowState.Deleted) And (Not dr.RowState = DataRowState.Detached) Then

              Dim SELVEVELExportLine As String = ""

              '################################### Änderungskennzeichen
              Dim ChangeCode As String = ""

              If dr.IsChanged Then
                ChangeCode = "A"
              End If

              If dr.IsNew Then
                ChangeCode = "N"
              End If

              If dr.IsToDelete Then
                ChangeCode = "L"
                KnockOutedDebtors.Add(dr)
              End If

              If ChangeCode <> "" Then

                SELVEVELExportLine = SELVEVELExportLine & "F415;" & Format(dr.SELVEVELObligoNr, "0000") & ";"
                SELVEVELExportLine = SELVEVELExportLine & ChangeCode & ";"

                '##################################### Debitoren Nummer. Muss auf jeden Fall gesendet werden.
                Dim DebtorsNumber As String = dr.KtoNr.ToString().Trim()
                SELVEVELExportLine = SELVEVELExportLine & DebtorsNumber.Trim() & ";"

                '##################################### Name
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.NameChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Name.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Name2
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.Name2Changed) Then SELVEVELExportLine = SELVEVELExportLine & dr.Name2.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Strasse
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.StrasseChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Strasse.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### PLZ
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.PLZChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.PLZ.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Ort
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.OrtChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Ort.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Land
                If (dr.IsNew Or
                 dr.IsToDelete Or ' if deleted it is not in the view
                 dr.LandChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Land.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Limit Wunsch
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.LimitWunschChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.LimitWunsch.ToString()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Open fields (no need for us)
                SELVEVELExportLine = SELVEVELExportLine & ";;;;;"

                '##################################### UST Ident No
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.UstIdentNoChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.UStIdentNo.ToString()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                SELVEVELExportLine = SELVEVELExportLine & ";;"

                Dim FieldCount As Integer = 0

                For i = 0 To SELVEVELExportLine.Length - 1
                  If SELVEVELExportLine.Substring(i, 1) = ";" Then
                    FieldCount = FieldCount + 1
                  End If
                Next

                ' Separator tally: tag 1, obligo 2, code 3, KtoNr 4, six address fields to 10,
                ' LimitWunsch 11, five empty fields 16, UStIdentNo 17, and two more give 19.
                If FieldCount <> 19 Then
                  Throw New System.ApplicationException("Anzahl der Felder in der Ausgabezeile ist falsch!")
                End If

                sw.WriteLine(SELVEVELExportLine)
                retValue = retValue + 1

              End If

              '############################### Update the selvevel file control fields
              dr.LastExportDate = Now
              dr.IsNew = False
              dr.IsChanged = False
              dr.SELVEVELObligoNrChanged = False
              dr.LandChanged = False
              dr.LimitWunschChanged = False
              dr.NameChanged = False
              dr.Name2Changed = False
              dr.PLZChanged = False
              dr.OrtChanged = False
              dr.NettoTageChanged = False
              dr.StrasseChanged = False
              dr.UstIdentNoChanged = False
              dr.Reworked = False
              dr.Description = ""

            End If
          Next


          With sw
            .Close()
            .Dispose()
          End With

          sw = Nothing
          _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()

        End If
      End Using

      MoveDeletedDebtorsToKnockedAccountList(KnockOutedDebtors)
      SaveSELVEVELDebtorTable()
      SurveillanceColumnChanges = True
      Cursor.Current = Cursors.Default

    Catch ex As Exception
      '############################### close and dispose sw
      SurveillanceColumnChanges = True
      Cursor.Current = Cursors.Default
      If sw IsNot Nothing Then
        With sw
          .Close()
          .Dispose()
        End With
        sw = Nothing
      End If
      Throw ex
    End Try

    Return retValue

  End Function

  '############################################## write main file for Accounts F425
  Private Function WriteDebtorsSubCSV_F425(ByVal DebtorsFileName As String) As Integer

    ' Same flow as the F415 writer: a row without a change code is skipped but still marked
    ' exported. The line layout is that of the F115 writer, with NettoTage, 22 separators and the
    ' trailing S.
    Dim retValue As Integer = 0
    Dim sw As StreamWriter = Nothing
    Dim enc As System.Text.Encoding = Nothing
    Dim KnockOutedDebtors As New List(Of dtsSELVEVELSession.tabSELVEVELDebtorsRow)

    If System.IO.File.Exists(DebtorsFileName) Then
      System.IO.File.Delete(DebtorsFileName)
    End If

    '######################################## Use try catch to restore the column changed event handler
    '######################################## if an exception in bypassed up (OK shall best be performed by finally but since here
    '######################################## no catch is performed it simply does not work.
    Try

      SurveillanceColumnChanges = False
      Cursor.Current = Cursors.WaitCursor

      Using dv As DataView = New DataView(_Session.DataSet.tabSELVEVELDebtors, "LastExportDate=" & dekodiUniversal.DateTime.SqlDate(Nothing, False) & " AND Reworked=true", "", DataViewRowState.CurrentRows)

        If dv.Count > 0 Then

          enc = System.Text.Encoding.GetEncoding(1252)
          sw = New StreamWriter(DebtorsFileName, False, enc)
          For Each drowv As DataRowView In dv

            Dim dr As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowv.Row

            If (Not dr.RowState = DataRowState.Deleted) And (Not dr.RowState = DataRowState.Detached) Then

              Dim SELVEVELExportLine As String = ""

              '################################### zeilenkennzeichen
              SELVEVELExportLine = SELVEVELExportLine & "F115;" & Format(dr.SELVEVELObligoNr, "0000") & ";"

              '################################### Änderungskennzeichen
              Dim ChangeCode As String = ""
              If dr.IsChanged Then
                ChangeCode = "A"
              End If

              If dr.IsNew Then
                ChangeCode = "N"
              End If

              If dr.IsToDelete Then
                ChangeCode = "L"
                KnockOutedDebtors.Add(dr)
              End If

              If ChangeCode <> "" Then

                SELVEVELExportLine = SELVEVELExportLine & ChangeCode & ";"

                '##################################### Debitoren Nummer. Muss auf jeden Fall gesendet werden.
                Dim DebtorsNumber As String = dr.KtoNr.ToString().Trim()
                SELVEVELExportLine = SELVEVELExportLine & DebtorsNumber.Trim() & ";"

                '##################################### Name
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.NameChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Name.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Name2
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.Name2Changed) Then SELVEVELExportLine = SELVEVELExportLine & dr.Name2.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Strasse
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.StrasseChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Strasse.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### PLZ
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.PLZChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.PLZ.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Ort
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.OrtChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Ort.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Land
                If (dr.IsNew Or
                 dr.IsToDelete Or ' if deleted it is not in the view
                 dr.LandChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.Land.Trim()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Limit Wunsch
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.LimitWunschChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.LimitWunsch.ToString()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### Open fields (no need for us)
                SELVEVELExportLine = SELVEVELExportLine & ";;;;"

                '##################################### Netto tage and Branche. And customer group
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.NettoTageChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.NettoTage.ToString()
                SELVEVELExportLine = SELVEVELExportLine & ";"

                '##################################### UST Ident No
                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.UstIdentNoChanged) Then SELVEVELExportLine = SELVEVELExportLine & dr.UStIdentNo.ToString()
                ' UStIdentNo is followed by six separators, which complete the 22 the check below
                ' expects.
                SELVEVELExportLine = SELVEVELExportLine & ";;;;;;"

                If (dr.IsNew Or
                  dr.IsToDelete Or ' if deleted it is not in the view
                  dr.LimitWunschChanged) Then SELVEVELExportLine = SELVEVELExportLine & "S"

                If SELVEVELExportLine Is Nothing Then SELVEVELExportLine = ""
                Dim FieldCount As Integer = 0

                For i = 0 To SELVEVELExportLine.Length - 1
                  If SELVEVELExportLine.Substring(i, 1) = ";" Then
                    FieldCount = FieldCount + 1
                  End If
                Next

                If FieldCount <> 22 Then
                  Throw New System.ApplicationException("Anzahl der Felder in der Ausgabezeile ist falsch!")
                End If

                sw.WriteLine(SELVEVELExportLine)
                retValue = retValue + 1

              End If

              '############################### Update the selvevel file control fields
              dr.LastExportDate = Now
              dr.IsNew = False
              dr.IsChanged = False
              dr.SELVEVELObligoNrChanged = False
              dr.LandChanged = False
              dr.LimitWunschChanged = False
              dr.NameChanged = False
              dr.Name2Changed = False
              dr.PLZChanged = False
              dr.OrtChanged = False
              dr.NettoTageChanged = False
              dr.StrasseChanged = False
              dr.UstIdentNoChanged = False
              dr.Reworked = False
              dr.Description = ""

            End If

          Next

          With sw
            .Close()
            .Dispose()
          End With

          sw = Nothing
          _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()

        End If
      End Using

      MoveDeletedDebtorsToKnockedAccountList(KnockOutedDebtors)
      SaveSELVEVELDebtorTable()
      SurveillanceColumnChanges = True
      Cursor.Current = Cursors.Default

    Catch ex As Exception
      '############################### close and dispose sw
      SurveillanceColumnChanges = True
      Cursor.Current = Cursors.Default
      If sw IsNot Nothing Then
        With sw
          .Close()
          .Dispose()
        End With
        sw = Nothing
      End If
      Throw ex
    End Try

    Return retValue

  End Function

  '########################################################################################################################
  '############################################## Main Validate Function Implementation ########################################
  '########################################################################################################################
  Friend Function Validate(Control As Object, fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

    ' Validates one grid cell against its bound debtor row. With fShowMsg it shows the message;
    ' otherwise it stores the message as column and row errors. Only DataGridViewCell is accepted.
    ' The grid's new-row placeholder, an unbound row and a deleted or detached row all return the
    ' OK result without checks.
    Dim retValue As New clsSELVEVELBase.ValidateResult
    ' -1 means valid; any value of 0 or more is a message ID for _Messenger.
    retValue.MessageID = -1
    retValue.MsgParams = New String() {}
    retValue.LogicObject = Me
    retValue.InvalidFieldName = ""

    Dim ControlToHandle As Boolean = False
    Dim Value As String = ""
    Dim ValueOK As Boolean = True
    Dim cellToValidate As DataGridViewCell = Nothing
    Dim FieldName As String = ""
    Dim drToValidate As dtsSELVEVELSession.tabSELVEVELDebtorsRow = Nothing

    If Control Is Nothing Then
      Throw New ArgumentException("Control wurde nicht angegeben!")
    End If

    If Not ControlToHandle AndAlso TypeOf (Control) Is DataGridViewCell Then
      cellToValidate = DirectCast(Control, DataGridViewCell)
      ControlToHandle = True
      If cellToValidate.OwningRow.IsNewRow Then
        ValueOK = False
      Else
        ' The edited text, not yet committed to the row, is what gets validated, so the check runs
        ' before the value reaches the DataRow.
        Value = cellToValidate.EditedFormattedValue.ToString()
      End If
    End If

    If Not ControlToHandle Then Throw New ArgumentException("Control wird nicht unterstützt!")

    If ValueOK Then

      Dim row_ As DataGridViewRow = DirectCast(Control, DataGridViewCell).OwningRow

      If row_ Is Nothing OrElse row_.DataBoundItem Is Nothing Then
        ValueOK = False
      End If

      If ValueOK Then

        ' The grid may be bound through a DataView, giving DataRowView items, or directly to rows;
        ' both lead to the typed debtor row.
        If TypeOf row_.DataBoundItem Is DataRowView Then
          drToValidate = DirectCast(DirectCast(row_.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabSELVEVELDebtorsRow)
        End If

        If TypeOf row_.DataBoundItem Is DataRow Then
          drToValidate = DirectCast(row_.DataBoundItem, dtsSELVEVELSession.tabSELVEVELDebtorsRow)
        End If

        If drToValidate.RowState = DataRowState.Deleted Or
         drToValidate.RowState = DataRowState.Detached Then
          ValueOK = False
        End If

      End If

    End If

    If ValueOK Then
      ' The data property name obtained for the cell is used as the column name by the field
      ' validator; a cell bound to a name missing from its Select Case raises ArgumentException
      ' there.
      FieldName = clsUniversal.GetControlDataProperty(Control)
      If FieldName = "" Then Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")
      retValue = Validate(drToValidate, FieldName, Value)

      '####################################### Show result
      If cellToValidate IsNot Nothing Then
        ' Old marks are cleared first so that a corrected value removes them. With fShowMsg False,
        ' the message text goes to the column and message 762 goes to the row.
        drToValidate.SetColumnError(FieldName, "")
        drToValidate.RowError = ""

        If retValue.MessageID >= 0 Then
          If fShowMsg Then
            _Messenger.Message(retValue.MessageID).Show(retValue.MsgParams)
          End If
          If Not fShowMsg Then
            drToValidate.SetColumnError(FieldName, _Messenger.Message(retValue.MessageID).Text(retValue.MsgParams))
            drToValidate.RowError = _Messenger.Message(762).Text()
          End If
        End If

        '####################################### Ignore the property changed event
        cellToValidate.Value = Value
        ' Writes the edited text back to the cell and makes the grid redraw it, whether or not the
        ' value passed.
        cellToValidate.DataGridView.UpdateCellValue(cellToValidate.ColumnIndex, cellToValidate.RowIndex)

      End If
    End If

    Return retValue

  End Function

  Friend Function Validate(dgr As DataGridViewRow, fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

    ' Checks a whole grid row. Cells are validated without dialogs, and the first failing cell's
    ' result wins. Only if every cell passes is LimitUeberwachung compared with Limitwunsch; e.g.
    ' 6000 against 5000 gives 716 on LimitWunsch. An IndexOutOfRangeException is swallowed and the
    ' result so far returned; any other exception propagates.
    Dim retValue As New clsSELVEVELBase.ValidateResult
    retValue.MessageID = -1
    retValue.MsgParams = New String() {}
    retValue.InvalidFieldName = ""
    retValue.LogicObject = Me

    Try

      For Each dgCell As DataGridViewCell In dgr.Cells
        Dim vResult As clsSELVEVELBase.ValidateResult = Validate(dgCell, False)
        If vResult.MessageID <> -1 Then
          retValue = vResult
          Exit For
        End If
      Next

      If retValue.MessageID = -1 Then
        ' Convert.ToInt32 on an empty edited value throws FormatException, which the catch below
        ' rethrows.
        Dim LimitWunsch As Integer = Convert.ToInt32(dgr.Cells("Limitwunsch").EditedFormattedValue)
        Dim LimitUeberwachung As Integer = Convert.ToInt32(dgr.Cells("LimitUeberwachung").EditedFormattedValue)
        If LimitUeberwachung > LimitWunsch Then
          retValue.MessageID = 716
          retValue.InvalidFieldName = "LimitWunsch"
        End If
      End If

      If fShowMsg And Not retValue.MessageID = -1 Then _Messenger.Message(retValue.MessageID).Show(retValue.MsgParams)

    Catch ex As Exception
      If Not TypeOf ex Is IndexOutOfRangeException Then
        Throw ex
      End If
    End Try

    Return retValue

  End Function


  Friend Function Validate(Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
    ' Validates every debtor so that each row gets its error marks, and reports 762 if any row
    ' failed; no single message is returned. Rows that pass also get Reworked set by Validate(dr).
    Dim retValue As New clsSELVEVELBase.ValidateResult
    retValue.MessageID = -1
    retValue.MsgParams = New String() {}
    retValue.InvalidFieldName = ""
    retValue.LogicObject = Me

    Using dvDebtors As DataView = Me.SELVEVELDebtorsView
      For Each drowv As DataRowView In dvDebtors
        Dim drSELVEVELDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = drowv.Row
        Dim vResult As clsSELVEVELBase.ValidateResult = Validate(drSELVEVELDebtor)
        If vResult.MessageID <> -1 Then
          retValue.MessageID = 762
        End If
      Next
    End Using

    Return retValue

  End Function

  Private Function Validate(dr As dtsSELVEVELSession.tabSELVEVELDebtorsRow) As clsSELVEVELBase.ValidateResult

    ' Validates every column of one debtor row. Messages go to column errors and 762 to the row
    ' error. The result is 762 on failure or -1 otherwise, and a Nothing row returns -1. A passing
    ' row that is not yet Reworked becomes Reworked, which makes a pending row eligible for the
    ' writers.
    Dim retValue As New clsSELVEVELBase.ValidateResult
    retValue.MessageID = -1
    retValue.MsgParams = New String() {}
    retValue.InvalidFieldName = ""
    retValue.LogicObject = Me

    Dim hasError As Boolean = False


    Dim rowOK As Boolean = True

    If dr Is Nothing Then
      rowOK = False
    End If

    If rowOK AndAlso (dr.RowState = DataRowState.Detached Or
      dr.RowState = DataRowState.Deleted) Then
      rowOK = True
    End If


    If rowOK Then
      ' ClearErrors drops the marks of earlier runs, so only current failures remain on the row.
      dr.ClearErrors()

      For Each dc As DataColumn In dr.Table.Columns
        ' Each column goes through the field validator as its ToString text. Because that
        ' validator throws for names it does not list, every column of the table must appear in
        ' its Select Case.
        Dim vResult As clsSELVEVELBase.ValidateResult = Validate(dr, dc.ColumnName, dr(dc.ColumnName).ToString())
        If vResult.MessageID >= 0 Then
          hasError = True
          dr.SetColumnError(dc.ColumnName, _Messenger.Message(vResult.MessageID).Text(vResult.MsgParams))
        End If
      Next

      '#################################### Additional check
      If Not hasError AndAlso (dr.LimitUeberwachung > dr.LimitWunsch) Then
        dr.SetColumnError("LimitWunsch", _Messenger.Message(716).Text())
        dr.SetColumnError("LimitUeberwachung", _Messenger.Message(716).Text())
        hasError = True
      End If

      If hasError Then
        dr.RowError = _Messenger.Message(762).Text()
        retValue.MessageID = 762
      End If

      If Not hasError And Not dr.Reworked Then

        '################################## From here on everything is good. Was done by the datagrid on cell-by-cell basis.
        '################################## Now the column IsNew is also matched by the SELVEVELDebtorsView so that the
        '################################## the saved datasource for the SELVEVELDebtors grid is always valid and also
        '################################## enabled for export.
        '################################## The last point left for the debtors grid control is the deletion of the 
        '################################## last empty row in the OnRowValidation event handler
        dr.Reworked = True

      End If

    End If

    Return retValue

  End Function

  Private Function Validate(drCurrDebtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow, FieldName As String, Value As String) As clsSELVEVELBase.ValidateResult

    ' Checks one value for one column. It returns MessageID -1 when valid, otherwise a message ID
    ' with MsgParams for the text. InvalidFieldName is set to FieldName in both cases.
    Dim ErrorMessageID As Integer = -1
    Dim MsgParams As String() = New String() {}
    Dim ObligoNr As Integer = 0

    ' Every column of tabSELVEVELDebtors must appear in one of the cases. Case Else throws, so a
    ' new column needs a case.
    Select Case FieldName

      Case "ID", "KtoNr", "Name", "Name2", "Strasse", "PLZ", "Ort", "Land", "UStIdentNo", "LastExportDate",
           "Description", "Reworked", "IsNew", "IsChanged", "SELVEVELObligoNrChanged", "NameChanged", "Name2Changed",
           "StrasseChanged", "PLZChanged", "OrtChanged", "LandChanged", "UstIdentNoChanged", "NettoTageChanged",
           "LimitWunschChanged", "KeepInView", "KtoNrChanged"
      ' dummy branch to make sure all columns are tried to be handled
      Case "SELVEVELObligoNr"

        ObligoNr = 0

        ' There are three stages, each run only if the previous one passed. The first is the
        ' 1–9999 range via _ObligoValidator. Next the obligo must exist in tabSELVEVELObligos,
        ' else 763 with the entered value. Last, no other row may hold the same KtoNr and obligo,
        ' else 654 with the account number.
        If Not _ObligoValidator.Validate(Value) Then
          ErrorMessageID = _ObligoValidator.InValidateMessage
        Else
          ObligoNr = Convert.ToInt32(Value)
        End If

        ' Past the range check, the obligo must exist in tabSELVEVELObligos. 763 stands until the
        ' lookup finds it, and an exception in the lookup leaves 763.
        If ErrorMessageID = -1 Then
          ErrorMessageID = 763
          MsgParams = {Value, Nothing}
          Try
            If (_SELVEVEL.Parent.DataSet.tabSELVEVELObligos.FindBySELVEVELObligoNr(ObligoNr) IsNot Nothing) Then ErrorMessageID = -1
          Catch ex As Exception

          End Try
        End If

        If ErrorMessageID = -1 Then

          ' Looks for rows with another ID but the same KtoNr and obligo. E.g. rows 7 and 9, both
          ' with KtoNr 10000 and obligo 12, give 654 for whichever of them is validated.
          Using dv As New DataView(_SELVEVEL.Parent.DataSet.tabSELVEVELDebtors, "ID<>" & drCurrDebtor.ID.ToString() & " AND KtoNr=" & drCurrDebtor.KtoNr.ToString() & " AND SELVEVELObligoNr=" & ObligoNr.ToString(), "", DataViewRowState.CurrentRows)
            If dv.Count > 0 Then
              Dim drOther As dtsSELVEVELSession.tabSELVEVELDebtorsRow = DirectCast(dv(0).Row, dtsSELVEVELSession.tabSELVEVELDebtorsRow)
              ErrorMessageID = 654
              MsgParams = {drOther.KtoNr.ToString(), Nothing}
            End If
          End Using

        End If

      Case "NettoTage"
        ' NettoTage is checked only for ADDISON mandates with the Comfort factoring type; for any
        ' other combination every value passes.
        If _SELVEVEL.Parent.MandateSettings.MandateSettingsRow.BookkeepingSystemID = clsSELVEVELBase.BookkeepingSystemsID.ADDISON And
           _SELVEVEL.Parent.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = clsSELVEVELBase.SELVEVELFactoringyTypeID.Comfort Then

          If Not _NettoTageValidator.Validate(Value) Then
            ErrorMessageID = _NettoTageValidator.InValidateMessage
          End If
        End If

      Case "LimitWunsch"
        If Not _LimitWunschValidator.Validate(Value) Then
          ErrorMessageID = _LimitWunschValidator.InValidateMessage
          ' The bounds go into the message parameters, e.g. "1000" and "9999999", so the text can
          ' show the permitted range.
          MsgParams = {_LimitWunschValidator.LowerBound.ToString(),
                     _LimitWunschValidator.UpperBound.ToString(), Nothing}
        End If

      Case "LimitUeberwachung"
        If Not _LimitUeberwachungValidator.Validate(Value) Then
          ErrorMessageID = _LimitUeberwachungValidator.InValidateMessage
          MsgParams = {_LimitUeberwachungValidator.LowerBound.ToString(),
                       _LimitUeberwachungValidator.UpperBound.ToString(), Nothing}
        End If

      Case "IsToDelete"

        ' Flagging a new debtor for deletion fails with 779; SetCurrentDebtorState throws for the
        ' same combination.
        If Convert.ToBoolean(Value) AndAlso drCurrDebtor.IsNew Then
          ErrorMessageID = 779
        End If

      Case Else
        Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")
    End Select

    Dim validateResults As New clsSELVEVELBase.ValidateResult
    validateResults.MessageID = ErrorMessageID
    validateResults.MsgParams = MsgParams
    validateResults.InvalidFieldName = FieldName
    validateResults.LogicObject = Me

    Return validateResults

  End Function

  ''' <summary>
  ''' Runs on every column change of the debtor table. With surveillance on and a live row, it
  ''' passes the row to SetCurrentDebtorState. The gate is switched off around that call because
  ''' SetCurrentDebtorState writes to the same row, which would raise this event again; Finally
  ''' switches it back on even when the call throws.
  ''' </summary>
  Private Sub _tabSELVEVELDebtors_ColumnChanged(sender As System.Object, e As System.Data.DataColumnChangeEventArgs) Handles _tabSELVEVELDebtors.ColumnChanged

    Dim IsOK As Boolean = True

    If Not SurveillanceColumnChanges Then IsOK = False

    If (IsOK) Then

      If e.Column Is Nothing Then IsOK = False

      '################################## Skip the event if row is someho
      If (IsOK) Then
        If (e.Row.RowState = DataRowState.Deleted) Or
           (e.Row.RowState = DataRowState.Detached) Then IsOK = False
      End If

      If IsOK Then
        '############################################## ignore any column change event in the middle of the process
        '############################################## a change will be presanto directly after basic validations
        '############################################## on the selvevel
        SurveillanceColumnChanges = False
        Try
          SetCurrentDebtorState(e.Row)
        Finally
          SurveillanceColumnChanges = True
        End Try
      End If

    End If

  End Sub

End Class
