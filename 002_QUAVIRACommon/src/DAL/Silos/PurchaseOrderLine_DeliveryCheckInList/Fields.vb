' Holds the column names of the delivery check-in list result as shared strings, so row lookups
' such as those in ApplyLinq use one spelling.
Namespace DAL.Silos.PurchaseOrderLine_DeliveryCheckInList

Public Module Fields
	Public DELIVERYDEFAULTSTOCKLOCATIONNAME As String = "DELIVERYDEFAULTSTOCKLOCATIONNAME"
	''' <summary>
	''' ApplyLinq reads this, PURCHASEORDERID, PURCHASEORDERNO and SUPPLIERID as nullable integers,
	''' so these must match the result's column names and hold integer values.
	''' </summary>
	Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
	Public DELIVERYQTY As String = "DELIVERYQTY"
	Public DELIVERYSTATUSNAME As String = "DELIVERYSTATUSNAME"
	Public FAULTYQTY As String = "FAULTYQTY"
	Public ITEMQTY As String = "ITEMQTY"
	Public NONDELIVERYQTY As String = "NONDELIVERYQTY"
	Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
	Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
	Public PURCHASEORDERID As String = "PURCHASEORDERID"
	Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
	Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
	Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
	Public REJECTQTY As String = "REJECTQTY"
	Public SHORTNOTES As String = "SHORTNOTES"
	Public SUPPLIERID As String = "SUPPLIERID"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public BATCHSIZE As String = "BATCHSIZE"
	Public ISORGANIC As String = "ISORGANIC"
	Public NOTES As String = "NOTES"
	Public OUTSTANDINGBATCHQTY As String = "OUTSTANDINGBATCHQTY"

End Module

End Namespace
