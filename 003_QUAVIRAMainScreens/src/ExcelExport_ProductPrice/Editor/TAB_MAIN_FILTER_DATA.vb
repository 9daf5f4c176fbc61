' Main tab filter validation; this returns True for any Fields passed.
Namespace ExcelExport_ProductPrice.Editor
Module TAB_MAIN_FILTER_DATA

	Public Function IsValid(fields As Fields) As Boolean

		Return True

	End Function

End Module
End Namespace
