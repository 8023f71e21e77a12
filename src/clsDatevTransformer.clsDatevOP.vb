' Holds one open item assembled from one or more tabDatevOPRow rows that share debtor number and
' document number, together with the values the validation fills in before the item is written
' out. GetDatevOPs creates it with debtor, document number, date and currency, appends rows
' through OPRows and calls SortOPRows. SetDatevOpSellableStatus then sets IsValid, Sum,
' BookingKey, BookingSign, obligo, reserve and self-billing fields. TransformOPs reads these to
' build the output row. BookingKey and BookingSign reject values outside their allowed sets, and
' CurrencyCode demands a single entered currency across the rows.
Partial Class clsDatevTransformer

    Friend Class clsDatevOP
        ' A Datev-OP can have one or more OP-Rows ('s of the stored Datev-Data)
        ' The Sum is the sum of the Datev-OP's OP-Row's amounts.
        ' BookingKey and BookingSign is the type of booking done in this storey

        Friend Sub New(ByVal DebitorNo As Integer, _
                       ByVal DocNo As String, _
                       ByVal DocDate As Date, _
                       ByVal WKZ As String)
            ' IsValid starts False. SetDatevOpSellableStatus sets it True before its checks, so an
            ' item that was never checked is not written by TransformOPs.
            _DebitorNo = DebitorNo
            _DocDate = DocDate
            _DocNo = DocNo
            _WKZ = WKZ
            _IsValid = False
            _Sum = 0
            _DatevOPRows = New List(Of dtsSELVEVELSession.tabDatevOPRow)
            ' SelfBillingDate starts as the default Date and SelfBillingNo as empty. TransformOPs
            ' writes ReferenzInfo only for a non-empty number, and appends the date only when it
            ' differs from the default.
            Me.SelfBillingDate = Nothing
            Me.SelfBillingNo = ""
            Me.ReserveField = ""
        End Sub

        Private _DebitorNo As Integer
        Private _DocDate As Date
        Private _DocNo As String
        Private _WKZ As String
        Private _Sum As Decimal
        Private _IsValid As Boolean
        Private _DatevOPRows As List(Of dtsSELVEVELSession.tabDatevOPRow) = Nothing
        ''' <summary>
        ''' The initial key 0 is not one its setter accepts. SetDatevOpSellableStatus assigns a key
        ''' only after every check has passed.
        ''' </summary>
        Private _BookingKey As Integer = 0
        Private _Sign As String = "+"
        Private _DueToDate As Date
        Private _SELVEVELObligoNr As Integer = 0
        Private _Currency As String = ""
        Private _SelfBillingNo As String
        Private _SelfBillingDate As Date
        Private _ReserveField As String

        Friend Property IsValid() As Boolean
            Get
                Return _IsValid
            End Get
            Set(ByVal Value As Boolean)
                _IsValid = Value
            End Set
        End Property
        Friend ReadOnly Property DebitorNo() As Integer
            Get
                Return _DebitorNo
            End Get
        End Property
        Friend ReadOnly Property DocDate() As Date
            Get
                Return _DocDate
            End Get
        End Property
        Friend Property DocNo() As String
            Get
                Return _DocNo
            End Get
            Set(ByVal Value As String)
                _DocNo = Value
            End Set
        End Property
        Friend Property WKZ() As String
            Get
                Return _WKZ
            End Get
            Set(ByVal Value As String)
                _WKZ = Value
            End Set
        End Property
        Friend Property DueToDate() As Date
            Get
                Return _DueToDate
            End Get
            Set(ByVal Value As Date)
                _DueToDate = Value
            End Set
        End Property
        Friend Property SELVEVELObligoNr() As Integer
            Get
                Return _SELVEVELObligoNr
            End Get
            Set(ByVal Value As Integer)
                _SELVEVELObligoNr = Value
            End Set
        End Property
        Friend Property Sum() As Decimal
            Get
                Return _Sum
            End Get
            Set(ByVal Value As Decimal)
                _Sum = Value
            End Set
        End Property
        ''' <summary>
        ''' Only 60, 65, 10 and 20 are accepted. Any other value throws ArgumentException and leaves
        ''' the stored key unchanged.
        ''' </summary>
        Friend Property BookingKey() As Integer
            Get
                Return _BookingKey
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case 60, 65 'Multiple Ausbuchungen
                        ' Erlöse
                    Case 10, 20 'Zahlungseingang/Ausgang
                    Case Else
                        Throw New ArgumentException("Ungültiger Buchungsschlüssel" & value.ToString)
                End Select
                _BookingKey = value
            End Set
        End Property
        ''' <summary>
        ''' Accepts only "+" or "-". Anything else, including an empty string, throws
        ''' ApplicationException and keeps the current sign.
        ''' </summary>
        Friend Property BookingSign() As String
            Get
                Return _Sign
            End Get
            Set(ByVal value As String)
                Select Case value
                    Case "+", "-"
                    Case Else
                        Throw New ApplicationException("Ungültiges Vorzeichen.")
                End Select
                _Sign = value
            End Set
        End Property
        ''' <summary>
        ''' Scans all rows on each call. The first row's EingegWaehr is cached in _Currency, and
        ''' each later row must match it, otherwise an exception names that row's RGNr. With no rows
        ''' the result is an empty string. The cache persists between calls.
        ''' </summary>
        Friend ReadOnly Property CurrencyCode() As String
            Get
                For Each CurrentOPRow As dtsSELVEVELSession.tabDatevOPRow In _DatevOPRows
                    If _Currency = "" Then
                        _Currency = CurrentOPRow.EingegWaehr
                    Else
                        If _Currency <> CurrentOPRow.EingegWaehr Then
                            Throw New ApplicationException("OP " & CurrentOPRow.RGNr & " hat mehrere Währungen!")
                        End If
                    End If
                Next
                Return _Currency
            End Get
        End Property
        Friend Property SelfBillingNo() As String
            Get
                Return _SelfBillingNo
            End Get
            Set(ByVal Value As String)
                _SelfBillingNo = Value
            End Set
        End Property
        Friend Property SelfBillingDate() As Date
            Get
                Return _SelfBillingDate
            End Get
            Set(ByVal Value As Date)
                _SelfBillingDate = Value
            End Set
        End Property
        Friend Property ReserveField() As String
            Get
                Return _ReserveField
            End Get
            Set(ByVal Value As String)
                _ReserveField = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns the internal list itself. GetDatevOPs appends rows through it and SortOPRows
        ''' reorders it in place.
        ''' </summary>
        Friend ReadOnly Property OPRows() As List(Of dtsSELVEVELSession.tabDatevOPRow)
            Get
                Return _DatevOPRows
            End Get
        End Property
        ''' <summary>
        ''' Sorts ascending by RgDate, then VorlaufYear, VorlaufMonth, VorlaufRunningNo and BSNr.
        ''' List.Sort is not stable, so rows equal in all five keys may swap places.
        ''' </summary>
        Friend Sub SortOPRows()
            _DatevOPRows.Sort(New DatevOPComparer)
        End Sub
    End Class

End Class
