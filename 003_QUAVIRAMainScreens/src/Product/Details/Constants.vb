' Keys for the product details: five tab keys, four grid keys, and button keys grouped by tab
' under the comments below. Most grid button keys are a grid value upper-cased, then an underscore
' and an action, so changing a grid value leaves those button keys on the old prefix.
Namespace Product.Details
Module Constants

  Public Const TAB_MAIN As String = "Main"

  Public Const TAB_PRODUCTNOTES As String = "ProductNotes"

  Public Const TAB_ADDITIONALDETAILS As String = "AdditionalDetails"

  ''' <summary>
  ''' "Movement_LocationStock" keeps its underscore, and appending "Grid" gives the value of
  ''' MOVEMENT_LOCATIONSTOCKGRID.
  ''' </summary>
  Public Const TAB_MOVEMENT_LOCATIONSTOCK As String = "Movement_LocationStock"
  Public Const TAB_PRODUCTITEMCOST As String = "ProductItemCost"


  ''' <summary>
  ''' The tag item and variety grids have no tab constant, while each of the other two grids is its
  ''' tab value plus "Grid".
  ''' </summary>
  Public Const PRODUCTTAGITEMGRID As String = "ProductTagItemGrid"
  Public Const PRODUCTVARIETYGRID As String = "ProductVarietyGrid"
  Public Const MOVEMENT_LOCATIONSTOCKGRID As String = "Movement_LocationStockGrid"
  Public Const PRODUCTITEMCOSTGRID As String = "ProductItemCostGrid"

  'Delete button
  Public Const DELETEBUTTON As String = "DELETEBUTTON"

  'Add product button
  Public Const ADDPRODUCTBUTTON As String = "ADDPRODUCTBUTTON"
  Public Const ADDCOPYPRODUCTBUTTON As String = "ADDCOPYPRODUCTBUTTON"

  'Buttons located on the main tab
  Public Const CALCAVGCOSTBUTTON As String = "CALCAVGCOSTBUTTON"
  ''' <summary>
  ''' Unlike CALCAVGCOSTBUTTON, the main-tab keys from here on carry a MAIN_ prefix.
  ''' </summary>
  Public Const MAIN_VIEWPRODUCTPRICERETAILBUTTON As String = "MAIN_VIEWPRODUCTPRICERETAILBUTTON"
  Public Const MAIN_VIEWPRODUCTPRICETRADEBUTTON As String = "MAIN_VIEWPRODUCTPRICETRADEBUTTON"
  Public Const MAIN_VIEWPRODUCTPRICEBONDEDBUTTON As String = "MAIN_VIEWPRODUCTPRICEBONDEDBUTTON"
  Public Const MAIN_VIEWSUPPLIERPRICEBUTTON As String = "MAIN_VIEWSUPPLIERPRICEBUTTON"

  ''' <summary>
  ''' The spelling differs from the view keys: "MAIN_VIEWPRODUCTPRICERETAILBUTTON" runs PRODUCTPRICE
  ''' and RETAIL together, but this key puts an underscore between them.
  ''' </summary>
  Public Const MAIN_EDITPRODUCTPRICE_RETAILBUTTON As String = "MAIN_EDITPRODUCTPRICE_RETAILBUTTON"
  Public Const MAIN_EDITPRODUCTPRICE_TRADEBUTTON As String = "MAIN_EDITPRODUCTPRICE_TRADEBUTTON"
  Public Const MAIN_EDITPRODUCTPRICE_BONDEDBUTTON As String = "MAIN_EDITPRODUCTPRICE_BONDEDBUTTON"
  Public Const MAIN_EDITSUPPLIERPRICEBUTTON As String = "MAIN_EDITSUPPLIERPRICEBUTTON"
  Public Const MAIN_VIEWCLIENTPRICEBUTTON As String = "MAIN_VIEWCLIENTPRICEBUTTON"

  'Buttons located on the Product Notes tab
  Public Const PRODUCTNOTES_EDITPRODUCERBUTTON As String = "PRODUCTNOTES_EDITPRODUCERBUTTON"

  ''' <summary>
  ''' Listed under the Product Notes comment, but prefixed by the grid values "ProductTagItemGrid"
  ''' and "ProductVarietyGrid" upper-cased.
  ''' </summary>
  Public Const PRODUCTTAGITEMGRID_DELETEBUTTON As String = "PRODUCTTAGITEMGRID_DELETEBUTTON"
  Public Const PRODUCTVARIETYGRID_DELETEBUTTON As String = "PRODUCTVARIETYGRID_DELETEBUTTON"

  'Buttons located on the Additional Details tab
  Public Const ADDITIONALDETAILS_OPENBUTTON As String = "ADDITIONALDETAILS_OPENBUTTON"

  'Buttons located on the Movement Location Stock tab
  Public Const MOVEMENT_LOCATIONSTOCKGRID_VIEWSTOCKTARGETBUTTON As String = "MOVEMENT_LOCATIONSTOCKGRID_VIEWSTOCKTARGETBUTTON"
  ''' <summary>
  ''' These keys share the MOVEMENT_LOCATIONSTOCKGRID_ prefix, which is the grid value upper-cased.
  ''' </summary>
  Public Const MOVEMENT_LOCATIONSTOCKGRID_VIEWSALESORDERLINE_PENDINGBUTTON As String = "MOVEMENT_LOCATIONSTOCKGRID_VIEWSALESORDERLINE_PENDINGBUTTON"
  Public Const MOVEMENT_LOCATIONSTOCKGRID_VIEWBONDEDSTOCKBUTTON As String = "MOVEMENT_LOCATIONSTOCKGRID_VIEWBONDEDSTOCKBUTTON"

  'Buttons located on the Product Item Cost tab
  Public Const PRODUCTITEMCOSTGRID_EDITPURCHASEORDERBUTTON As String = "PRODUCTITEMCOSTGRID_EDITPURCHASEORDERBUTTON"
  ''' <summary>
  ''' Both view keys add a PURCHASEORDER_ stem after the PRODUCTITEMCOSTGRID_ prefix.
  ''' </summary>
  Public Const PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DELIVERYBUTTON As String = "PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DELIVERYBUTTON"
  Public Const PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DUTYONLYBUTTON As String = "PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DUTYONLYBUTTON"

End Module
End Namespace
