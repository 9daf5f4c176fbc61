Namespace BondedStock.Details
  ''' <summary>
  ''' Positions of the items in the grid's "View Related >>" drop-down button, in the order Fields adds them.
  ''' </summary>
  Friend Enum DropdownItem
    EditPurchaseOrder = 0
    EditPurchaseOrderLine = 1
    EditSalesOrder = 2
    EditSalesOrderLine_Bonded = 3
    EditBondedPickList = 4
  End Enum
End Namespace
