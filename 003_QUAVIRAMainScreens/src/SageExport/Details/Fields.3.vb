Namespace SageExport.Details

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields



        ''' <summary>
        ''' These are Shared properties, so the application holds one set of columns for each
        ''' structure rather than one per grid. Every customer grid reads the same references, and
        ''' each one stays Nothing until it is assigned.
        ''' </summary>
        Friend Structure Sage_ExportCustomerGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ status members have the same names in all three structures, so code
            ''' that handles validity, changes, deletion and errors can treat every grid alike. Keep
            ''' the three sets in step when adding a status column.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The columns from here on hold the record's own values. The ones above are the flags
            ''' used to mark and explain problem rows.
            ''' </summary>
            Public Shared Property [ID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ACCOUNT_REF As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [NAME] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_1 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_2 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_3 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_4 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_5 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CONTACT_NAME As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TELEPHONE As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property FAX As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CREDIT_LIMIT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property VAT_REG_NUMBER As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DEF_NOM_CODE As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure


        ''' <summary>
        ''' This set differs from the customer set. It has no CREDIT_LIMIT or DEF_NOM_CODE, but adds
        ''' DEF_TAX_CODE, the bank details and CURRENCY.
        ''' </summary>
        Friend Structure Sage_ExportSupplierGrid_Columns
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ACCOUNT_REF As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [NAME] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_1 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_2 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_3 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_4 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ADDRESS_5 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CONTACT_NAME As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TELEPHONE As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property FAX As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property VAT_REG_NUMBER As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DEF_TAX_CODE As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property BANK_NAME As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property BANK_ADDRESS_1 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property BANK_SORT_CODE As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property BANK_ACCOUNT_NUMBER As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CURRENCY As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure


        ''' <summary>
        ''' Invoice rows refer to their account through ACCOUNT_REF, the same member name used in
        ''' the customer and supplier sets.
        ''' </summary>
        Friend Structure Sage_ExportSalesInvoiceGrid_Columns
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The brackets let TYPE serve as a member name even though Type is a reserved word in
            ''' Visual Basic.
            ''' </summary>
            Public Shared Property [TYPE] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ACCOUNT_REF As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property INV_REF As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property NET_AMOUNT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SaleDate As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [DETAILS] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DEPT_NUMBER As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TAX_CODE As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property NOMINAL_CODE As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure


    End Class

End Namespace
