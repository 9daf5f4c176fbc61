' Names the result columns of the delivery check-in list as they appear in MasterData.
' CacheItem.ApplyLinq reads three of them when filtering rows, so each value must match its column
' name exactly.
Namespace DAL.Silos.PurchaseOrder_DeliveryCheckInList
Public Module Fields
	Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
	Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
	Public PURCHASEORDERID As String = "PURCHASEORDERID"
	Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
	Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
	Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
	Public SUPPLIERID As String = "SUPPLIERID"
	Public SUPPLIERNAME As String = "SUPPLIERNAME"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
