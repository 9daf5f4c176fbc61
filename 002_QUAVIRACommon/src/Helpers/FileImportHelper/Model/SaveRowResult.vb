' Result returned by the per-row save delegate; a failed result stops the import, and its message
' is quoted with the row number.
Namespace Helpers.FileImportHelper.Model
    Public Structure SaveRowResult
        Public ReadOnly Property [ErrorMessage] As String
        Public ReadOnly Property IsSuccess As Boolean

        Public Sub New(Optional [errorMessage] As String = Nothing, Optional isSuccess As Boolean = True)
            Me.ErrorMessage = [errorMessage]
            Me.IsSuccess = isSuccess
        End Sub
    End Structure
End Namespace
