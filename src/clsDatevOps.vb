''' <summary>
''' Exposes the session table tabDatevOP through DataViews over current rows, built with the
''' caller's filter and sort.
''' </summary>
Friend Class clsDatevOps

#Region "Members"

    Private _Datev As clsDatev = Nothing

#End Region

#Region "Constructor"

    Friend Sub New(ByVal Datev As clsDatev)
        Me._Datev = Datev


    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property Parent As clsDatev
        Get
            Return Me._Datev
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' A new view on each call; the caller owns it.
    ''' </summary>
    Friend Function DatevOpsView(ByVal Filter As String, ByVal Sort As String) As DataView
        Return New DataView(Me._Datev.Parent.DataSet.tabDatevOP, Filter, Sort, DataViewRowState.CurrentRows)

    End Function

#End Region

End Class
