' Gives each delivery method field name as an upper-case string equal to the member's own name, so
' code can refer to a name through a member rather than a literal.
Namespace DAL.Silos.DeliveryMethod
	Public Module Fields

	  Public DELIVERYCOSTTYPEID As String = "DELIVERYCOSTTYPEID"
	  Public DELIVERYMETHODID As String = "DELIVERYMETHODID"
	  Public DELIVERYMETHODNAME As String = "DELIVERYMETHODNAME"
	  Public FLATCOST As String = "FLATCOST"
	  Public ISACTIVE As String = "ISACTIVE"
	  Public PACKINGCOSTUPTO12ITEM As String = "PACKINGCOSTUPTO12ITEM"
	  Public PACKINGCOSTUPTO1ITEM As String = "PACKINGCOSTUPTO1ITEM"
	  Public PACKINGCOSTUPTO3ITEM As String = "PACKINGCOSTUPTO3ITEM"
	  Public PACKINGCOSTUPTO6ITEM As String = "PACKINGCOSTUPTO6ITEM"
	  Public SHIPPINGCOSTFIRSTBATCH As String = "SHIPPINGCOSTFIRSTBATCH"
	  Public SHIPPINGCOSTSUBSEQUENTBATCH As String = "SHIPPINGCOSTSUBSEQUENTBATCH"
    ''' <summary>
    ''' These two fields hold counts of related band and item cost records.
    ''' </summary>
    Public DELIVERYBANDCOSTCOUNT As String = "DELIVERYBANDCOSTCOUNT"
    Public DELIVERYITEMCOSTCOUNT As String = "DELIVERYITEMCOSTCOUNT"

  End Module
End Namespace
