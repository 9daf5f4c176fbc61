Namespace DAL.Silos.Sage_ExportSupplierInvoice

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ACCOUNT_REF As String = "ACCOUNT_REF"
		Public CURRENCY As String = "CURRENCY"
		Public DETAILS As String = "DETAILS"
		Public FOREIGN_NET_AMOUNT As String = "FOREIGN_NET_AMOUNT"
		Public FOREIGN_RATE As String = "FOREIGN_RATE"
		Public ID As String = "ID"
		Public INVOICEDATE As String = "INVOICEDATE"
		Public INV_REF As String = "INV_REF"
		Public NET_AMOUNT As String = "NET_AMOUNT"
		Public NOMINAL_CODE As String = "NOMINAL_CODE"
		Public TAX_CODE As String = "TAX_CODE"
		Public TYPE As String = "TYPE"

	End Module

End Namespace
