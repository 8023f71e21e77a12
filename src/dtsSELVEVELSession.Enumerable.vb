' The typed DataSet classes are generated from dtsSELVEVELSession.xsd at build time. The generator
' writes tables that only enumerate untyped rows; this part adds IEnumerable(Of row) to each
' table, so the LINQ queries on the tables see typed rows. The generator also ignores a column's
' null value "(Empty)" (msprop:nullValue="_empty"); the tables whose columns carry it store
' Nothing as "" instead (EmptyNullValue).

Partial Public Class dtsSELVEVELSession

    ''' <summary>
    ''' A string column whose default is "" takes Nothing or DBNull as "", so its typed property
    ''' reads "" where the column would otherwise throw StrongTypingException. VB's Replace returns
    ''' Nothing for an empty text.
    ''' </summary>
    Friend Shared Sub EmptyNullValue(ByVal e As DataColumnChangeEventArgs)
        ' Only string columns whose schema default is exactly "" are touched. Proposing
        ' DBNull.Value or Nothing for such a column yields "", and proposing "abc" keeps "abc". A
        ' column whose DefaultValue is DBNull.Value fails the Equals test and keeps the null, as
        ' does every non-string column. The method changes only ProposedValue, so it has an effect
        ' only when it is called on the column-changing path before the value is stored, as
        ' OnColumnChanging below does.
        If e.Column.DataType Is GetType(String) AndAlso "".Equals(e.Column.DefaultValue) _
            AndAlso (e.ProposedValue Is Nothing OrElse IsDBNull(e.ProposedValue)) Then e.ProposedValue = ""
    End Sub

    Partial Public Class tabDataBaseVersionDataTable
        Implements IEnumerable(Of tabDataBaseVersionRow)

        ''' <summary>
        ''' Private, so it is reached only through IEnumerable(Of tabDataBaseVersionRow), which LINQ
        ''' operators use. The generated public GetEnumerator already takes this name with an empty
        ''' parameter list, so this implementation has to be named differently.
        ''' </summary>
        Private Function GetTypedEnumerator() As IEnumerator(Of tabDataBaseVersionRow) Implements IEnumerable(Of tabDataBaseVersionRow).GetEnumerator
            ' Cast is deferred, so a query built earlier sees the rows present when it is
            ' enumerated, and each call starts a new pass.
            Return Rows.Cast(Of tabDataBaseVersionRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabMandateSettingsDataTable
        Implements IEnumerable(Of tabMandateSettingsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabMandateSettingsRow) Implements IEnumerable(Of tabMandateSettingsRow).GetEnumerator
            ' Rows marked Deleted remain in Rows until AcceptChanges and are enumerated as well.
            ' Reading their fields throws DeletedRowInaccessibleException, so queries must check
            ' RowState first.
            Return Rows.Cast(Of tabMandateSettingsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabBookkeepingSystemsShadowDataTable
        Implements IEnumerable(Of tabBookkeepingSystemsShadowRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabBookkeepingSystemsShadowRow) Implements IEnumerable(Of tabBookkeepingSystemsShadowRow).GetEnumerator
            ' Adding or removing rows while a query walks this table ends the enumeration with
            ' InvalidOperationException, so collect the rows first and change the table
            ' afterwards.
            Return Rows.Cast(Of tabBookkeepingSystemsShadowRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabSELVEVELFactoringTypesShadowDataTable
        Implements IEnumerable(Of tabSELVEVELFactoringTypesShadowRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabSELVEVELFactoringTypesShadowRow) Implements IEnumerable(Of tabSELVEVELFactoringTypesShadowRow).GetEnumerator
            ' Rows created by NewRow but not yet added to Rows are not part of the enumeration.
            Return Rows.Cast(Of tabSELVEVELFactoringTypesShadowRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabBankAccountsDataTable
        Implements IEnumerable(Of tabBankAccountsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabBankAccountsRow) Implements IEnumerable(Of tabBankAccountsRow).GetEnumerator
            ' A For Each written directly over the table binds to the generated public
            ' GetEnumerator and yields untyped rows. Only code that goes through the interface,
            ' such as LINQ, sees typed rows.
            Return Rows.Cast(Of tabBankAccountsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabCashAccountsDataTable
        Implements IEnumerable(Of tabCashAccountsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabCashAccountsRow) Implements IEnumerable(Of tabCashAccountsRow).GetEnumerator
            ' Cast checks the type of each row as it is yielded, so a row of any other type would
            ' end the enumeration with InvalidCastException.
            Return Rows.Cast(Of tabCashAccountsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabRevenueAccountsDataTable
        Implements IEnumerable(Of tabRevenueAccountsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabRevenueAccountsRow) Implements IEnumerable(Of tabRevenueAccountsRow).GetEnumerator
            ' Rows come in the order of the Rows collection. Any sort or filter of a DataView over
            ' this table is ignored here.
            Return Rows.Cast(Of tabRevenueAccountsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabKnockAccountsDataTable
        Implements IEnumerable(Of tabKnockAccountsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabKnockAccountsRow) Implements IEnumerable(Of tabKnockAccountsRow).GetEnumerator
            Return Rows.Cast(Of tabKnockAccountsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabIncludedAccountsDataTable
        Implements IEnumerable(Of tabIncludedAccountsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabIncludedAccountsRow) Implements IEnumerable(Of tabIncludedAccountsRow).GetEnumerator
            Return Rows.Cast(Of tabIncludedAccountsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabSELVEVELObligosDataTable
        Implements IEnumerable(Of tabSELVEVELObligosRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabSELVEVELObligosRow) Implements IEnumerable(Of tabSELVEVELObligosRow).GetEnumerator
            Return Rows.Cast(Of tabSELVEVELObligosRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabSELVEVELObligoSumsDataTable
        Implements IEnumerable(Of tabSELVEVELObligoSumsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabSELVEVELObligoSumsRow) Implements IEnumerable(Of tabSELVEVELObligoSumsRow).GetEnumerator
            Return Rows.Cast(Of tabSELVEVELObligoSumsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabSELVEVELDebtorsDataTable
        Implements IEnumerable(Of tabSELVEVELDebtorsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabSELVEVELDebtorsRow) Implements IEnumerable(Of tabSELVEVELDebtorsRow).GetEnumerator
            Return Rows.Cast(Of tabSELVEVELDebtorsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabSELVEVELDebtorsOriginalDataTable
        Implements IEnumerable(Of tabSELVEVELDebtorsOriginalRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabSELVEVELDebtorsOriginalRow) Implements IEnumerable(Of tabSELVEVELDebtorsOriginalRow).GetEnumerator
            Return Rows.Cast(Of tabSELVEVELDebtorsOriginalRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabDFBOPsDataTable
        Implements IEnumerable(Of tabDFBOPsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabDFBOPsRow) Implements IEnumerable(Of tabDFBOPsRow).GetEnumerator
            Return Rows.Cast(Of tabDFBOPsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabDFBOPsShadowDataTable
        Implements IEnumerable(Of tabDFBOPsShadowRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabDFBOPsShadowRow) Implements IEnumerable(Of tabDFBOPsShadowRow).GetEnumerator
            Return Rows.Cast(Of tabDFBOPsShadowRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabDFBOPsSendedDataTable
        Implements IEnumerable(Of tabDFBOPsSendedRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabDFBOPsSendedRow) Implements IEnumerable(Of tabDFBOPsSendedRow).GetEnumerator
            Return Rows.Cast(Of tabDFBOPsSendedRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabOPExportBalanceHeadersDataTable
        Implements IEnumerable(Of tabOPExportBalanceHeadersRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabOPExportBalanceHeadersRow) Implements IEnumerable(Of tabOPExportBalanceHeadersRow).GetEnumerator
            Return Rows.Cast(Of tabOPExportBalanceHeadersRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabOPExportBalanceDataTable
        Implements IEnumerable(Of tabOPExportBalanceRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabOPExportBalanceRow) Implements IEnumerable(Of tabOPExportBalanceRow).GetEnumerator
            Return Rows.Cast(Of tabOPExportBalanceRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabDatevOPDataTable
        Implements IEnumerable(Of tabDatevOPRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabDatevOPRow) Implements IEnumerable(Of tabDatevOPRow).GetEnumerator
            ' LINQ operators such as Where and Select over this table run through this enumerator,
            ' so they share its behaviour on deleted rows and on concurrent changes.
            Return Rows.Cast(Of tabDatevOPRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabDatevDebtorsDataTable
        Implements IEnumerable(Of tabDatevDebtorsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabDatevDebtorsRow) Implements IEnumerable(Of tabDatevDebtorsRow).GetEnumerator
            ' For values set through the row's fields, string columns whose default is "" hold ""
            ' instead of DBNull, because OnColumnChanging below replaces null proposals. A query
            ' comparing such a field with "" therefore matches them.
            Return Rows.Cast(Of tabDatevDebtorsRow).GetEnumerator
        End Function

        ''' <summary>
        ''' Overrides the hook that DataTable calls when a column value is proposed. Among the
        ''' tables in this file, only tabDatevDebtors overrides it, so only this table gets the
        ''' empty-string substitution.
        ''' </summary>
        Protected Overrides Sub OnColumnChanging(ByVal e As DataColumnChangeEventArgs)
            ' For example, assigning Nothing to a string field with default "" stores "", so the
            ' generated IsNull check for that field then returns False, and reading the typed
            ' property returns "" instead of throwing.
            EmptyNullValue(e)
            ' The base call comes after the replacement, so ColumnChanging handlers see "" and the
            ' row stores "". If the base were called first, handlers would see the null value
            ' instead.
            MyBase.OnColumnChanging(e)
        End Sub
    End Class

    Partial Public Class tabDatevBookingsDataTable
        Implements IEnumerable(Of tabDatevBookingsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabDatevBookingsRow) Implements IEnumerable(Of tabDatevBookingsRow).GetEnumerator
            Return Rows.Cast(Of tabDatevBookingsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabNotSellableDatevOPsDataTable
        Implements IEnumerable(Of tabNotSellableDatevOPsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabNotSellableDatevOPsRow) Implements IEnumerable(Of tabNotSellableDatevOPsRow).GetEnumerator
            Return Rows.Cast(Of tabNotSellableDatevOPsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabNotSellableDatevDebtorsDataTable
        Implements IEnumerable(Of tabNotSellableDatevDebtorsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabNotSellableDatevDebtorsRow) Implements IEnumerable(Of tabNotSellableDatevDebtorsRow).GetEnumerator
            Return Rows.Cast(Of tabNotSellableDatevDebtorsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabAddisonOPDataTable
        Implements IEnumerable(Of tabAddisonOPRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabAddisonOPRow) Implements IEnumerable(Of tabAddisonOPRow).GetEnumerator
            Return Rows.Cast(Of tabAddisonOPRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabAddisonDebtorsDataTable
        Implements IEnumerable(Of tabAddisonDebtorsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabAddisonDebtorsRow) Implements IEnumerable(Of tabAddisonDebtorsRow).GetEnumerator
            Return Rows.Cast(Of tabAddisonDebtorsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabNotSellableAddisonOpsDataTable
        Implements IEnumerable(Of tabNotSellableAddisonOpsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabNotSellableAddisonOpsRow) Implements IEnumerable(Of tabNotSellableAddisonOpsRow).GetEnumerator
            Return Rows.Cast(Of tabNotSellableAddisonOpsRow).GetEnumerator
        End Function
    End Class

    Partial Public Class tabNotSellableAddisonDebtorsDataTable
        Implements IEnumerable(Of tabNotSellableAddisonDebtorsRow)

        Private Function GetTypedEnumerator() As IEnumerator(Of tabNotSellableAddisonDebtorsRow) Implements IEnumerable(Of tabNotSellableAddisonDebtorsRow).GetEnumerator
            Return Rows.Cast(Of tabNotSellableAddisonDebtorsRow).GetEnumerator
        End Function
    End Class

End Class
