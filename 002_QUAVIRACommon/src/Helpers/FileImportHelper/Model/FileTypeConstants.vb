' Holds file-dialog filter strings, each a label and a wildcard pattern separated by a vertical
' bar.
Namespace Helpers.FileImportHelper.Model
    Public Module FileTypeConstants

        Public Const EXTENSION_LIST_EXCEL As String = "Excel Workbook (*.xlsx)|*.xlsx"
        Public Const EXTENSION_LIST_CSV As String = "CSV Document (*.csv)|*.csv"

    End Module
End Namespace
