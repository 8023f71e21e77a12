''' <summary>
''' Fills a borderless status panel with one mandate session's last import and export details each
''' time the panel becomes visible. The constructor stores the session and its parent. The
''' Shown/VisibleChanged handler reads the session's mandate settings row and the current DataSet
''' row counts, then writes them into the text boxes. The same settings decide whether the debtor
''' and balance-export group boxes are shown and where they sit.
''' </summary>
Friend Class frmInfo

    ''' <summary>
    ''' Owner
    ''' </summary>
    Private _Converter As clsSELVEVELBase = Nothing

    Private _Session As clsSELVEVELSession = Nothing
    Friend Sub New(LogicObject As clsSELVEVELSession)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Me.TopLevel = False
        ' Together with TopLevel = False above, this lets the form be placed inside another
        ' container and fill it without a frame.
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = FormBorderStyle.None

        _Session = LogicObject
        _Converter = LogicObject.Parent

    End Sub

    ''' <summary>
    ''' Read only: Das verknüpfte LogikObjekt
    ''' </summary>
    ''' <value>Das interne <see cref="clsSELVEVELSession"/>-Objekt</value>
    Friend ReadOnly Property LogicObject As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    ''' <summary>
    ''' The first Shown or VisibleChanged event always refreshes. Later events refresh only while
    ''' Visible is True, so hiding the panel does no work.
    ''' </summary>
    Private _HasShown As Boolean = False

    Private Sub frmInfo_Shown_Or_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged, Me.Shown

        Dim IsNowVisible As Boolean = False

        ' This is left at the Date default and marks a date that was never set.
        Dim NeverImported As Date
        ' The string is parsed with the current culture. Dates equal to this value, or to
        ' NeverImported, are shown as dashes instead of a date.
        Dim ErrCompare As Date = Convert.ToDateTime("01.01.1900")

        If _HasShown = False Then
            _HasShown = True
            IsNowVisible = True
        Else
            IsNowVisible = Me.Visible
        End If

        If IsNowVisible Then

            txtLastImportDate.Text = "----"
            ' The dashes stay unless the date differs from both marker values.
            If _Session.MandateSettings.MandateSettingsRow.LastImportDate <> NeverImported And _Session.MandateSettings.MandateSettingsRow.LastImportDate <> ErrCompare Then
                txtLastImportDate.Text = Format(_Session.MandateSettings.MandateSettingsRow.LastImportDate, "dd.MM.yyyy")
            End If

            ' This counts the rows now held in the session DataSet of the mandate's bookkeeping
            ' system, not a stored figure.
            txtImportedOPCount.Text = If(_Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1, _Session.DataSet.tabAddisonOP.Rows.Count, _Session.DataSet.tabDatevOP.Rows.Count).ToString

            ' Debtor figures apply only with debtor export. Otherwise the count is blanked and its
            ' label hidden.
            If _Session.MandateSettings.MandateSettingsRow.UseDebtorExport = True Then
                lblImportedDebtorCount.Visible = True
                ' Bookkeeping system ID 1 counts the first debtor table; any other ID counts the
                ' second. The same rule picks the open-item table above.
                txtImportedDebtorCount.Text = If(_Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1, _Session.DataSet.tabAddisonDebtors.Rows.Count, _Session.DataSet.tabDatevDebtors.Rows.Count).ToString
            Else
                txtImportedDebtorCount.Text = ""
                lblImportedDebtorCount.Visible = False
            End If

            txtImportStatus.Text = _Session.MandateSettings.MandateSettingsRow.LastImportStatus

            ' Hiding the group leaves its text boxes as they were last filled.
            If _Session.MandateSettings.MandateSettingsRow.UseDebtorExport = False Then
                GroupBoxDebtorInfo.Visible = False
            Else
                GroupBoxDebtorInfo.Visible = True
                txtLastExportDebtorDate.Text = "---"
                If _Session.MandateSettings.MandateSettingsRow.LastExportDebtorDate <> NeverImported And _Session.MandateSettings.MandateSettingsRow.LastExportDebtorDate <> ErrCompare Then
                    txtLastExportDebtorDate.Text = Format(_Session.MandateSettings.MandateSettingsRow.LastExportDebtorDate, "dd.MM.yyyy")
                End If
                txtLastExportDebtorFileName.Text = _Session.MandateSettings.MandateSettingsRow.LastExportDebtorFileName
                txtLastExportDebtorStatus.Text = _Session.MandateSettings.MandateSettingsRow.LastExportDebtorStatus

            End If

            txtLastExportOPDate.Text = "---"
            If _Session.MandateSettings.MandateSettingsRow.LastExportOPDate <> NeverImported And _Session.MandateSettings.MandateSettingsRow.LastExportOPDate <> ErrCompare Then
                txtLastExportOPDate.Text = Format(_Session.MandateSettings.MandateSettingsRow.LastExportOPDate, "dd.MM.yyyy")
            End If
            txtLastExportOpFileName.Text = _Session.MandateSettings.MandateSettingsRow.LastExportOPFileName

            txtLastExportOPStatus.Text = _Session.MandateSettings.MandateSettingsRow.LastExportOPStatus

            txtLastOPExportBalanceDate.Text = "---"
            If _Session.MandateSettings.MandateSettingsRow.LastOPExportBalanceDate <> NeverImported And _Session.MandateSettings.MandateSettingsRow.LastOPExportBalanceDate <> ErrCompare Then
                txtLastOPExportBalanceDate.Text = Format(_Session.MandateSettings.MandateSettingsRow.LastOPExportBalanceDate, "dd.MM.yyyy")
            End If
            txtLastOPExportBalanceFileName.Text = Format(_Session.MandateSettings.MandateSettingsRow.LastOPExportBalanceFileName, "")

            txtLastOPExportBalanceStatus.Text = Format(_Session.MandateSettings.MandateSettingsRow.LastOPExportBalanceStatus, "")

            ' Cooperative hides the balance group and moves the debtor group up into the freed
            ' slot at 324.
            If _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = clsSELVEVELBase.SELVEVELFactoringyTypeID.Cooperative Then
                GroupBoxOPExportBalance.Visible = False
                GroupBoxDebtorInfo.Top = 324
            End If
            ' Comfort shows the balance group at 324 and pushes the debtor group down to 475.
            ' Other factoring types leave the positions from the last refresh in place, since
            ' these settings are never reset.
            If _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = clsSELVEVELBase.SELVEVELFactoringyTypeID.Comfort Then
                GroupBoxOPExportBalance.Visible = True
                GroupBoxOPExportBalance.Top = 324
                GroupBoxDebtorInfo.Top = 475
            End If

        End If

    End Sub

End Class
