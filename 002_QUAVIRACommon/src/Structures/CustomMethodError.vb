' General failure result for a custom method, built from a plain message, a job helper result, a
' local job execution result, a CacheItem or a ProcResult. Each constructor sets HasError and
' fills the detailed Message and the user-facing UserMessage from its source. Only the CacheItem
' and ProcResult constructors log, using the caller's file path and member name supplied by the
' Caller attributes. Only the CacheItem constructor marks the result as a screen-data exception.
Imports System.Runtime.CompilerServices

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs.Models

Namespace Structures

    Public Class CustomMethodError
        Implements ICustomMethodResult

        Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
        Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
        Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
        Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
            Get
                ' True for every constructor unless its source text is Nothing, for example a
                ' JobHelperResult with no CriticalErrorMessage.
                Return Message IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
        Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
        Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException

        Public Sub New(message As String)
            _HasError = True
            _Message = message
            _UserMessage = message
        End Sub

        Public Sub New(jobHelperResult As JobHelperResult)
            _HasError = True
            _Message = jobHelperResult.CriticalErrorMessage
            ' Falls back to the critical text when the helper has no user message; If with two
            ' operands tests only for Nothing, so an empty user message is kept.
            _UserMessage = If(jobHelperResult.UserErrorMessage, jobHelperResult.CriticalErrorMessage)

        End Sub

        Public Sub New(jobExecutionResult As JobExecutionResult)
            _HasError = True
            _Message = jobExecutionResult.JobErrorMessage
            ' The user message puts the job error after a shared prefix and a blank line, while
            ' Message keeps the bare job error.
            _UserMessage = $"{AN_ERROR_OCCURRED_WHILE} executing the local job:{vbCrLf}{vbCrLf}{jobExecutionResult.JobErrorMessage}"
        End Sub

        Public Sub New(cacheItem As CacheItem, <CallerFilePath()> Optional filePath As String = Nothing, <CallerMemberName()> Optional methodName As String = Nothing)
            _HasError = True
            _Message = cacheItem.ExtendedErrorMessage
            _UserMessage = cacheItem.UserErrorMessage()
            ' Set only here, so results from the other constructors report IsScreenDataException
            ' as False.
            _IsScreenDataException = True

            LogError($"{GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.CustomMethodCacheItemError, UserMessage, 'The user UnivWpf will see
                     Message, 'This is the verbose error returned from the SQL stored procedure
                     Nothing, Nothing, Nothing, Nothing, Nothing, cacheItem.ParameterText, Nothing, Nothing, Nothing, Nothing)
        End Sub

        Public Sub New(procResult As ProcResult, <CallerFilePath()> Optional filePath As String = Nothing, <CallerMemberName()> Optional methodName As String = Nothing)
            _HasError = True
            ' Unlike the CacheItem constructor, this one leaves IsScreenDataException False.
            _Message = procResult.ExtendedErrorMessage
            _UserMessage = procResult.UserErrorMessage()
            If procResult.IsNotValidation Then 'We don't log the validations here no matter the level of logging as they get logged when the validation rules are triggered in CacheItemValidationRules.vb
                LogError($"{GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.CustomMethodProcResultError, UserMessage, 'The user UnivWpf will see
                         Message, 'This is the verbose error returned from the SQL stored procedure
                         Nothing, Nothing, Nothing, Nothing, Nothing, procResult.ParameterText, Nothing, Nothing, Nothing, Nothing)
            End If
        End Sub

    End Class

End Namespace
