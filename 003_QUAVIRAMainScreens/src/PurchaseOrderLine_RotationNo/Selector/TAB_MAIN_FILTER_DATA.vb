' Validates main-tab filter fields by accepting every input, including Nothing.
Namespace PurchaseOrderLine_RotationNo.Selector
Module TAB_MAIN_FILTER_DATA
    Public Function IsValid(fields As Fields) As Boolean

        Return True
    End Function
End Module
End Namespace
