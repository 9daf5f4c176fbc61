' Error types that screens name from the framework's root namespaces when they call SetAbortAndClose;
' each is logged as a screen critical error (19).
Namespace CloudStreet
  Public Enum ERRORTYPE
    UNKNOWN = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum CommonExceptionErrorTypes
    InternalError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum
End Namespace

Namespace CloudStreet.Enum
  Public Enum AppErrorType
    UnknownApplicationError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum
End Namespace

Namespace CloudStreet.WinForms
  Public Enum ErrorTyp
    OtherException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum
End Namespace
