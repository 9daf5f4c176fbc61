Namespace DAL.Silos.Sage_RecordCount

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public CLIENTRECEIPTCOUNT As String = "CLIENTRECEIPTCOUNT"
		Public CUSTOMERCOUNT As String = "CUSTOMERCOUNT"
		Public JOURNALCOUNT As String = "JOURNALCOUNT"
		Public SALESINVOICECOUNT As String = "SALESINVOICECOUNT"
		Public SUPPLIERCOUNT As String = "SUPPLIERCOUNT"
		Public SUPPLIERINVOICECOUNT As String = "SUPPLIERINVOICECOUNT"

	End Module

End Namespace
