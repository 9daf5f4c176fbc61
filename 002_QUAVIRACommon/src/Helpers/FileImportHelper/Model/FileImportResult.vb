' Immutable outcome of an import: whether it succeeded and, when given, a message saying why it
' failed.
Namespace Helpers.FileImportHelper.Model
    Public Structure FileImportResult
        Public ReadOnly Property IsSuccess As Boolean
        Public ReadOnly Property [ErrorMessage] As String

        Public Sub New(isSuccess As Boolean, Optional [errorMessage] As String = Nothing)
            Me.IsSuccess = isSuccess
            Me.ErrorMessage = [errorMessage]
        End Sub
    End Structure
End Namespace
