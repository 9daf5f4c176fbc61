Public Module Constants
    ''' <summary>
    ''' Holds no trailing space or punctuation, so callers supply their own.
    ''' </summary>
    Public Const AN_ERROR_OCCURRED_WHILE As String = "An error occurred while"
End Module
