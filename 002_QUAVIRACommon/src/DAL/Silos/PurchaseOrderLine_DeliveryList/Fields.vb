Namespace DAL.Silos.PurchaseOrderLine_DeliveryList

''' <summary>
''' Column names for delivery list rows; DELIVERYSTATUSID must exist in the result for status
''' filtering.
''' </summary>
Public Module Fields
	''' <summary>
	''' Each value is the same text as its member name. These are shared module-level variables
	''' rather than constants, so a reassignment anywhere changes the column name that every caller
	''' reads.
	''' </summary>
	Public DELIVERYQTY As String = "DELIVERYQTY"
	Public DELIVERYSTATUSID As String = "DELIVERYSTATUSID"
	Public DELIVERYSTATUSNAME As String = "DELIVERYSTATUSNAME"
	Public FAULTYQTY As String = "FAULTYQTY"
	Public ITEMQTY As String = "ITEMQTY"
	Public NONDELIVERYQTY As String = "NONDELIVERYQTY"
	Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
	Public PRODUCTCODE As String = "PRODUCTCODE"
	Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
	Public PURCHASEORDERID As String = "PURCHASEORDERID"
	Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
	Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
	Public REJECTQTY As String = "REJECTQTY"
	Public RETURNQTY As String = "RETURNQTY"
	''' <summary>
	''' Like the quantity fields above, this holds only a column name; no type or range for the
	''' column's values is set here.
	''' </summary>
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module

End Namespace
