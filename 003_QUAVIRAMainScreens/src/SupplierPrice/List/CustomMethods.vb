' Custom handlers for the supplier price list screen, working from a Configuration passed in at
' construction. When a row's supplier quote column changes, the quote is fetched and its currency
' code, stock type ID and stock type name are copied into that row. A failed lookup, or one that
' does not return a single row, is returned as an error. Before the export prices navigation, the
' handler returns a validation message when no supplier is selected.
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures

Namespace SupplierPrice.List
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Only the supplier quote column is handled. Any other column, or a quote ID cleared to
        ''' Nothing, returns success and leaves the row unchanged.
        ''' </summary>
        Friend Function Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow) As ICustomMethodResult
            With _cfg.Fields
                Select Case column.ColumnName
                    Case DAL.Silos.SupplierPrice_List.Fields.SUPPLIERQUOTEID
                        If row.Value(Fields.Grid_Columns.SupplierQuoteID) IsNot Nothing Then
                            Dim scSupplierQuote As DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.Get(supplierquoteid:=row.Value(Fields.Grid_Columns.SupplierQuoteID))
                            ' The success check runs before the single-row check, so Rows(0) below
                            ' is read only when exactly one row came back.
                            If Not scSupplierQuote.Success Then Return New CustomMethodError(scSupplierQuote)
                            If Not scSupplierQuote.IsSingleRow Then Return New CustomMethodSingleRowDataError(scSupplierQuote)

                            row.Value(Fields.Grid_Columns.CurrencyCode) = scSupplierQuote.Data.Rows(0).Field(Of String)(DAL.Silos.SupplierQuote.Fields.CURRENCYCODE)
                            ' Reading the value as Integer? turns a null stock type into Nothing
                            ' rather than failing the conversion.
                            row.Value(Fields.Grid_Columns.StockTypeID) = scSupplierQuote.Data.Rows(0).Field(Of Integer?)(DAL.Silos.SupplierQuote.Fields.STOCKTYPEID)
                            row.Value(Fields.Grid_Columns.StockTypeName) = scSupplierQuote.Data.Rows(0).Field(Of String)(DAL.Silos.SupplierQuote.Fields.STOCKTYPENAME)
                        End If
                End Select
            End With

            Return New CustomMethodSuccess
        End Function

        Friend Function EditExportPricesButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' The leading dot resolves SupplierID against _cfg.Fields through the With block.
                If Not (.SupplierID).HasValue Then
                    Return New CustomMethodValidation("Please select Supplier before exporting Supplier Prices")
                End If

                Return New CustomMethodSuccess
            End With
        End Function
    End Class
End Namespace
