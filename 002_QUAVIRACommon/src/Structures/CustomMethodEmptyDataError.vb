' Result of a custom method whose query returned no data. The constructor takes the empty-data
' messages from the CacheItem, flags the result as an empty-data and screen-data error, and logs
' it at once. The compiler fills in the caller's file path and member name through the Caller
' attributes, so the log names the screen and method that built the result.
Imports System.Runtime.CompilerServices

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Structures

    Public Class CustomMethodEmptyDataError
        Implements ICustomMethodResult

        Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
        Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
        Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
        Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
            Get
                ' True unless the CacheItem's EmptyDataErrorMessage is Nothing.
                Return Message IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
        Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
        Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException

        Public Sub New(cacheItem As CacheItem, <CallerFilePath()> Optional filePath As String = Nothing, <CallerMemberName()> Optional methodName As String = Nothing)
            ' Assigns the backing fields of the read-only auto properties; all must be set before
            ' LogError, which is passed the UserMessage and Message properties.
            _HasError = True
            _UserMessage = cacheItem.EmptyUserDataErrorMessage()
            _Message = cacheItem.EmptyDataErrorMessage
            _IsEmptyDataError = True
            _IsScreenDataException = True

            LogError($"{GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.CustomMethodDataError, UserMessage, 'The user UnivWpf will see
                     Message, 'This is the verbose error returned from the SQL stored procedure
                     Nothing, Nothing, Nothing, Nothing, Nothing, cacheItem.ParameterText, Nothing, Nothing, Nothing, Nothing)
        End Sub

    End Class

End Namespace
