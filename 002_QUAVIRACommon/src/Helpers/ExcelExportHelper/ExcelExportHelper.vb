Imports OfficeOpenXml
Imports QUAVIRA.Common.Helpers.ExcelExportHelper.Model

Namespace Helpers.ExcelExportHelper
    ''' <summary>
    ''' Writes an ExportWorkSheetModel to its .xlsx file: captions in row 1, one row per data row
    ''' from row 2, each column with its number format, lock and visibility.
    ''' </summary>
    Public Class ExcelExportHelper

        Private ReadOnly _model As ExportWorkSheetModel

        Public Sub New(model As ExportWorkSheetModel)
            _model = model
        End Sub

        ''' <summary>
        ''' progress is called after each row with the rows written so far and the total. Any error
        ''' comes back in the result rather than as an exception.
        ''' </summary>
        Public Function Export(Optional progress As Action(Of Integer, Integer) = Nothing) As ExcelExportResult
            Try
                Using package As New ExcelPackage()
                    Dim sheet As ExcelWorksheet = package.Workbook.Worksheets.Add(_model.SheetName)
                    Dim columns = _model.ColumnList
                    Dim total As Integer = _model.Data.Rows.Count

                    For c As Integer = 1 To columns.Count
                        Dim column = columns(c - 1)
                        With sheet.Cells(1, c)
                            .Value = column.Caption
                            .Style.Font.Bold = True
                            .Style.WrapText = True
                        End With
                        If column.NumberFormat IsNot Nothing Then sheet.Column(c).Style.Numberformat.Format = column.NumberFormat
                        sheet.Column(c).Style.Locked = column.IsLocked
                        sheet.Column(c).Hidden = column.IsHidden
                    Next
                    ' Captions are never editable, whatever their column allows.
                    sheet.Row(1).Style.Locked = True

                    For r As Integer = 1 To total
                        Dim dataRow As DataRow = _model.Data.Rows(r - 1)
                        For c As Integer = 1 To columns.Count
                            Dim value As Object = dataRow(columns(c - 1).FieldName)
                            If value IsNot DBNull.Value Then sheet.Cells(r + 1, c).Value = value
                        Next
                        progress?.Invoke(r, total)
                    Next

                    If _model.IsFreezeHeaderRow Then sheet.View.FreezePanes(2, 1)
                    sheet.Protection.IsProtected = _model.IsProtected

                    package.SaveAs(New IO.FileInfo(_model.FileName))
                End Using
            Catch ex As Exception
                Return New ExcelExportResult(False, $"An error occurred while exporting to '{_model.FileName}':{vbCrLf}{vbCrLf}{ex.Message}")
            End Try

            Return New ExcelExportResult(True)
        End Function

    End Class
End Namespace
