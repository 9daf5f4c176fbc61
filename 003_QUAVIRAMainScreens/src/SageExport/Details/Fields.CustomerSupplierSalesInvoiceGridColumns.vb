' Three column catalogues for the export grids, one each for customers, suppliers and sales
' invoices, nested in the partial Fields class. Every member is a Shared auto-property of type
' GridColumn, so each catalogue works as one global set of slots rather than per-instance data.
' Each slot keeps the type's default value until some code assigns it, and readers must not use a
' column before that. Each catalogue begins with the same six COLUMN_ status slots, followed by
' the record fields.
Namespace SageExport.Details

    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields



        ''' <summary>
        ''' Customer grid columns. Because every property is Shared, a value set through the type
        ''' name is the one value seen by all code. An instance or copy of this structure carries
        ''' none of it.
        ''' </summary>
        Friend Structure Sage_ExportCustomerGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ slots, through COLUMN_ERRORTEXT, repeat with identical names in the
            ''' supplier and invoice catalogues. They remain separate Shared slots per structure, so
            ''' setting one here does not set the others.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The brackets only escape the identifier, and callers can write ID without them.
            ''' NAME, TYPE and DETAILS below work the same way.
            ''' </summary>
            Public Shared Property [ID] As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ACCOUNT_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property [NAME] As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_1 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_2 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_3 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_4 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_5 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CONTACT_NAME As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TELEPHONE As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property FAX As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' CREDIT_LIMIT appears only in the customer catalogue.
            ''' </summary>
            Public Shared Property CREDIT_LIMIT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property VAT_REG_NUMBER As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Customers hold DEF_NOM_CODE, while suppliers hold DEF_TAX_CODE instead, so code
            ''' shared between the two grids cannot assume the same last column.
            ''' </summary>
            Public Shared Property DEF_NOM_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn

        End Structure


        ''' <summary>
        ''' Supplier grid columns. These cover the same leading status and address slots as the
        ''' customer catalogue, plus bank and currency columns.
        ''' </summary>
        Friend Structure Sage_ExportSupplierGrid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ID] As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ACCOUNT_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property [NAME] As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_1 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_2 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_3 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_4 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_5 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CONTACT_NAME As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TELEPHONE As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property FAX As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property VAT_REG_NUMBER As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DEF_TAX_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The bank columns exist only for suppliers.
            ''' </summary>
            Public Shared Property BANK_NAME As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property BANK_ADDRESS_1 As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property BANK_SORT_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property BANK_ACCOUNT_NUMBER As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' CURRENCY is the last supplier slot and has no counterpart in the customer or invoice
            ''' catalogues.
            ''' </summary>
            Public Shared Property CURRENCY As CloudStreet.WinForms.Controls.Grids.GridColumn

        End Structure


        ''' <summary>
        ''' Sales invoice grid columns. After the shared status slots come the invoice fields, with
        ''' ACCOUNT_REF as the only record column also named in the customer and supplier
        ''' catalogues.
        ''' </summary>
        Friend Structure Sage_ExportSalesInvoiceGrid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ID] As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property [TYPE] As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ACCOUNT_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property INV_REF As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property NET_AMOUNT As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' SaleDate is cased differently from its neighbours, but VB names are
            ''' case-insensitive, so references spelled in any casing resolve to this property.
            ''' </summary>
            Public Shared Property SaleDate As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property [DETAILS] As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DEPT_NUMBER As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TAX_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' NOMINAL_CODE is the last invoice slot and is separate from the customer
            ''' DEF_NOM_CODE.
            ''' </summary>
            Public Shared Property NOMINAL_CODE As CloudStreet.WinForms.Controls.Grids.GridColumn

        End Structure


    End Class

End Namespace
