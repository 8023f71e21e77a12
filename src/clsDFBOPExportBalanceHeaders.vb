' Wraps the session data set's tabOPExportBalanceHeaders table for its owning clsSELVEVEL. Each
' read of the view property builds a fresh DataView over the table's current rows, unfiltered and
' unsorted.
Option Explicit On
Option Strict On

Friend Class clsDFBOPExportBalanceHeaders
    Private _SELVEVEL As clsSELVEVEL = Nothing

    Friend Sub New(ByVal SELVEVEL As clsSELVEVEL)
        _SELVEVEL = SELVEVEL
    End Sub

    Friend ReadOnly Property Parent() As clsSELVEVEL
        Get
            Return _SELVEVEL
        End Get
    End Property

    Friend ReadOnly Property DFBOPExportBalanceHeadersView() As DataView
        Get
            Return New DataView(_SELVEVEL.Parent.DataSet.tabOPExportBalanceHeaders, "", "", DataViewRowState.CurrentRows)
        End Get
    End Property

End Class
