Public Module Constants
    ''' <summary>
    ''' Holds no trailing space or punctuation, so callers supply their own.
    ''' </summary>
    Public Const AN_ERROR_OCCURRED_WHILE As String = "An error occurred while"

    ''' <summary>
    ''' The error type screens pass to SetAbortAndClose for an unexpected exception: a screen critical error.
    ''' </summary>
    Public Enum ScreenDataErrorType
        Unknown = DAL.Constants.Enums.ErrorType.ScreenCriticalError
    End Enum
End Module
