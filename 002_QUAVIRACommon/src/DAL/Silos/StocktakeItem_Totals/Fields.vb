' Column names of the stocktake item totals rows, each value equal to its member name; ApplyLinq
' reads ISNOTASPLANNED, ISNOTEMPTYLOCATION and PRODUCTID through these.
Namespace DAL.Silos.StocktakeItem_Totals
Public Module Fields

	Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
	Public COSTPRICEDIFFERENCE As String = "COSTPRICEDIFFERENCE"
	Public EXPECTEDITEMQTY As String = "EXPECTEDITEMQTY"
	Public ISNOTASPLANNED As String = "ISNOTASPLANNED"
	Public ISNOTEMPTYLOCATION As String = "ISNOTEMPTYLOCATION"
	Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
	Public ITEMQTYDIFFERENCE As String = "ITEMQTYDIFFERENCE"
	Public LINECOSTPRICE As String = "LINECOSTPRICE"
	Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
	Public PRODUCTID As String = "PRODUCTID"
	Public STOCKTAKEID As String = "STOCKTAKEID"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
