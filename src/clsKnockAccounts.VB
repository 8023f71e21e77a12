Option Explicit On
Option Strict On

Imports System.Data

Imports dekodiUniversal
Imports dekodiUniversal.Validators

Friend Class clsKnockAccounts


    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing

    Private _AccountValidator As IntegerValidator = Nothing

    Friend Sub New(ByVal Session As clsSELVEVELSession)
        _Session = Session
        _Messenger = _Session.Parent.Messenger

        _AccountValidator = New dekodiUniversal.Validators.IntegerValidator("KnockAccountNo")
        With _AccountValidator
            .BasicType = GetType(Integer)
            .LowerBound = 1
            .UpperBound = 999999999
            .ZeroAllowed = False
            .EmptyAllowed = False
            .GeneralMessage = 46
        End With
    End Sub

    Friend ReadOnly Property Parent() As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    Friend ReadOnly Property KnockAccountsView() As System.Data.DataView
        Get
            Return New System.Data.DataView(_Session.DataSet.tabKnockAccounts,
                                            "", "KnockAccountNo", DataViewRowState.CurrentRows)
        End Get
    End Property

    Friend Overloads Function Validate(ByVal Control As Object, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.LogicObject = Me
        Res.InvalidFieldName = ""


        Dim ControlType As Boolean = False
        Dim ControlValue As String = ""
        Dim fValidate As Boolean = True
        Dim CurrentCell As DataGridViewCell = Nothing
        Dim FieldName As String = ""
        Dim CurrentKnockAccRow As dtsSELVEVELSession.tabKnockAccountsRow = Nothing

        If Control Is Nothing Then Throw New ArgumentException("Control wurde nicht angegeben!")

        If ControlType = False AndAlso TypeOf Control Is DataGridViewCell Then
            CurrentCell = CType(Control, DataGridViewCell)
            ControlType = True

            If CurrentCell.OwningRow.IsNewRow Then
                fValidate = False
            Else
                ControlValue = CurrentCell.EditedFormattedValue.ToString
            End If
        End If


        If ControlType = False Then
            Throw New ArgumentException("Control wird nicht unterstützt!")
        End If

        If fValidate Then
            Dim r As DataGridViewRow = CType(Control, DataGridViewCell).OwningRow
            If r Is Nothing OrElse r.DataBoundItem Is Nothing Then fValidate = False

            If fValidate Then
                If TypeOf r.DataBoundItem Is DataRowView Then
                    CurrentKnockAccRow = DirectCast(DirectCast(r.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabKnockAccountsRow)
                End If
                If TypeOf r.DataBoundItem Is DataRow Then
                    CurrentKnockAccRow = DirectCast(r.DataBoundItem, dtsSELVEVELSession.tabKnockAccountsRow)
                End If

                If CurrentKnockAccRow.RowState = DataRowState.Deleted Or CurrentKnockAccRow.RowState = DataRowState.Detached Then
                    fValidate = False
                End If
            End If
        End If

        If fValidate Then
            FieldName = clsUniversal.GetControlDataProperty(Control)
            If FieldName = "" Then Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")

            Res = Validate(CurrentKnockAccRow, FieldName, ControlValue)

            If Not CurrentCell Is Nothing Then
                CurrentKnockAccRow.SetColumnError(FieldName, "")
                CurrentKnockAccRow.RowError = ""

                If Res.MessageID >= 0 Then
                    If fShowMsg Then _Messenger.Message(Res.MessageID).Show(Res.MsgParams)
                    If Not fShowMsg Then
                        CurrentKnockAccRow.SetColumnError(FieldName, _Messenger.Message(Res.MessageID).Text(Res.MsgParams))
                        CurrentKnockAccRow.RowError = _Messenger.Message(759).Text
                    End If
                End If

                CurrentCell.DataGridView.UpdateCellValue(CurrentCell.ColumnIndex, CurrentCell.RowIndex)
            End If
        End If

        Return Res
    End Function

    Friend Overloads Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.InvalidFieldName = ""
        Res.LogicObject = Me

        For Each drv As DataRowView In Me.KnockAccountsView
            Dim dr As dtsSELVEVELSession.tabKnockAccountsRow = CType(drv.Row, dtsSELVEVELSession.tabKnockAccountsRow)
            If Validate(dr).MessageID <> -1 Then Res.MessageID = 759
        Next

        Return Res
    End Function

    Private Overloads Function Validate(ByVal dr As dtsSELVEVELSession.tabKnockAccountsRow) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.InvalidFieldName = ""
        Res.LogicObject = Me

        Dim fRowError As Boolean = False
        Dim sValue As String
        Dim ColName As String

        Dim DoValidate As Boolean = True

        If dr Is Nothing Then DoValidate = False

        If DoValidate Then
            If (dr.RowState = DataRowState.Detached) Or (dr.RowState = DataRowState.Deleted) Then DoValidate = True
        End If

        If DoValidate Then

            dr.ClearErrors()

            For Each c As DataColumn In dr.Table.Columns

                ColName = c.ColumnName
                sValue = dr(c.ColumnName).ToString()

                'Execute Each Validation
                Dim vRes As clsSELVEVELBase.ValidateResult = Validate(dr, ColName, sValue)
                If vRes.MessageID >= 0 Then
                    fRowError = True
                    dr.SetColumnError(ColName, _Messenger.Message(vRes.MessageID).Text(vRes.MsgParams))
                End If
            Next

            If fRowError Then
                dr.RowError = _Messenger.Message(759).Text
                Res.MessageID = 759
            End If
        End If

        Return Res
    End Function

    Private Overloads Function Validate(ByVal drCurrAcc As dtsSELVEVELSession.tabKnockAccountsRow, ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult
        Dim MsgID As Integer = -1
        Dim MsgParams As String() = New String() {}

        Select Case FieldName
            Case "ID", "Description"
                '-- Nicht notwendig

            Case "KnockAccountNo"
                If _AccountValidator.Validate(Value) = False Then
                    MsgID = CInt(_AccountValidator.InValidateMessage)
                    ReDim MsgParams(2)
                    MsgParams(0) = _AccountValidator.LowerBound.ToString
                    MsgParams(1) = _AccountValidator.UpperBound.ToString
                End If

                If MsgID = -1 Then
                    Using v As New DataView(_Session.DataSet.tabKnockAccounts, "KnockAccountNo=" & Value.Trim & "And ID <> " & drCurrAcc.ID.ToString, "", DataViewRowState.CurrentRows)
                        If Not v Is Nothing AndAlso v.Count > 0 Then
                            MsgID = 760
                            ReDim MsgParams(1)
                            MsgParams(0) = Value
                        End If
                    End Using
                End If

            Case Else
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")
        End Select


        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = MsgID
        Res.MsgParams = MsgParams
        Res.InvalidFieldName = FieldName
        Res.LogicObject = Me

        Return Res
    End Function
End Class
