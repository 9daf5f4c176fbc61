' Reports the main tab filters as valid, returning True for any fields.
Namespace SalesOrderLine.Selector
Module TAB_MAIN_FILTER_DATA

    Public Function IsValid(fields As Fields) As Boolean

        With fields


            Return True
        End With

    End Function

End Module
End Namespace
