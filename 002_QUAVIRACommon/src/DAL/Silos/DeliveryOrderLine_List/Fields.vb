' Names the columns of the DeliveryOrderLine_List result as string fields whose values match their
' names, so code that reads the cached table can refer to columns without literal text.
Namespace DAL.Silos.DeliveryOrderLine_List
Public Module Fields

	Public COLLECTIONDATE As String = "COLLECTIONDATE"
	Public CURRENCYCODE As String = "CURRENCYCODE"
	Public DELIVERYORDERLINEID As String = "DELIVERYORDERLINEID"
	Public DELIVERYSERVICELEVELNAME As String = "DELIVERYSERVICELEVELNAME"
	Public LINEPRICE As String = "LINEPRICE"
	Public PURCHASEORDERID As String = "PURCHASEORDERID"
	Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
	Public REDSEXCVAT As String = "REDSEXCVAT"
	Public SHORTCOLLECTIONLOCATION As String = "SHORTCOLLECTIONLOCATION"
	Public SHORTDELIVERYLOCATION As String = "SHORTDELIVERYLOCATION"
    Public ITEMDELIVERYCOST As String = "ITEMDELIVERYCOST"
    Public ITEMREDSCOST As String = "ITEMREDSCOST"
    Public TOTALITEMQTY As String = "TOTALITEMQTY"

	''' <summary>
	''' This second group repeats column names that the DeliveryOrderLine Fields module also
	''' declares. Each module has its own copy, so a change to one does not reach the other.
	''' </summary>
	Public APPROXWEIGHT As String = "APPROXWEIGHT"
	Public COLLECTIONLOCATION As String = "COLLECTIONLOCATION"
	Public DELIVERYLOCATION As String = "DELIVERYLOCATION"
	Public NOOFCASES As String = "NOOFCASES"
	Public NOOFPALLETS As String = "NOOFPALLETS"
	Public NOTE As String = "NOTE"
	Public RELEASECODE As String = "RELEASECODE"
	Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"

End Module
End Namespace
