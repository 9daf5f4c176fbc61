' Cancellation result for a custom method. It has no constructor and no initializers, so every
' property keeps its default: Success, HasError and HasMessage are False and both messages are
' Nothing.
Namespace Structures

    Public Class CustomMethodCancel
        Implements ICustomMethodResult

        Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
        Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
        ''' <summary>
        ''' A cancel differs from a success only in that Success is False, while HasError is also
        ''' False.
        ''' </summary>
        Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
        Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
        Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
        Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
        Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException

    End Class

End Namespace
