' Holds shared grid column references for three export grids, client receipts, supplier invoices
' and journals, each grouped in its own nested structure inside the partial Fields class. Every
' member is a Shared auto-property of type GridColumn, so each reference is process-wide rather
' than held per form, and it reads as Nothing until something assigns it. The structures carry no
' instance data and serve only as named groups, so code reads a column as
' Sage_ExportJournalGrid_Columns.NET_AMOUNT without creating a value. Each group opens with the
' same six status and error columns, followed by that grid's own data columns.
Namespace SageExport.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields


#If False Then ' repeat of Sage_ExportSalesInvoiceGrid_Columns in Fields.CustomerSupplierSalesInvoiceGridColumns.vb
    Partial Friend Structure Sage_ExportSalesInvoiceGrid_Columns

        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property ID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TYPE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ACCOUNT_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property INV_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NET_AMOUNT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SaleDate As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DETAILS As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DEPT_NUMBER As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TAX_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NOMINAL_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure
#End If

    ''' <summary>
    ''' Friend limits this group to the same assembly. Because every member is Shared, all users of
    ''' the type see one set of column references.
    ''' </summary>
    Friend Structure Sage_ExportClientReceiptGrid_Columns

        ''' <summary>
        ''' The six COLUMN_ properties appear in the same order and under the same names in every
        ''' compiled group here. Code that handles validity, change, deletion and error display can
        ''' therefore treat each grid alike by reading the same-named member from whichever
        ''' structure it works with.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Unlike the supplier invoice group, this one has INTERNAL_REF, DEPT_NUMBER and BANK_CODE
        ''' and has no NOMINAL_CODE. Code shared between the two grids can't assume those columns
        ''' exist in both.
        ''' </summary>
        Public Shared Property ID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TYPE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ACCOUNT_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property INV_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property INTERNAL_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NET_AMOUNT As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Each group names its date column differently: ReceiptDate, InvoiceDate or JournalDate.
        ''' Logic common to all grids has to pick the date member per group rather than use one
        ''' name.
        ''' </summary>
        Public Shared Property ReceiptDate As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DEPT_NUMBER As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TAX_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property BANK_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DETAILS As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure

    Friend Structure Sage_ExportSupplierInvoiceGrid_Columns

        ''' <summary>
        ''' Assigning one of these properties replaces the reference for every reader in the
        ''' process. Two supplier invoice grids alive at once would therefore share whichever
        ''' columns were assigned last.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property ID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TYPE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ACCOUNT_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property INV_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NET_AMOUNT As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' FOREIGN_NET_AMOUNT, FOREIGN_RATE and CURRENCY appear only in this group, so this is the
        ''' only grid here that exposes currency columns alongside NET_AMOUNT.
        ''' </summary>
        Public Shared Property FOREIGN_NET_AMOUNT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property InvoiceDate As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property FOREIGN_RATE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CURRENCY As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TAX_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NOMINAL_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DETAILS As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure

    ''' <summary>
    ''' The journal group is the smallest, with six data columns and no ACCOUNT_REF, INV_REF,
    ''' TAX_CODE or NOMINAL_CODE. Code that reads those members from other groups has no counterpart
    ''' here.
    ''' </summary>
    Friend Structure Sage_ExportJournalGrid_Columns

        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property ID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TYPE As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' BANK_CODE also appears in the receipt group, so it is the one data column, besides ID,
        ''' TYPE, NET_AMOUNT and DETAILS, that the journal shares with another grid.
        ''' </summary>
        Public Shared Property BANK_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property JournalDate As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NET_AMOUNT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DETAILS As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure

End Class
End Namespace
