''' <summary>
''' Acts as a lazy-loading hub tied to one clsSELVEVELSession, handing out five helper objects that
''' are each built on first access with this instance as their owner. It also builds the export
''' folder path from the session's mandate settings. Once disposed, the getters stop creating
''' helpers, and the cached references are dropped.
''' </summary>
Friend Class clsSELVEVEL
    Implements IDisposable

    ''' <summary>
    ''' The Koop and Komf groups share the values 60 and 65, so a bare number cannot tell which
    ''' group it came from.
    ''' </summary>
    Friend Const Koop_BookingKey_60 As Integer = 60
    Friend Const Koop_BookingKey_65 As Integer = 65
    Friend Const Koop_BookingKey_10 As Integer = 10
    Friend Const Koop_BookingKey_20 As Integer = 20
    Friend Const Komf_BookingKey_60 As Integer = 60
    Friend Const Komf_BookingKey_65 As Integer = 65

    ''' <summary>
    ''' GetExportPath dereferences this field, so a session passed as Nothing makes that call throw.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    Private _SELVEVELObligos As clsSELVEVELObligos = Nothing
    Private _SELVEVELDebtors As clsSELVEVELDebtors = Nothing
    Private _DFBOPs As clsDFBOPs = Nothing
    Private _DFBOPExportBalanceHeaders As clsDFBOPExportBalanceHeaders = Nothing
    Private _SELVEVELOpsSended As clsDFBOPsSended = Nothing

    Private _DisposedValue As Boolean

    Friend Sub New(ByVal Session As clsSELVEVELSession)
        _Session = Session
    End Sub

    Friend ReadOnly Property Parent As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    Friend ReadOnly Property SELVEVELObligos() As clsSELVEVELObligos
        Get
            ' After disposal no new helper is created and the getter returns whatever the field
            ' holds, which is Nothing after Dispose(True); each getter below follows the same
            ' pattern.
            If Not _DisposedValue Then
                If _SELVEVELObligos Is Nothing Then
                    _SELVEVELObligos = New clsSELVEVELObligos(Me)
                End If
            End If
            Return _SELVEVELObligos
        End Get
    End Property

    Friend ReadOnly Property SELVEVELDebtors() As clsSELVEVELDebtors
        Get
            If Not _DisposedValue Then
                If _SELVEVELDebtors Is Nothing Then
                    _SELVEVELDebtors = New clsSELVEVELDebtors(Me)
                End If
            End If
            Return _SELVEVELDebtors
        End Get
    End Property

    Friend ReadOnly Property DFBOPs() As clsDFBOPs
        Get
            If Not _DisposedValue Then
                If _DFBOPs Is Nothing Then
                    _DFBOPs = New clsDFBOPs(Me)
                End If
            End If
            Return _DFBOPs
        End Get
    End Property

    Friend ReadOnly Property DFBOPExportBalanceHeaders() As clsDFBOPExportBalanceHeaders
        Get
            If Not _DisposedValue Then
                If _DFBOPExportBalanceHeaders Is Nothing Then
                    _DFBOPExportBalanceHeaders = New clsDFBOPExportBalanceHeaders(Me)
                End If
            End If
            Return _DFBOPExportBalanceHeaders
        End Get
    End Property

    Friend ReadOnly Property DFBOPsSended() As clsDFBOPsSended
        Get
            If Not _DisposedValue Then
                ' This backing field's name differs from the property's, so keep it in step with
                ' the matching Dispose branch.
                If _SELVEVELOpsSended Is Nothing Then
                    _SELVEVELOpsSended = New clsDFBOPsSended(Me)
                End If
            End If
            Return _SELVEVELOpsSended
        End Get
    End Property

    Protected Friend Function GetExportPath() As String
        Dim strFilename As String = ""
        strFilename = _Session.MandateSettings.MandateSettingsRow.SELVEVELExportFolder
        ' Only one trailing separator is removed, so "C:\Export\" becomes "C:\Export" but
        ' "C:\Export\\" becomes "C:\Export\"; an empty setting is returned as an empty string.
        If strFilename.EndsWith("\") Or strFilename.EndsWith("/") Then
            strFilename = strFilename.Substring(0, strFilename.Length - 1)
        End If
        Return strFilename
    End Function

    ''' <summary>
    ''' Cleanup only drops the cached references and does not call Dispose on the helpers.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._DisposedValue Then
            If disposing Then
                If _SELVEVELObligos IsNot Nothing Then
                    _SELVEVELObligos = Nothing
                End If
                If _SELVEVELDebtors IsNot Nothing Then
                    _SELVEVELDebtors = Nothing
                End If
                If _DFBOPs IsNot Nothing Then
                    _DFBOPs = Nothing
                End If
                If _DFBOPExportBalanceHeaders IsNot Nothing Then
                    _DFBOPExportBalanceHeaders = Nothing
                End If
                If _SELVEVELOpsSended IsNot Nothing Then
                    _SELVEVELOpsSended = Nothing
                End If
            End If
        End If
        ' This flag is set even when disposing is False, so any call marks the instance disposed
        ' and the getters stop creating helpers.
        Me._DisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

End Class
