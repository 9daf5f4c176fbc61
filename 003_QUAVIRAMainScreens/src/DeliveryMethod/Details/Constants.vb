' Keys for three tabs, two cost grids, a record delete button and a delete button for each grid.
Namespace DeliveryMethod.Details
Module Constants

  Public Const TAB_MAIN As String = "Main"
  Public Const TAB_DELIVERYITEMCOST As String = "DeliveryItemCost"
  Public Const TAB_DELIVERYBANDCOST As String = "DeliveryBandCost"
  Public Const DELIVERYITEMCOSTGRID As String = "DeliveryItemCostGrid"
  Public Const DELIVERYBANDCOSTGRID As String = "DeliveryBandCostGrid"

  Public Const DELETEBUTTON As String = "DELETEBUTTON"
  ''' <summary>
  ''' "DeliveryItemCostGrid" upper-cased is "DELIVERYITEMCOSTGRID", and adding "_DELETEBUTTON" gives
  ''' this value; the band cost key follows the same pattern.
  ''' </summary>
  Public Const DELIVERYITEMCOSTGRID_DELETEBUTTON As String = "DELIVERYITEMCOSTGRID_DELETEBUTTON"
  Public Const DELIVERYBANDCOSTGRID_DELETEBUTTON As String = "DELIVERYBANDCOSTGRID_DELETEBUTTON"

End Module
End Namespace
