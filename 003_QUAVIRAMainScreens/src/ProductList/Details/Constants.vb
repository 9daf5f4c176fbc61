' Keys for two tabs and their grids, an add button and two export buttons, a DBUSERPRODUCT clear
' button, and a block of per-row GRID_ buttons.
Namespace ProductList.Details
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const TAB_PRODUCT_LABEL As String = "Product_Label"
  Public Const GRID As String = "Grid"
  ''' <summary>
  ''' "Product_Label" plus "Grid" gives "Product_LabelGrid"; the plain grid instead shares "Grid"
  ''' with TAB_GRID.
  ''' </summary>
  Public Const PRODUCT_LABELGRID As String = "Product_LabelGrid"

  Public Const ADDPRODUCTBUTTON As String = "ADDPRODUCTBUTTON"
  Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
  Public Const EXPORTLABELREPORTBUTTON As String = "EXPORTLABELREPORTBUTTON"

  ''' <summary>
  ''' Carries neither a GRID_ nor a tab prefix, unlike the keys after it.
  ''' </summary>
  Public Const DBUSERPRODUCT_CLEARBUTTON As String = "DBUSERPRODUCT_CLEARBUTTON"

  ''' <summary>
  ''' All following keys have the GRID_ prefix; none belongs to PRODUCT_LABELGRID, and several match
  ''' names in Movement_RetailStock.Details letter for letter.
  ''' </summary>
  Public Const GRID_EDITPRODUCTSELECTIONBUTTON As String = "GRID_EDITPRODUCTSELECTIONBUTTON"
  Public Const GRID_VIEWSTOCK_TOTALBUTTON As String = "GRID_VIEWSTOCK_TOTALBUTTON"
  Public Const GRID_VIEWSTOCK_LOCATIONBUTTON As String = "GRID_VIEWSTOCK_LOCATIONBUTTON"
  Public Const GRID_VIEWSTOCK_MANAGEBUTTON As String = "GRID_VIEWSTOCK_MANAGEBUTTON"
  Public Const GRID_VIEWBONDEDSTOCKBUTTON As String = "GRID_VIEWBONDEDSTOCKBUTTON"
  Public Const GRID_VIEWPRODUCTPRICEBUTTON As String = "GRID_VIEWPRODUCTPRICEBUTTON"
  Public Const GRID_VIEWSUPPLIERPRICEBUTTON As String = "GRID_VIEWSUPPLIERPRICEBUTTON"
  Public Const GRID_VIEWSTOCKTARGETBUTTON As String = "GRID_VIEWSTOCKTARGETBUTTON"
  Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"
  Public Const GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON As String = "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"


End Module
End Namespace
