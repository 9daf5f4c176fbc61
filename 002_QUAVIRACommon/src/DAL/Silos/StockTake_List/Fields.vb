Namespace DAL.Silos.StockTake_List

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
		Public ADDEDDATETIME As String = "ADDEDDATETIME"
		Public CONFIRMEDBYUSERDISPLAYNAME As String = "CONFIRMEDBYUSERDISPLAYNAME"
		Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
		Public COSTPRICEDIFFERENCE As String = "COSTPRICEDIFFERENCE"
		Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
		Public LOCATIONID As String = "LOCATIONID"
		Public LOCATIONNAME As String = "LOCATIONNAME"
		Public STOCKTAKEID As String = "STOCKTAKEID"
		Public STOCKTAKETYPENAME As String = "STOCKTAKETYPENAME"
		Public TOTALCOSTPRICE As String = "TOTALCOSTPRICE"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

	End Module

End Namespace
