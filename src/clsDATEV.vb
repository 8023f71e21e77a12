Imports dekodiUniversal

''' <summary>
''' Creates the export and import helpers on first access, passing itself as their parent. Once
''' disposed, no getter creates a new helper.
''' </summary>
Friend Class clsDatev
    Implements IDisposable

    ''' <summary>
    ''' The session given to the constructor. Parent returns it unchanged, and Dispose neither
    ''' clears nor disposes it.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    ''' <summary>
    ''' Each helper field starts as Nothing and is set at most once, by its own getter, while the
    ''' object is not disposed. Later reads return that same instance. Dispose(True) sets every one
    ''' of these fields back to Nothing.
    ''' </summary>
    Private _DatevWriter As clsDatevWriter = Nothing
    Private _DatevReader As clsDatevReader = Nothing
    Private _DatevTransformer As clsDatevTransformer = Nothing
    Private _DatevDebtors As clsDatevDebtors = Nothing
    Private _DatevOps As clsDatevOps = Nothing
    Private _DatevOPsNotSellable As clsDatevOPsNotSellable = Nothing
    Private _DatevDebtorsNotSellable As clsDatevDebtorsNotSellable = Nothing
    Private _DatevSettings As clsDatevSettings = Nothing

    ''' <summary>
    ''' Built on the first read of DatevFieldOperators and cached from then on. Unlike most helpers,
    ''' Dispose calls Dispose on this view rather than only releasing it.
    ''' </summary>
    Private _DatevAdditionalFieldOperators As DataView = Nothing
    ''' <summary>
    ''' Read by every getter and by Dispose(Boolean). Nothing sets it back to False, so once set it
    ''' stays True for the life of the object.
    ''' </summary>
    Private _DisposedValue As Boolean = False


    ''' <summary>
    ''' No helper is built here, so nothing outside the session reference exists until a property is
    ''' first read.
    ''' </summary>
    Friend Sub New(Session As clsSELVEVELSession)
        _Session = Session
    End Sub

    Friend ReadOnly Property Parent As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    Friend ReadOnly Property DatevDebtors As clsDatevDebtors
        Get
            ' After Dispose this getter returns whatever the field still holds instead of
            ' building a new helper.
            If _DisposedValue = False Then
                If _DatevDebtors Is Nothing Then
                    _DatevDebtors = New clsDatevDebtors(Me)
                End If
            End If
            Return _DatevDebtors
        End Get
    End Property

    Friend ReadOnly Property DatevOps As clsDatevOps
        Get
            ' Two reads of DatevOps before Dispose return one shared object. After Dispose() the
            ' field is Nothing and the getter skips creation, so a read returns Nothing.
            If _DisposedValue = False Then
                If _DatevOps Is Nothing Then
                    _DatevOps = New clsDatevOps(Me)
                End If
            End If
            Return _DatevOps
        End Get
    End Property


    Friend ReadOnly Property DatevDebtorsNotSellable As clsDatevDebtorsNotSellable
        Get
            If _DisposedValue = False Then
                If _DatevDebtorsNotSellable Is Nothing Then
                    _DatevDebtorsNotSellable = New clsDatevDebtorsNotSellable(Me)
                End If
            End If
            Return _DatevDebtorsNotSellable
        End Get
    End Property
    Friend ReadOnly Property DatevOpsNotSellable As clsDatevOPsNotSellable
        Get
            If _DisposedValue = False Then
                If _DatevOPsNotSellable Is Nothing Then
                    _DatevOPsNotSellable = New clsDatevOPsNotSellable(Me)
                End If
            End If
            Return _DatevOPsNotSellable
        End Get
    End Property


    Friend ReadOnly Property DatevReader As clsDatevReader
        Get
            If _DisposedValue = False Then
                If _DatevReader Is Nothing Then
                    _DatevReader = New clsDatevReader(Me)
                End If
            End If
            Return _DatevReader
        End Get
    End Property

    Friend ReadOnly Property DatevWriter As clsDatevWriter
        Get
            If _DisposedValue = False Then
                If _DatevWriter Is Nothing Then
                    _DatevWriter = New clsDatevWriter(Me)
                End If
            End If
            Return _DatevWriter
        End Get
    End Property
    Friend ReadOnly Property DatevTransformer As clsDatevTransformer
        Get
            If _DisposedValue = False Then
                If _DatevTransformer Is Nothing Then
                    _DatevTransformer = New clsDatevTransformer(Me)
                End If
            End If
            Return _DatevTransformer
        End Get
    End Property


    Friend ReadOnly Property DatevSettings As clsDatevSettings
        Get
            If _DisposedValue = False Then
                If _DatevSettings Is Nothing Then
                    _DatevSettings = New clsDatevSettings(Me)
                End If
            End If
            Return _DatevSettings
        End Get
    End Property

    Friend ReadOnly Property DatevFieldOperators As DataView
        Get
            If _DisposedValue = False Then
                ' The view has an empty row filter, is sorted by ID and shows only current rows.
                ' It therefore lists every current row of tabOperatorInfos in ID order, and later
                ' changes to that table show through it.
                If _DatevAdditionalFieldOperators Is Nothing Then

                    ' This reaches the data set through the debtors helper's parents; reading
                    ' DatevDebtors here creates that helper if it does not exist yet.
                    _DatevAdditionalFieldOperators = New DataView(DatevDebtors.Parent.Parent.Parent.DataSet.tabOperatorInfos, "", "ID", DataViewRowState.CurrentRows)

                End If
            End If

            ' After any call to Dispose this is Nothing, because both branches of Dispose clear
            ' the field and the getter no longer rebuilds it.
            Return _DatevAdditionalFieldOperators
        End Get
    End Property

    ''' <summary>
    ''' A second call does nothing because the flag is checked first. Only the debtors helper is
    ''' disposed; the other helper references are just released.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._DisposedValue Then
            ' With disposing False the helper fields keep their references. Because the flag is
            ' still set, getters then return those existing helpers unchanged instead of Nothing.
            If disposing Then
                If _DatevReader IsNot Nothing Then
                    _DatevReader = Nothing
                End If
                If _DatevTransformer IsNot Nothing Then
                    _DatevTransformer = Nothing
                End If
                If _DatevDebtors IsNot Nothing Then
                    ' Must run before the field is cleared. With the two lines swapped, Dispose
                    ' would be called on Nothing and throw a NullReferenceException.
                    _DatevDebtors.Dispose()
                    _DatevDebtors = Nothing
                End If

                If _DatevDebtorsNotSellable IsNot Nothing Then
                    _DatevDebtorsNotSellable = Nothing
                End If
                If _DatevOPsNotSellable IsNot Nothing Then
                    _DatevOPsNotSellable = Nothing
                End If

                If _DatevWriter IsNot Nothing Then
                    _DatevWriter = Nothing
                End If

                If _DatevSettings IsNot Nothing Then
                    _DatevSettings = Nothing
                End If

            End If

            ' The operator view is disposed whether or not disposing is True.
            If _DatevAdditionalFieldOperators IsNot Nothing Then
                ' Runs in both modes, so the view is always disposed and released on the first
                ' Dispose call, whatever value disposing has.
                _DatevAdditionalFieldOperators.Dispose()
                _DatevAdditionalFieldOperators = Nothing
            End If
        End If

        ' The flag is set on every call, so getters stop creating helpers from here on.
        Me._DisposedValue = True
    End Sub

    ''' <summary>
    ''' Dispose(True) clears every helper field and disposes the cached view. GC.SuppressFinalize
    ''' then tells the runtime not to call a finalizer for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
