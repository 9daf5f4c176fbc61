' Validates main filter tab fields; every input, even Nothing, passes.
Namespace Client_WithAdd.Selector
Module TAB_MAIN_FILTER_DATA
    Public Function IsValid(fields As Fields) As Boolean
        Return True
    End Function
End Module
End Namespace
