' Validation failure result for a custom method. Its single constructor marks it as an error and
' shows the user the same text it records in Message.
Imports QUAVIRA.Common.DAL.Framework

Namespace Structures

    Public Class CustomMethodValidation
        Implements ICustomMethodResult

        Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
        Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
        Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
        Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
            Get
                Return Message IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
        Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
        Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException

        Public Sub New(message As String)
            ' HasError is True even though this is a validation, while Success stays False and
            ' none of the data-error or screen flags are set.
            _HasError = True
            _Message = message
            _UserMessage = message
        End Sub

    End Class

End Namespace
