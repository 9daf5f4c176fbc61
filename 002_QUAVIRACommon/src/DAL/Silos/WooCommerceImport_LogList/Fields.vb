Namespace DAL.Silos.WooCommerceImport_LogList

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public SALESORDERWOOCOMMERCEID As String = "SALESORDERWOOCOMMERCEID"

	End Module

End Namespace
