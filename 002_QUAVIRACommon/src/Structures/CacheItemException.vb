' Exception that carries a detailed message (the Exception Message) and a separate message for the
' user, plus the parameter text and which kind of data error occurred. One constructor derives
' everything from a CacheItem. The other takes a plain message, uses it for both texts and leaves
' CacheItem as Nothing.
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework

Namespace Structures

    Public Class CacheItemException
        Inherits Exception

        Property CacheItem As CacheItem
        Property UserErrorMessage As String
        Property ParameterText As String
        Property IsSingleRowDataError As Boolean
        Property IsEmptyDataError As Boolean

        Public Sub New(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
            ' Single-row takes precedence: with both flags True, the single-row messages are used
            ' and the empty-data ones are ignored, though both flags are still stored.
            MyBase.New(If(isSingleRowDataError, cacheItem.SingleRowDataErrorMessage, If(isEmptyDataError, cacheItem.EmptyDataErrorMessage, cacheItem.ExtendedErrorMessage)))
            If isSingleRowDataError Then
                UserErrorMessage = cacheItem.SingleRowUserDataErrorMessage()
            Else
                If isEmptyDataError Then
                    UserErrorMessage = cacheItem.EmptyUserDataErrorMessage()
                Else
                    UserErrorMessage = cacheItem.UserErrorMessage()
                End If
            End If
            ParameterText = cacheItem.ParameterText
            Me.CacheItem = cacheItem
            Me.IsSingleRowDataError = isSingleRowDataError
            Me.IsEmptyDataError = isEmptyDataError
        End Sub

        Public Sub New(message As String, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional innerException As Exception = Nothing, Optional parameterText As String = Nothing)
            MyBase.New(message, innerException)
            ' There is no separate user text here, so the user sees the same message that the
            ' Exception carries.
            UserErrorMessage = message
            Me.IsSingleRowDataError = isSingleRowDataError
            Me.IsEmptyDataError = isEmptyDataError
            Me.ParameterText = parameterText
        End Sub

    End Class

End Namespace
