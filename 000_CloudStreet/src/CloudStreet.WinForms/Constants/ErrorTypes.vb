Namespace CloudStreet.WinForms.Constants

  ' The error types the screens pass to Configuration.SetAbortAndClose. The main form logs the abort with
  ' the error type when it is above 0; every member here carries the log code of a screen critical error (19).

  Public Enum ErrorTypes
    ''' <summary>
    ''' Every member of every enum here shares one Integer value, so the members compare equal to
    ''' each other: ErrorTypes.Critical = ErrorTypes.Unknown is True. A Select Case over these
    ''' members therefore always runs the first matching Case listed and never the later ones.
    ''' </summary>
    APPLICATION_ERROR = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Critical = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Error_Unexpected_Type2 = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Exception = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    FormatException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    General = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    GeneralError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    InitialisationException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Other = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    StatusLineInfoMessage = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Undefined = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Unhandled = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    UnHandledProgramError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Unknown = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    UnknownError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  ''' <summary>
  ''' The DAL constant is written with its full namespace because, inside this namespace, a bare
  ''' ErrorType names this enum and not the DAL one. ToString and Enum.GetName on a value shared by
  ''' many names return one of those names, and .NET leaves unspecified which one, so a logged name
  ''' may differ from the member the caller passed.
  ''' </summary>
  Public Enum ErrorType
    CodeError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    CriticalError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Exception = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    ExceptionCaught = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    MethodNotCoded = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Other = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    OtherError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Rethrow = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    ScreenConfiguration = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    ScreenInitialisation = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    SystemError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    TryCatchError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Undefined = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Unexpected = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Unknown = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Unspecified = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    UnspecifiedError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    ''' <summary>
    ''' The members from ExceptionStop to the end have the same value as those above them, so adding
    ''' a member here gives callers a new name but no new value.
    ''' </summary>
    ExceptionStop = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Unhandled = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    UnResolvable = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    CODE_EXCEPTION = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    NonDataException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  ''' <summary>
  ''' A variable of any of these enums that is never assigned holds 0, which matches none of their
  ''' members. By the rule in the file's opening comment, a 0 passed to SetAbortAndClose is not
  ''' logged.
  ''' </summary>
  Public Enum AbortAndCloseMessageType
    UnexpectedCriticalError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  ''' <summary>
  ''' ERROR_TYPE differs from ErrorType above only by its underscore. VB names ignore case, so
  ''' another enum in this namespace spelled errortype would clash with ErrorType.
  ''' </summary>
  Public Enum ERROR_TYPE
    ScreenFailure = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Unexpected = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    UnhandledException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ApplicationErrorType
    ''' <summary>
    ''' Enum.Parse returns the same value for either name here. A name read back from a value cannot
    ''' show which of the two was first given.
    ''' </summary>
    ERR019 = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    GenericFatalError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ErrorTypeCode
    ''' <summary>
    ''' VB callers may write UnExpected as Unexpected. However, Enum.Parse compares case unless
    ''' ignoreCase is True. For example, Enum.Parse(GetType(ErrorTypeCode), "Unexpected") throws
    ''' ArgumentException, while the same text parses for SystemError and ErrMsgCategory.
    ''' </summary>
    UnExpected = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ProcErrorType
    GenericException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ErrorTypeEnum
    ''' <summary>
    ''' Default is a VB keyword, so the member name must be bracketed.
    ''' </summary>
    [Default] = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    Generic = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    UnhandledException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    GeneralError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum GeneralErrorType
    Other = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ControlException
    ''' <summary>
    ''' Both members share one value, so code that receives a ControlException cannot tell which of
    ''' the two was passed.
    ''' </summary>
    ExceptionTypeId = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    UnexpectedExceptionLayoutTypeId = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ErrorNumberEnum
    errUnexpectedSystemError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum SystemError
    Unexpected = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ApplicationError
    UnidentifiedError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum UserErrorType
    ProgramError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ScreenDataErrorType
    ErrorOccurred = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum StandardError
    UnhandledException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ControlErrorType
    UnExpectedException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ErrorStatus
    ''' <summary>
    ''' Enum member values are compile-time constants, so each is copied into this assembly when it
    ''' is built. If the DAL constant changes, this assembly must be rebuilt, or all of these enums
    ''' keep the old number.
    ''' </summary>
    Abort = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ExceptionTypes
    BusinessLogic = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    ScreenError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ErrorCodes
    Unexpected_Error = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ErrMsgCategory
    Unexpected = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ScreenErrorTypes
    SystemError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum DataErrorType
    UnHandledException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ProcResultErrorType
    ''' <summary>
    ''' Exception and RunTime are interchangeable. An If or Select Case that tests for either one is
    ''' also met by the other.
    ''' </summary>
    Exception = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    RunTime = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum FatalErrorType
    Unknown = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum CacheItemExceptionType
    UnhandledException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ApplicationErrors
    ScreenLoadError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum SystemErrorType
    ScreenApplicationError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ScreenAbortAndCloseCode
    UnexpectedError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ResultType
    ''' <summary>
    ''' [Enum].IsDefined is True only for the one shared value. Casting any other Integer to
    ''' ResultType, such as 0, gives a value that IsDefined rejects.
    ''' </summary>
    UnknownError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum DataErrorTypes
    General = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum DATA_TYPE
    APPLICATION_ERROR = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum AbortReason
    UnhandledError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum CommonErrorTypes
    ScreenCorruption = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum CloudStreetErrorType
    ''' <summary>
    ''' Callers of SetAbortAndClose may pass a member of any of these enums. Because the DAL
    ''' constant sets every value, each abort is logged under the same code whichever enum it came
    ''' from.
    ''' </summary>
    InitialiseScreen = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ApplicationExceptionTypes
    UnHandledException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum Errors
    CUSTOM_SCREEN_CODE_EXCEPTION = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum CriticalErrorType
    Unspecified = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ExceptionDataType
    UnhandledException = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum ErrorTypeCodes
    UnexpectedError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

  Public Enum UserErrorMessageType
    ScreenDataError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
    ''' <summary>
    ''' Both message types share one value. A handler that needs to tell screen data errors from
    ''' initialisation errors cannot do it by comparing these members.
    ''' </summary>
    ScreenInitialisationError = QUAVIRA.Common.DAL.Constants.ErrorType.ScreenCriticalError
  End Enum

End Namespace
