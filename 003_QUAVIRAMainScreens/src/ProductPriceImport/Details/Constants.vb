' Keys for the valid and invalid import tabs and their grids, three unprefixed button keys, and
' one error details key on the invalid grid.
Namespace ProductPriceImport.Details
Module Constants

  Public Const TAB_PRODUCTPRICE_VALIDIMPORT As String = "ProductPrice_ValidImport"
  Public Const TAB_PRODUCTPRICE_INVALIDIMPORT As String = "ProductPrice_InvalidImport"
  ''' <summary>
  ''' Each grid value is its tab value plus "Grid", so "ProductPrice_ValidImport" becomes
  ''' "ProductPrice_ValidImportGrid".
  ''' </summary>
  Public Const PRODUCTPRICE_VALIDIMPORTGRID As String = "ProductPrice_ValidImportGrid"
  Public Const PRODUCTPRICE_INVALIDIMPORTGRID As String = "ProductPrice_InvalidImportGrid"

  Public Const EDITEXCELIMPORT_PRODUCTPRICEBUTTON As String = "EDITEXCELIMPORT_PRODUCTPRICEBUTTON"
  Public Const COMMITIMPORTEDRECORDSBUTTON As String = "COMMITIMPORTEDRECORDSBUTTON"
  Public Const PRODUCTPRICEIMPORT_DELETEBUTTON As String = "PRODUCTPRICEIMPORT_DELETEBUTTON"

  ''' <summary>
  ''' Prefixed with the invalid grid's upper-cased value; the valid grid has no button key.
  ''' </summary>
  Public Const PRODUCTPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON As String = "PRODUCTPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON"

End Module
End Namespace
