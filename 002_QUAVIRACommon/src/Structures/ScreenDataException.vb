' Exception raised for screens, adding an ErrorType that classifies it as a data error or a
' cache-item error. Besides the base constructors, it can be built from an existing
' CacheItemException or from a custom method result, copying their messages and flags. In both of
' those cases CacheItem stays Nothing.
Namespace Structures

    Public Class ScreenDataException
        Inherits CacheItemException

        ''' <summary>
        ''' The error types screens pass to SetAbortAndClose for an exception that is not a ScreenDataException.
        ''' </summary>
        Public Enum ErrorTypes
            Exception = DAL.Constants.Enums.ErrorType.ScreenCriticalError
        End Enum

        Public ReadOnly Property ErrorType As DAL.Constants.Enums.ErrorType
            Get
                ' Either data flag gives ScreenDataError. For example, an exception built from a
                ' single-row result reports ScreenDataError, and one built from a
                ' CustomMethodError reports ScreenCacheItemError.
                If IsSingleRowDataError OrElse IsEmptyDataError Then
                    Return DAL.Constants.Enums.ErrorType.ScreenDataError
                End If
                Return DAL.Constants.Enums.ErrorType.ScreenCacheItemError
            End Get
        End Property

#Region "Constructors"

        Public Sub New(cacheItem As DAL.Framework.CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
            MyBase.New(cacheItem, isSingleRowDataError, isEmptyDataError)
        End Sub

        Public Sub New(message As String, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional innerException As Exception = Nothing, Optional parameterText As String = Nothing)
            MyBase.New(message, isSingleRowDataError, isEmptyDataError, innerException, parameterText)
        End Sub

        Public Sub New(cacheItemException As CacheItemException)
            MyBase.New(cacheItemException.Message, cacheItemException.IsSingleRowDataError, cacheItemException.IsEmptyDataError, cacheItemException.InnerException, cacheItemException.ParameterText)
            ' Overwrites the base constructor's assignment, which copied Message, so the original
            ' user text is kept.
            UserErrorMessage = cacheItemException.UserErrorMessage
        End Sub

        Public Sub New(customMethodResult As ICustomMethodResult)
            ' No inner exception or parameter text is passed on from the result.
            MyBase.New(customMethodResult.Message, customMethodResult.IsSingleRowDataError, customMethodResult.IsEmptyDataError)
            UserErrorMessage = customMethodResult.UserMessage
        End Sub

#End Region


    End Class

End Namespace
