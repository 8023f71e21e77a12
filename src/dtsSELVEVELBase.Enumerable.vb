' The typed DataSet classes are generated from dtsSELVEVELBase.xsd at build time. The generator
' writes tables that only enumerate untyped rows; this part adds IEnumerable(Of row) to each
' table, so the LINQ queries on the tables see typed rows.

Partial Public Class dtsSELVEVELBase

    Partial Public Class tabDataBaseVersionDataTable
        Implements IEnumerable(Of tabDataBaseVersionRow)

        ''' <summary>
        ''' Private, so it is reached only through IEnumerable(Of tabDataBaseVersionRow), which LINQ
        ''' operators use. The generated public GetEnumerator already has this name and the empty
        ''' parameter list, so this method needs a different name.
        ''' </summary>
        Private Function GetTypedEnumerator() As IEnumerator(Of tabDataBaseVersionRow) Implements IEnumerable(Of tabDataBaseVersionRow).GetEnumerator
            ' Cast is deferred, so rows are read only when enumeration starts, and each call
            ' begins a new pass over the rows Rows holds at that moment.
            Return Rows.Cast(Of tabDataBaseVersionRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabMandateListDataTable
        Implements IEnumerable(Of tabMandateListRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabMandateListRow) Implements IEnumerable(Of tabMandateListRow).GetEnumerator
            ' Rows marked Deleted stay in Rows until AcceptChanges and are enumerated too. Reading
            ' their fields throws DeletedRowInaccessibleException.
            Return Rows.Cast(Of tabMandateListRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabGeneralSettingsDataTable
        Implements IEnumerable(Of tabGeneralSettingsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabGeneralSettingsRow) Implements IEnumerable(Of tabGeneralSettingsRow).GetEnumerator
            ' Adding or removing rows while a query walks this table ends the enumeration with
            ' InvalidOperationException.
            Return Rows.Cast(Of tabGeneralSettingsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabBookkeepingSystemsDataTable
        Implements IEnumerable(Of tabBookkeepingSystemsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabBookkeepingSystemsRow) Implements IEnumerable(Of tabBookkeepingSystemsRow).GetEnumerator
            ' Rows made by NewRow but never added to Rows are not enumerated.
            Return Rows.Cast(Of tabBookkeepingSystemsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabSELVEVELFactoringTypesDataTable
        Implements IEnumerable(Of tabSELVEVELFactoringTypesRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabSELVEVELFactoringTypesRow) Implements IEnumerable(Of tabSELVEVELFactoringTypesRow).GetEnumerator
            Return Rows.Cast(Of tabSELVEVELFactoringTypesRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabOperatorInfosDataTable
        Implements IEnumerable(Of tabOperatorInfosRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabOperatorInfosRow) Implements IEnumerable(Of tabOperatorInfosRow).GetEnumerator
            ' A For Each written directly over the table binds to the generated public
            ' GetEnumerator and yields untyped rows. Only code going through the interface gets
            ' typed rows.
            Return Rows.Cast(Of tabOperatorInfosRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabDebtorNoCutDirectionsDataTable
        Implements IEnumerable(Of tabDebtorNoCutDirectionsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabDebtorNoCutDirectionsRow) Implements IEnumerable(Of tabDebtorNoCutDirectionsRow).GetEnumerator
            Return Rows.Cast(Of tabDebtorNoCutDirectionsRow).GetEnumerator
        End Function
    End Class

End Class
