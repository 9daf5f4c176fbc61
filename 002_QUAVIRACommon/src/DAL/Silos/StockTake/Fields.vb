' Column-name strings for the stock take data; each value is spelled the same as its member name.
Namespace DAL.Silos.StockTake
	''' <summary>
	''' These are Public fields rather than constants, so any caller can reassign them.
	''' </summary>
	Public Module Fields
		Public ADDEDDATETIME As String = "ADDEDDATETIME"
		Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
		Public LOCATIONID As String = "LOCATIONID"
		Public STOCKTAKEID As String = "STOCKTAKEID"
		Public STOCKTAKEITEMCOUNT As String = "STOCKTAKEITEMCOUNT"
		Public STOCKTAKEITEMTOTALCOUNT As String = "STOCKTAKEITEMTOTALCOUNT"
		Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"
		Public SUBTITLETEXT As String = "SUBTITLETEXT"
		Public STOCKTAKEITEM_INVALIDCORRECTIONCOUNT As String = "STOCKTAKEITEM_INVALIDCORRECTIONCOUNT"
		Public HASINVALIDCORRECTION As String = "HASINVALIDCORRECTION"
	End Module
End Namespace
