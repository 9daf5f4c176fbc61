' Keys for seven tabs, five grids, order-level buttons and per-grid buttons. Grid values are tab
' values plus "Grid". Grid button keys are prefixed with the grid's upper-cased value, while the
' add keys for lines use the tab's upper-cased value.
Namespace PurchaseOrder.Details
Module Constants

  Public Const TAB_MAIN As String = "Main"
  Public Const TAB_PURCHASEORDERLINE As String = "PurchaseOrderLine"
  Public Const TAB_DELIVERYORDERLINE As String = "DeliveryOrderLine"
  Public Const TAB_PURCHASEORDERLINE_DELIVERY As String = "PurchaseOrderLine_Delivery"
  Public Const TAB_PURCHASEORDERCREDITLINE As String = "PurchaseOrderCreditLine"
  Public Const TAB_SUPPLIERINVOICERECONCILIATION As String = "SupplierInvoiceReconciliation"
  ''' <summary>
  ''' Along with TAB_MAIN, this is the only tab with no grid constant.
  ''' </summary>
  Public Const TAB_PURCHASEORDERREPORT As String = "PurchaseOrderReport"


  Public Const PURCHASEORDERLINEGRID As String = "PurchaseOrderLineGrid"
  Public Const DELIVERYORDERLINEGRID As String = "DeliveryOrderLineGrid"
  Public Const PURCHASEORDERLINE_DELIVERYGRID As String = "PurchaseOrderLine_DeliveryGrid"
  Public Const PURCHASEORDERCREDITLINEGRID As String = "PurchaseOrderCreditLineGrid"
  Public Const SUPPLIERINVOICERECONCILIATIONGRID As String = "SupplierInvoiceReconciliationGrid"

  Public Const ADDPURCHASEORDERBUTTON As String = "ADDPURCHASEORDERBUTTON"
  Public Const CANCELPURCHASEORDERBUTTON As String = "CANCELPURCHASEORDERBUTTON"
  Public Const PENDINGPURCHASEORDERBUTTON As String = "PENDINGPURCHASEORDERBUTTON"

  ''' <summary>
  ''' Both keys share the EDITPURCHASEORDER_ stem and differ only in the part before BUTTON.
  ''' </summary>
  Public Const EDITPURCHASEORDER_PROCESSBUTTON As String = "EDITPURCHASEORDER_PROCESSBUTTON"
  Public Const EDITPURCHASEORDER_DELIVERYCHECKINBUTTON As String = "EDITPURCHASEORDER_DELIVERYCHECKINBUTTON"

  Public Const MAIN_EDITSALESORDERBUTTON As String = "MAIN_EDITSALESORDERBUTTON"
  Public Const MAIN_EDITPURCHASEORDERBUTTON As String = "MAIN_EDITPURCHASEORDERBUTTON"
  Public Const MAIN_EDITBONDEDPICKLISTBUTTON As String = "MAIN_EDITBONDEDPICKLISTBUTTON"

  ''' <summary>
  ''' "PurchaseOrderLine" upper-cased gives the PURCHASEORDERLINE_ prefix here, while the next two
  ''' keys use the grid's PURCHASEORDERLINEGRID_ prefix.
  ''' </summary>
  Public Const PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON As String = "PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON"
  Public Const PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON As String = "PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON"
  Public Const PURCHASEORDERLINEGRID_DELETEBUTTON As String = "PURCHASEORDERLINEGRID_DELETEBUTTON"

  ''' <summary>
  ''' Delivery order lines get add and edit keys but no delete key, unlike purchase order lines.
  ''' </summary>
  Public Const DELIVERYORDERLINE_ADDDELIVERYORDERLINEBUTTON As String = "DELIVERYORDERLINE_ADDDELIVERYORDERLINEBUTTON"
  Public Const DELIVERYORDERLINEGRID_EDITDELIVERYORDERLINEBUTTON As String = "DELIVERYORDERLINEGRID_EDITDELIVERYORDERLINEBUTTON"

  ''' <summary>
  ''' Credit lines follow the same add and edit shape, again with no delete key.
  ''' </summary>
  Public Const PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON As String = "PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON"
  Public Const PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON As String = "PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON"

End Module
End Namespace
