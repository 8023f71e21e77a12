' A borderless form, hosted as a child control that fills its container, shows the debtor view of
' a clsDatevDebtors object in a read-only grid. The constructor only stores the logic object. The
' grid is bound and its columns are set up the first time the form is shown or made visible. The
' fields _CurrentDataView, _HasShown and _GridInitialized keep that setup from running again on
' later visibility changes, unless the held view is missing or has no rows. LogicObject returns
' the same object that was passed in.
Option Explicit On
Option Infer Off
Option Strict On

Friend Class frmDatevDebtors

#Region " Class Variables "

    ''' <summary>
    ''' Set in the constructor; its DatevDebtorsView is the data the grid shows.
    ''' </summary>
    Private _DatevDebtors As clsDatevDebtors = Nothing

#End Region


#Region " Class Methods "

    Friend Sub New(DatevDebtors As clsDatevDebtors)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TopLevel = False
        ' With TopLevel off, the form can sit in another control's Controls collection. Fill then
        ' sizes it to that container.
        Dock = DockStyle.Fill
        FormBorderStyle = Windows.Forms.FormBorderStyle.None

        _DatevDebtors = DatevDebtors
    End Sub

    Private Sub SetDataBindings()
        ' Fetches the view again when none is held or the held one has no rows, and clears the
        ' flag so the columns are rebuilt. For example, a view with Count 0 is replaced and
        ' reformatted each time the form is shown, while a view with rows is kept and the grid
        ' left untouched.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _DatevDebtors.DatevDebtorsView
            _GridInitialized = False
        End If

        If Not _GridInitialized Then
            With DataGridview1
                ' Unbinds first, because a DataGridView refuses Rows.Clear while a DataSource is
                ' set. Rebinding below then generates the columns again.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView

                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False

                ' Columns are looked up by name, so the view must expose each of these names. The
                ' indexer returns Nothing for an unknown name.
                DataGridview1.Columns("ID").Visible = False

                ' Each shown column gets a German header, a centred header cell and read-only
                ' cells. Account number, customer number, payment days and credit limit are
                ' right-aligned; text columns are left-aligned.
                With DataGridview1.Columns("KtoNr")
                    .HeaderText = "Debitor" & vbNewLine & "Konto-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("Kurzbezeichnung")
                    .HeaderText = "Kurzbezeichnung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("Name")
                    .HeaderText = "Name"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("Strasse")
                    .HeaderText = "Strasse"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("PLZ")
                    .HeaderText = "PLZ"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("Ort")
                    .HeaderText = "Ort"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("KundenNr")
                    .HeaderText = "Kunden-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("EGLand")
                    .HeaderText = "EG-Land"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("EGUStID")
                    .HeaderText = "EG-USt.-ID"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("NationalKZ")
                    .HeaderText = "Länderkennzeichen"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("AnsprechpKunde")
                    .HeaderText = "Ansprechpartner" & vbNewLine & "Kunde"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("DebFaelligTage")
                    ' vbNewLine splits this header over three lines.
                    .HeaderText = "Zahlungsziel" & vbNewLine & "netto" & vbNewLine & "Tage"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With
                With DataGridview1.Columns("Kreditlimit")
                    .HeaderText = "Kreditlimit"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With

                ' Runs after all headers are set, so the multi-line headers are measured too.
                DataGridview1.AutoResizeColumns()

                ' Later calls skip this block until the check above resets the flag.
                _GridInitialized = True
            End With
        End If
    End Sub

    Private Sub frmDatevDebtors_Shown_Or_VisibleChanged(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged

        ' This local hides the form's Visible property, which is why Me.Visible is used below.
        Dim Visible As Boolean = False

        ' The first Shown or VisibleChanged event counts as visible whatever the property says.
        ' After that, Me.Visible decides, so hiding the form never triggers a rebind.
        If Not _HasShown Then
            _HasShown = True
            Visible = True
        Else
            Visible = Me.Visible
        End If

        If Visible Then
            SetDataBindings()
        End If
    End Sub

    ''' <summary>
    ''' Gives the host access to the logic object behind this view.
    ''' </summary>
    Friend ReadOnly Property LogicObject As clsDatevDebtors
        Get
            Return _DatevDebtors
        End Get
    End Property

#End Region


#Region " Private Fields "

    ''' <summary>
    ''' Remains Nothing until the form is first displayed.
    ''' </summary>
    Private _CurrentDataView As DataView = Nothing
    Private _HasShown As Boolean = False
    Private _GridInitialized As Boolean = False

#End Region
End Class
