' Validation check that accepts any filter fields, so it never blocks.
Namespace Product.Selector
    Module TAB_MAIN_FILTER_DATA
        Public Function IsValid(fields As Fields) As Boolean
            Return True
        End Function
    End Module
End Namespace
