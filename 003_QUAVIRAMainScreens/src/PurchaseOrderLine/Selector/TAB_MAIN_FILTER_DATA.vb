' Validation hook for the main filter tab. It accepts every Fields instance it is given.
Namespace PurchaseOrderLine.Selector

#Region " TAB MAIN FILTER DATA "

    Friend Module TAB_MAIN_FILTER_DATA

        Public Function IsValid(ByVal fields As Fields) As Boolean
            Return True
        End Function

    End Module

#End Region

End Namespace
