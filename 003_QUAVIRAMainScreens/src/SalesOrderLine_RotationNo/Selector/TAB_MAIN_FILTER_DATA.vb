' Main-tab filter check; IsValid returns True for any Fields argument.
Namespace SalesOrderLine_RotationNo.Selector
Friend Module TAB_MAIN_FILTER_DATA

    Public Function IsValid(ByVal fields As Fields) As Boolean

        Return True

    End Function

End Module

End Namespace
