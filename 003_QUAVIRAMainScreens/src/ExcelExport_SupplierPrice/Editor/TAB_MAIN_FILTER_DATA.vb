' Main-tab filter check that always reports valid, whatever fields hold.
Namespace ExcelExport_SupplierPrice.Editor

Friend Module TAB_MAIN_FILTER_DATA

  Public Function IsValid(fields As Fields) As Boolean
    Return True
  End Function

End Module

End Namespace
