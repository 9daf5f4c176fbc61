Namespace Structures

    ''' <summary>
    ''' The error types screens pass to SetAbortAndClose for an unexpected exception; each is logged as a
    ''' screen critical error.
    ''' </summary>
    Public Enum ScreenErrorType
        unidentifiedFormError = DAL.Constants.Enums.ErrorType.ScreenCriticalError
        ScreenLoadError = DAL.Constants.Enums.ErrorType.ScreenCriticalError
        ScreenRefreshError = DAL.Constants.Enums.ErrorType.ScreenCriticalError
        CustomCodeUnhandledException = DAL.Constants.Enums.ErrorType.ScreenCriticalError
        ScreenInitialisationUnhandledException = DAL.Constants.Enums.ErrorType.ScreenCriticalError
        ScreenRefreshUnhandledException = DAL.Constants.Enums.ErrorType.ScreenCriticalError
        Unknown = DAL.Constants.Enums.ErrorType.ScreenCriticalError
    End Enum

    Public Enum ScreenErrorTypes
        Unhandled = DAL.Constants.Enums.ErrorType.ScreenCriticalError
    End Enum

End Namespace
