Namespace DAL.Silos.ProductVariety

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public PRODUCTID As String = "PRODUCTID"
		Public SORTORDER As String = "SORTORDER"
		Public VARIETYID As String = "VARIETYID"

	End Module

End Namespace
