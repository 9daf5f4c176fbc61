' String keys for the supplier price import details: a "Valid" tab and a "Grid" tab, valid and
' invalid import grids, edit-import and commit button keys, and a button key on the invalid grid.
Namespace SupplierPriceImport.Details

    Module Constants
        Public Const TAB_VALID As String = "Valid"
        Public Const TAB_GRID As String = "Grid"

        Public Const SUPPLIERPRICE_VALIDIMPORTGRID As String = "SupplierPrice_ValidImportGrid"
        Public Const SUPPLIERPRICE_INVALIDIMPORTGRID As String = "SupplierPrice_InvalidImportGrid"

        Public Const EDITEXCELIMPORT_SUPPLIERPRICEBUTTON As String = "EDITEXCELIMPORT_SUPPLIERPRICEBUTTON"
        Public Const COMMITIMPORTEDRECORDSBUTTON As String = "COMMITIMPORTEDRECORDSBUTTON"

        ''' <summary>
        ''' This key's prefix matches the SUPPLIERPRICE_INVALIDIMPORTGRID constant in upper case.
        ''' </summary>
        Public Const SUPPLIERPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON As String = "SUPPLIERPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON"
    End Module

End Namespace
