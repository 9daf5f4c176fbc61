' IsValid for the main tab's filters accepts any input.
Namespace PurchaseOrder.Selector

Module TAB_MAIN_FILTER_DATA

  Public Function IsValid(fields As Fields) As Boolean
    Return True
  End Function

End Module

End Namespace
