''' <summary>
''' Holds one session's Addison helper objects and hands them out lazily: each property creates its
''' helper on first access, passing this object as the helper's parent, and returns that same
''' instance afterwards. Helpers reach the session's dataset through Parent. Once disposed, the
''' getters create nothing new, and Dispose(True) has already cleared every field, so each property
''' then returns Nothing. Dispose only drops these references. It marks the object disposed even
''' when called with disposing False, so helpers must be fetched before disposal.
''' </summary>
Friend Class clsAddison
  Implements IDisposable

  Private _Session As clsSELVEVELSession = Nothing
  Private _AddisonReader As clsAddisonReader = Nothing
  Private _AddisonTransformer As clsAddisonTransformer = Nothing
  Private _AddisonOPs As clsAddisonOPs = Nothing
  Private _AddisonDebtors As clsAddisonDebtors = Nothing
  Private _AddisonDebtorsNotSellable As clsAddisonDebtorsNotSellable = Nothing
  Private _AddisonOpsNotSellable As clsAddisonOPsNotSellable = Nothing
  Private _AddisonSettings As clsAddisonSettings = Nothing
  Private _DisposedValue As Boolean = False

  Friend Sub New(Session As clsSELVEVELSession)
    _Session = Session
  End Sub

  Friend ReadOnly Property Parent() As clsSELVEVELSession
    Get
      Return _Session
    End Get
  End Property

  Friend ReadOnly Property AddisonReader() As clsAddisonReader
    Get
      If Not _DisposedValue Then
        If _AddisonReader Is Nothing Then
          _AddisonReader = New clsAddisonReader(Me)
        End If
      End If
      Return _AddisonReader
    End Get
  End Property

  Friend ReadOnly Property AddisonTransformer() As clsAddisonTransformer
    Get
      If Not _DisposedValue Then
        If _AddisonTransformer Is Nothing Then
          _AddisonTransformer = New clsAddisonTransformer(Me)
        End If
      End If
      Return _AddisonTransformer
    End Get
  End Property

  Friend ReadOnly Property AddisonOPs() As clsAddisonOPs
    Get
      If Not _DisposedValue Then
        If _AddisonOPs Is Nothing Then
          _AddisonOPs = New clsAddisonOPs(Me)
        End If
      End If
      Return _AddisonOPs
    End Get
  End Property

  Friend ReadOnly Property AddisonDebtors() As clsAddisonDebtors
    Get
      If Not _DisposedValue Then
        If _AddisonDebtors Is Nothing Then
          _AddisonDebtors = New clsAddisonDebtors(Me)
        End If
      End If
      Return _AddisonDebtors
    End Get
  End Property

  Friend ReadOnly Property AddisonDebtorsNotSellable() As clsAddisonDebtorsNotSellable
    Get
      If Not _DisposedValue Then
        If _AddisonDebtorsNotSellable Is Nothing Then
          _AddisonDebtorsNotSellable = New clsAddisonDebtorsNotSellable(Me)
        End If
      End If
      Return _AddisonDebtorsNotSellable
    End Get
  End Property

  Friend ReadOnly Property AddisonOPsNotSellable() As clsAddisonOPsNotSellable
    Get
      If Not _DisposedValue Then
        If _AddisonOpsNotSellable Is Nothing Then
          _AddisonOpsNotSellable = New clsAddisonOPsNotSellable(Me)
        End If
      End If
      Return _AddisonOpsNotSellable
    End Get
  End Property

  Friend ReadOnly Property AddisonSettings() As clsAddisonSettings
    Get
      If Not _DisposedValue Then
        If _AddisonSettings Is Nothing Then
          _AddisonSettings = New clsAddisonSettings(Me)
        End If
      End If
      Return _AddisonSettings
    End Get
  End Property

#Region "IDisposable Support"

  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not _DisposedValue Then
      If disposing Then
        If _AddisonReader IsNot Nothing Then _AddisonReader = Nothing
        If _AddisonTransformer IsNot Nothing Then _AddisonTransformer = Nothing
        If _AddisonOPs IsNot Nothing Then _AddisonOPs = Nothing
        If _AddisonDebtors IsNot Nothing Then _AddisonDebtors = Nothing
        If _AddisonDebtorsNotSellable IsNot Nothing Then _AddisonDebtorsNotSellable = Nothing
        If _AddisonOpsNotSellable IsNot Nothing Then _AddisonOpsNotSellable = Nothing
        If _AddisonSettings IsNot Nothing Then _AddisonSettings = Nothing
      End If
    End If
    _DisposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

End Class
