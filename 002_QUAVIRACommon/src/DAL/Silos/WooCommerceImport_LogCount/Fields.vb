Namespace DAL.Silos.WooCommerceImport_LogCount

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public RETRYCOUNT As String = "RETRYCOUNT"

	End Module

End Namespace
