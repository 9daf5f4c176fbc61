' Outcome of a job helper step: a critical error text, a user-facing text, a Boolean result, an
' optional integer value and informational text. Constructors build it from raw values, a
' CacheItem, a ProcResult, another JobHelperResult or an exception. Several add a caller-supplied
' prefix to the user text in the form prefix, colon, blank line, error. IsCriticalError is derived
' from the critical text, so any result with a non-empty CriticalErrorMessage counts as a failure.
Imports QUAVIRA.Common.DAL.Framework

Namespace Structures

    Public Class JobHelperResult

        Property CriticalErrorMessage As String
        Property UserErrorMessage As String
        Property ReturnResult As Boolean
        Property ReturnValue As Integer?
        Property Information As String
        ReadOnly Property IsCriticalError As Boolean
            Get
                ' Both Nothing and an empty string count as no error.
                Return Not String.IsNullOrEmpty(CriticalErrorMessage)
            End Get
        End Property

        Public Sub New(Optional criticalErrorMessage As String = Nothing, Optional information As String = Nothing, Optional returnResult As Boolean = False, Optional returnValue As Integer? = Nothing, Optional customErrorPrefix As String = Nothing)
            Me.CriticalErrorMessage = criticalErrorMessage
            Me.Information = information
            Me.ReturnResult = returnResult
            Me.ReturnValue = returnValue
            If customErrorPrefix IsNot Nothing Then
                ' For example, prefix "Saving order" and error "Timeout" give "Saving order:", two
                ' line breaks, then "Timeout". With a prefix but no error, the text ends after the
                ' colon and the breaks.
                Me.UserErrorMessage = String.Format("{0}:{1}{2}{3}", customErrorPrefix, vbCrLf, vbCrLf, criticalErrorMessage)
            Else
                Me.UserErrorMessage = Me.CriticalErrorMessage
            End If
        End Sub

        Public Sub New(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional customErrorPrefix As String = Nothing)
            ' Same precedence as CacheItemException: single-row wins over empty data, and
            ' ReturnResult stays False.
            If isSingleRowDataError Then
                CriticalErrorMessage = cacheItem.SingleRowDataErrorMessage
                UserErrorMessage = cacheItem.SingleRowUserDataErrorMessage(customErrorPrefix)
            Else
                If isEmptyDataError Then
                    CriticalErrorMessage = cacheItem.EmptyDataErrorMessage
                    UserErrorMessage = cacheItem.EmptyUserDataErrorMessage(customErrorPrefix)
                Else
                    CriticalErrorMessage = cacheItem.ExtendedErrorMessage
                    UserErrorMessage = cacheItem.UserErrorMessage(customErrorPrefix)
                End If
            End If
        End Sub

        Public Sub New(procResult As ProcResult, Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing)
            ' Uses ErrorMessage for the critical text, not the extended message used by the
            ' CacheItem path.
            CriticalErrorMessage = procResult.ErrorMessage
            UserErrorMessage = procResult.UserErrorMessage(customErrorPrefix, customValidationPrefix)

        End Sub

        Public Sub New(jobHelperResult As JobHelperResult, customErrorPrefix As String)
            CriticalErrorMessage = jobHelperResult.CriticalErrorMessage
            Information = jobHelperResult.Information
            ReturnResult = jobHelperResult.ReturnResult
            ReturnValue = jobHelperResult.ReturnValue
            UserErrorMessage = String.Format("{0}:{1}{2}{3}", customErrorPrefix, vbCrLf, vbCrLf, CriticalErrorMessage)
        End Sub

        Public Sub New(ex As Exception, customErrorPrefix As String)
            CriticalErrorMessage = ex.Message
            UserErrorMessage = String.Format("{0}:{1}{2}{3}", customErrorPrefix, vbCrLf, vbCrLf, CriticalErrorMessage)
        End Sub

    End Class

End Namespace
