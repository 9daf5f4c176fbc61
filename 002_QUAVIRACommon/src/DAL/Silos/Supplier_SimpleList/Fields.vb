Namespace DAL.Silos.Supplier_SimpleList

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public SUPPLIERID As String = "SUPPLIERID"
		Public SUPPLIERNAME As String = "SUPPLIERNAME"

	End Module

End Namespace
