' Keys for two tabs, each with its own grid, two export buttons, and per-row grid buttons named
' GRID_EDIT or GRID_VIEW.
Namespace Movement_RetailStock.Details
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const TAB_CATEGORISED As String = "Categorised"
  ''' <summary>
  ''' GRID equals TAB_GRID ("Grid"), while CATEGORISEDGRID is TAB_CATEGORISED with "Grid" appended:
  ''' "Categorised" becomes "CategorisedGrid".
  ''' </summary>
  Public Const GRID As String = "Grid"
  Public Const CATEGORISEDGRID As String = "CategorisedGrid"
  Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
  Public Const EXPORTCATEGORISEDREPORTBUTTON As String = "EXPORTCATEGORISEDREPORTBUTTON"
  ''' <summary>
  ''' Every grid button key below starts with "GRID_"; none is declared for CATEGORISEDGRID, whose
  ''' upper-cased value would give a "CATEGORISEDGRID_" prefix.
  ''' </summary>
  Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"

  Public Const GRID_VIEWSTOCK_TOTALBUTTON As String = "GRID_VIEWSTOCK_TOTALBUTTON"
  Public Const GRID_VIEWSTOCK_LOCATIONBUTTON As String = "GRID_VIEWSTOCK_LOCATIONBUTTON"
  Public Const GRID_VIEWSTOCK_MANAGEBUTTON As String = "GRID_VIEWSTOCK_MANAGEBUTTON"
  Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"
  Public Const GRID_VIEWPRODUCTPRICEBUTTON As String = "GRID_VIEWPRODUCTPRICEBUTTON"
  Public Const GRID_VIEWBONDEDSTOCKBUTTON As String = "GRID_VIEWBONDEDSTOCKBUTTON"
  Public Const GRID_VIEWSALESORDERLINE_PENDINGBUTTON As String = "GRID_VIEWSALESORDERLINE_PENDINGBUTTON"
  Public Const GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON As String = "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"
  Public Const GRID_VIEWCLIENTPRICEBUTTON As String = "GRID_VIEWCLIENTPRICEBUTTON"

End Module
End Namespace
