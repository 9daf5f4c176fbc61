' Export settings: source table, destination folder (the temp path by default), file name, header
' visibility and columns.
Namespace Helpers.CSVExportHelper.Model
    Public Class CSVExportModel
        Public Property DataSource As DataTable = Nothing
        Public Property OutputFolderPath As String = IO.Path.GetTempPath
        Public Property OutputFilename As String = Nothing
        Public Property HideColumnHeaders As Boolean = False
        Public Property Columns As List(Of CSVColumn) = New List(Of CSVColumn)
    End Class
End Namespace
