Namespace DAL.Silos.Sage_ExportSalesInvoice

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ACCOUNT_REF As String = "ACCOUNT_REF"
		Public DEPT_NUMBER As String = "DEPT_NUMBER"
		Public DETAILS As String = "DETAILS"
		Public ID As String = "ID"
		Public INV_REF As String = "INV_REF"
		Public NET_AMOUNT As String = "NET_AMOUNT"
		Public NOMINAL_CODE As String = "NOMINAL_CODE"
		Public SALEDATE As String = "SALEDATE"
		Public TAX_CODE As String = "TAX_CODE"
		Public TYPE As String = "TYPE"

	End Module

End Namespace
