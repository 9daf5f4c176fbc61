Namespace Producer.List
Module FILTER_PANEL_DATA

    ''' <summary>
    ''' The only filter is the search text, which has no cached list behind it.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        Return True
    End Function

End Module
End Namespace
