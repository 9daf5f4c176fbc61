' Holds the names of extra columns that record each imported row's number, its error message and
' its validity flag.
Namespace Helpers.FileImportHelper.Model
    Public Module ImportColumnConstants

        Public Const ROW_NO As String = "RowNo"
        Public Const ROW_ERROR_MESSAGE As String = "ErrorMessage"
        Public Const ROW_ISVALID As String = "IsValid"

    End Module
End Namespace
