' Names the DeliveryOrderLine columns as upper-case string values, each equal to its own name, so
' callers can refer to fields in a result table without typing literal text.
Namespace DAL.Silos.DeliveryOrderLine
Public Module Fields

	''' <summary>
	''' These are plain Public fields rather than Const, so they can be reassigned at run time. Each
	''' starts out holding the text of its own name.
	''' </summary>
	Public APPROXWEIGHT As String = "APPROXWEIGHT"
	Public COLLECTIONDATE As String = "COLLECTIONDATE"
	Public COLLECTIONLOCATION As String = "COLLECTIONLOCATION"
	Public CURRENCYCODE As String = "CURRENCYCODE"
	Public DELIVERYLOCATION As String = "DELIVERYLOCATION"
	Public DELIVERYORDERLINEID As String = "DELIVERYORDERLINEID"
	Public DELIVERYSERVICELEVELID As String = "DELIVERYSERVICELEVELID"
	Public ISCANCELLED As String = "ISCANCELLED"
	Public ISCONFIRMED As String = "ISCONFIRMED"
	Public ISPENDING As String = "ISPENDING"
	Public LINEPRICE As String = "LINEPRICE"
	Public NOOFCASES As String = "NOOFCASES"
	Public NOOFPALLETS As String = "NOOFPALLETS"
	Public NOTE As String = "NOTE"
	Public PURCHASEORDERID As String = "PURCHASEORDERID"
	Public REDSEXCVAT As String = "REDSEXCVAT"
	Public RELATEDPURCHASEORDERID As String = "RELATEDPURCHASEORDERID"
	Public RELEASECODE As String = "RELEASECODE"
	Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
	Public SUBTITLETEXT As String = "SUBTITLETEXT"

End Module
End Namespace
