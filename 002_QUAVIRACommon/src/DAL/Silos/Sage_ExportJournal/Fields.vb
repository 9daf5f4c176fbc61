' Public module fields hold column name strings, each value matching its own field name.
Namespace DAL.Silos.Sage_ExportJournal
	Public Module Fields

		Public BANK_CODE As String = "BANK_CODE"
		''' <summary>
		''' Brackets let the keyword Date serve as a field name; TYPE below is escaped the same way.
		''' </summary>
		Public [DATE] As String = "DATE"
		Public DETAILS As String = "DETAILS"
		Public ERRORTEXT As String = "ERRORTEXT"
		Public ID As String = "ID"
		Public INV_REF As String = "INV_REF"
		Public ISFAILED As String = "ISFAILED"
		Public JOURNALDATE As String = "JOURNALDATE"
		Public NET_AMOUNT As String = "NET_AMOUNT"
		Public NOMINAL_CODE As String = "NOMINAL_CODE"
		Public POSTED_DATE As String = "POSTED_DATE"
		Public TAX_AMOUNT As String = "TAX_AMOUNT"
		Public TAX_CODE As String = "TAX_CODE"
		Public [TYPE] As String = "TYPE"

	End Module
End Namespace
