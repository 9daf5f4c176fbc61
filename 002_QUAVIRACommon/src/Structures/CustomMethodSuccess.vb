' Success result for a custom method. Success is initialized to True and every other property
' keeps its default, so HasError and HasMessage are False and Message and UserMessage are Nothing.
Namespace Structures

    Public Class CustomMethodSuccess
        Implements ICustomMethodResult

        Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
        Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
        ''' <summary>
        ''' This is the only property with an initializer, and there is no constructor to change any
        ''' value.
        ''' </summary>
        Public ReadOnly Property Success As Boolean = True Implements ICustomMethodResult.Success
        Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
        Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
        Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
        Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException

    End Class

End Namespace
