' Error types that screens name from the framework's root namespaces when they call SetAbortAndClose;
' each is logged as a screen critical error (19).
Namespace CloudStreet
  Public Enum ERRORTYPE
    UNKNOWN = 19
  End Enum

  Public Enum CommonExceptionErrorTypes
    InternalError = 19
  End Enum
End Namespace

Namespace CloudStreet.Enum
  Public Enum AppErrorType
    UnknownApplicationError = 19
  End Enum
End Namespace

Namespace CloudStreet.WinForms
  Public Enum ErrorTyp
    OtherException = 19
  End Enum
End Namespace
