Namespace DAL.Silos.Supplier_Search

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ISACTIVE As String = "ISACTIVE"
		Public SUPPLIERID As String = "SUPPLIERID"
		Public SUPPLIERNAME As String = "SUPPLIERNAME"
		Public SUPPLIERTYPENAME As String = "SUPPLIERTYPENAME"

	End Module

End Namespace
