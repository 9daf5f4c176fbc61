Namespace CloudStreet.WinForms.Constants

  ' The error types the screens pass to Configuration.SetAbortAndClose. The main form logs the abort with
  ' the error type when it is above 0; every member here carries the log code of a screen critical error (19).

  Public Enum ErrorTypes
    APPLICATION_ERROR = 19
    Critical = 19
    Error_Unexpected_Type2 = 19
    Exception = 19
    FormatException = 19
    General = 19
    GeneralError = 19
    InitialisationException = 19
    Other = 19
    StatusLineInfoMessage = 19
    Undefined = 19
    Unhandled = 19
    UnHandledProgramError = 19
    Unknown = 19
    UnknownError = 19
  End Enum

  Public Enum ErrorType
    CodeError = 19
    CriticalError = 19
    Exception = 19
    ExceptionCaught = 19
    MethodNotCoded = 19
    Other = 19
    OtherError = 19
    Rethrow = 19
    ScreenConfiguration = 19
    ScreenInitialisation = 19
    SystemError = 19
    TryCatchError = 19
    Undefined = 19
    Unexpected = 19
    Unknown = 19
    Unspecified = 19
    UnspecifiedError = 19
    ExceptionStop = 19
    Unhandled = 19
    UnResolvable = 19
    CODE_EXCEPTION = 19
    NonDataException = 19
  End Enum

  Public Enum AbortAndCloseMessageType
    UnexpectedCriticalError = 19
  End Enum

  Public Enum ERROR_TYPE
    ScreenFailure = 19
    Unexpected = 19
    UnhandledException = 19
  End Enum

  Public Enum ApplicationErrorType
    ERR019 = 19
    GenericFatalError = 19
  End Enum

  Public Enum ErrorTypeCode
    UnExpected = 19
  End Enum

  Public Enum ProcErrorType
    GenericException = 19
  End Enum

  Public Enum ErrorTypeEnum
    [Default] = 19
    Generic = 19
    UnhandledException = 19
    GeneralError = 19
  End Enum

  Public Enum GeneralErrorType
    Other = 19
  End Enum

  Public Enum ControlException
    ExceptionTypeId = 19
    UnexpectedExceptionLayoutTypeId = 19
  End Enum

  Public Enum ErrorNumberEnum
    errUnexpectedSystemError = 19
  End Enum

  Public Enum SystemError
    Unexpected = 19
  End Enum

  Public Enum ApplicationError
    UnidentifiedError = 19
  End Enum

  Public Enum UserErrorType
    ProgramError = 19
  End Enum

  Public Enum ScreenDataErrorType
    ErrorOccurred = 19
  End Enum

  Public Enum StandardError
    UnhandledException = 19
  End Enum

  Public Enum ControlErrorType
    UnExpectedException = 19
  End Enum

  Public Enum ErrorStatus
    Abort = 19
  End Enum

  Public Enum ExceptionTypes
    BusinessLogic = 19
    ScreenError = 19
  End Enum

  Public Enum ErrorCodes
    Unexpected_Error = 19
  End Enum

  Public Enum ErrMsgCategory
    Unexpected = 19
  End Enum

  Public Enum ScreenErrorTypes
    SystemError = 19
  End Enum

  Public Enum DataErrorType
    UnHandledException = 19
  End Enum

  Public Enum ProcResultErrorType
    Exception = 19
    RunTime = 19
  End Enum

  Public Enum FatalErrorType
    Unknown = 19
  End Enum

  Public Enum CacheItemExceptionType
    UnhandledException = 19
  End Enum

  Public Enum ApplicationErrors
    ScreenLoadError = 19
  End Enum

  Public Enum SystemErrorType
    ScreenApplicationError = 19
  End Enum

  Public Enum ScreenAbortAndCloseCode
    UnexpectedError = 19
  End Enum

  Public Enum ResultType
    UnknownError = 19
  End Enum

  Public Enum DataErrorTypes
    General = 19
  End Enum

  Public Enum DATA_TYPE
    APPLICATION_ERROR = 19
  End Enum

  Public Enum AbortReason
    UnhandledError = 19
  End Enum

  Public Enum CommonErrorTypes
    ScreenCorruption = 19
  End Enum

  Public Enum CloudStreetErrorType
    InitialiseScreen = 19
  End Enum

  Public Enum ApplicationExceptionTypes
    UnHandledException = 19
  End Enum

  Public Enum Errors
    CUSTOM_SCREEN_CODE_EXCEPTION = 19
  End Enum

  Public Enum CriticalErrorType
    Unspecified = 19
  End Enum

  Public Enum ExceptionDataType
    UnhandledException = 19
  End Enum

  Public Enum ErrorTypeCodes
    UnexpectedError = 19
  End Enum

  Public Enum UserErrorMessageType
    ScreenDataError = 19
    ScreenInitialisationError = 19
  End Enum

End Namespace
