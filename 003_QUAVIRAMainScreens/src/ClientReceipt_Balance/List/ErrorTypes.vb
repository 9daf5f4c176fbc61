Namespace ClientReceipt_Balance.List.Structures

  ''' <summary>
  ''' The error type BusinessLogic passes to SetAbortAndClose: a screen critical error (19).
  ''' </summary>
  Public Enum RENNONOR_LogErrorType
    ScreenError = 19
  End Enum

End Namespace
