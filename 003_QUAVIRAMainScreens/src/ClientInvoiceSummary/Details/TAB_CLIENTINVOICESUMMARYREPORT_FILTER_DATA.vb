' Validation for the report tab's filter, which accepts any fields and always returns True.
Namespace ClientInvoiceSummary.Details
Module TAB_CLIENTINVOICESUMMARYREPORT_FILTER_DATA

	Public Function IsValid(fields As Fields) As Boolean

		Return True
	End Function

End Module
End Namespace
