Imports QUAVIRA.Common.Helpers.FileImportHelper.Model

Namespace Helpers.FileImportHelper.Base
    ''' <summary>
    ''' Common ground of the file importers: the file model going in, the rows read so far, and the
    ''' per-row save callback.
    ''' </summary>
    Public MustInherit Class FileImportHelper

        ''' <summary>
        ''' Called for each row read, with its 1-based position among the data rows. A failed
        ''' result stops the import.
        ''' </summary>
        Public Delegate Function SaveRowDelegate(current As Integer, importRow As DataRow) As SaveRowResult

        Protected _importFileModel As ImportFileModel
        Protected _importData As DataTable

        Public Sub New(importFileModel As ImportFileModel)
            _importFileModel = importFileModel
        End Sub

        Public MustOverride Function Import(Optional saveRow As SaveRowDelegate = Nothing) As FileImportResult

        ''' <summary>
        ''' A caption as a field name in the style of the DAL's Fields: letters and digits only, upper
        ''' case, e.g. "Product" + line break + "Volume" gives "PRODUCTVOLUME".
        ''' </summary>
        Protected Function ConformSQLFieldName(caption As String) As String
            Return New String(caption.Where(Function(c) Char.IsLetterOrDigit(c)).ToArray()).ToUpperInvariant()
        End Function

    End Class
End Namespace
