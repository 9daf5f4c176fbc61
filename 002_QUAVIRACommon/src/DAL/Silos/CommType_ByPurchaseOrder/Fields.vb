' Column name strings for this silo, including the key column, each equal to its own name.
Namespace DAL.Silos.CommType_ByPurchaseOrder

	Public Module Fields
		Public PURCHASEORDERID As String = "PURCHASEORDERID"

		Public COMMTYPEID As String = "COMMTYPEID"
		Public COMMTYPENAME As String = "COMMTYPENAME"

	End Module

End Namespace
