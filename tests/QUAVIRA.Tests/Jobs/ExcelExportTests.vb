Imports OfficeOpenXml
Imports QUAVIRA.Common.Helpers.ExcelExportHelper
Imports QUAVIRA.Common.Helpers.ExcelExportHelper.Model
Imports QUAVIRA.Common.Helpers.FileImportHelper
Imports QUAVIRA.Common.Helpers.FileImportHelper.Model

Namespace Jobs

    ''' <summary>
    ''' The price sheets go out through ExcelExportHelper and come back through the program's
    ''' ExcelImportHelper, which checks the caption row and reads the edited prices.
    ''' </summary>
    Public Class ExcelExportTests

        ''' <summary>
        ''' Sends a price sheet out to Excel and reads it back, and checks two CSV export layouts.
        ''' The first test builds a DataTable and describes its columns with an
        ''' ExportWorkSheetModel. After exporting, it opens the file with EPPlus to check captions,
        ''' number formats, locking, hiding and protection. It then reads the same file back with
        ''' ExcelImportHelper, which matches columns by the exported captions. The CSV tests write
        ''' with CSVExportHelper, read every line, delete the file and compare the exact text.
        ''' </summary>
        <Fact>
        Public Sub APriceSheetKeepsItsColumnsAndFormatsAndReadsBackIn()
            Dim data As New DataTable
            data.Columns.Add("PRODUCTFULLNAME", GetType(String))
            data.Columns.Add("PRODUCTVOLUME", GetType(Decimal))
            data.Columns.Add("ITEMPRICE", GetType(Decimal))
            data.Columns.Add("PRODUCTPRICEID", GetType(Integer))
            ' The second row's price is null. It shows up below both as an empty cell and as the
            ' row reported invalid on import.
            data.Rows.Add("Chablis 2019", 0.75D, 12.5D, 7)
            data.Rows.Add("Rioja 2015", 1.5D, DBNull.Value, 8)

            Dim fileName As String = IO.Path.Combine(IO.Path.GetTempPath(), $"PriceSheet_{Guid.NewGuid():N}.xlsx")
            Dim model As New ExportWorkSheetModel(fileName, "Price Sheet", data, True, True)
            ' The import model has to repeat each caption exactly, because the import finds
            ' columns by caption and not by field name.
            model.AddColumn("Product", "PRODUCTFULLNAME", Nothing, True, False)
            ' The caption contains a CR LF break, and the import model at the matching step uses
            ' the same string.
            model.AddColumn($"Product{vbCrLf}Volume", "PRODUCTVOLUME", ExcelExportFormats.EXCEL_DECIMAL_2DP, True, False)
            ' Judging by the checks below, the first flag locks the column's cells. Price alone is
            ' False, and its cell C3 (row 2) is the one left unlocked for editing.
            model.AddColumn("Price", "ITEMPRICE", ExcelExportFormats.EXCEL_MONEY_4DP, False, False)
            ' The last flag being True hides this column, which becomes sheet column 4 and carries
            ' the key back on import.
            model.AddColumn("PRODUCTPRICEID", "PRODUCTPRICEID", Nothing, True, True)
            Dim progress As New List(Of String)

            ' The callback records current/total after each data row, so two rows give exactly 1/2
            ' and then 2/2.
            Dim result = New ExcelExportHelper(model).Export(Sub(current, total) progress.Add($"{current}/{total}"))

            Assert.True(result.IsSuccess, result.ErrorMessage)
            Assert.Equal({"1/2", "2/2"}, progress)
            Using package As New ExcelPackage(New IO.FileInfo(fileName))
                Dim sheet = package.Workbook.Worksheets("Price Sheet")
                ' Row 1 holds the captions and the data starts in row 2. So cell (2,2) is the
                ' first volume and cell (2,3) the first price.
                Assert.Equal("Product", sheet.Cells(1, 1).Value)
                Assert.Equal("#,##0.00", sheet.Cells(2, 2).Style.Numberformat.Format)
                Assert.Equal("£#,##0.0000", sheet.Cells(2, 3).Style.Numberformat.Format)
                Assert.False(sheet.Cells(2, 3).Style.Locked)
                Assert.True(sheet.Cells(2, 1).Style.Locked)
                Assert.True(sheet.Column(4).Hidden)
                Assert.True(sheet.Protection.IsProtected)
                ' Cell (3,3) is the second row's price. The DBNull is written as an empty cell,
                ' not as zero.
                Assert.Null(sheet.Cells(3, 3).Value)
            End Using

            Dim importModel As New ImportFileModel(fileName, Nothing, False, 1, 2)
            ' Columns given Nothing as their caption match no sheet column. IsValid is read below,
            ' so the helper fills it in for each row.
            importModel.AddColumn("RowNo", Nothing, GetType(Int32))
            importModel.AddColumn("PRODUCTFULLNAME", "Product", GetType(String))
            importModel.AddColumn("PRODUCTVOLUME", $"Product{vbCrLf}Volume", GetType(Decimal))
            ' The second row, whose price is empty, comes back with IsValid False.
            importModel.AddColumn("ITEMPRICE", "Price", GetType(Decimal), Nothing, True)
            importModel.AddColumn("PRODUCTPRICEID", "PRODUCTPRICEID", GetType(Int32), Nothing, True)
            importModel.AddColumn("IsValid", Nothing, GetType(Boolean))
            importModel.AddColumn("ErrorMessage", Nothing, GetType(String))
            Dim rows As New List(Of DataRow)

            ' Every row read, including the invalid one, reaches the callback, because two rows
            ' are collected. Each row is acknowledged with a SaveRowResult.
            Dim importResult = New ExcelImportHelper(importModel).Import(Function(current, row)
                                                                              rows.Add(row)
                                                                              Return New SaveRowResult(Nothing, True)
                                                                          End Function)
            ' The file is deleted before the assertions, so a failing assertion still removes it.
            IO.File.Delete(fileName)

            Assert.True(importResult.IsSuccess, importResult.ErrorMessage)
            Assert.Equal(2, rows.Count)
            ' The price of 12.5 survives the four-decimal money format and comes back as a
            ' Decimal.
            Assert.Equal(12.5D, rows(0).Field(Of Decimal)("ITEMPRICE"))
            Assert.Equal(7, rows(0).Field(Of Integer)("PRODUCTPRICEID"))
            Assert.False(rows(1).Field(Of Boolean)("IsValid"))
        End Sub

        <Fact>
        Public Sub ACsvExportKeepsATextWithALineFeedOnItsOwnRow()
            Dim data As New DataTable
            data.Columns.Add("CLIENTNAME", GetType(String))
            data.Columns.Add("DELIVERYPOSTCODE", GetType(String))
            ' The value contains a bare line feed. The expected output shows it replaced by a
            ' space, which keeps the record on one line for ReadAllLines.
            data.Rows.Add("Hartley Wines" & vbLf & "Cellar door", "YO1 7HH")
            Dim model As New QUAVIRA.Common.Helpers.CSVExportHelper.Model.CSVExportModel With {.OutputFilename = $"SalesAnalysis_{Guid.NewGuid():N}.csv", .DataSource = data}
            model.Columns.Add(New QUAVIRA.Common.Helpers.CSVExportHelper.Model.CSVColumn With {.Caption = "Buying Client", .FieldName = "CLIENTNAME"})
            model.Columns.Add(New QUAVIRA.Common.Helpers.CSVExportHelper.Model.CSVColumn With {.Caption = "Delivery Postcode", .FieldName = "DELIVERYPOSTCODE"})
            Dim helper As New QUAVIRA.Common.Helpers.CSVExportHelper.CSVExportHelper(model)

            Assert.True(helper.ExportCSVFile(), helper.ErrorMessage)
            ' FileFullName is the path the helper built from OutputFilename.
            Dim lines = IO.File.ReadAllLines(helper.FileFullName)
            IO.File.Delete(helper.FileFullName)

            ' Captions are written in quotes. Each value is written as ="..." so spreadsheet
            ' programs read it as text, which keeps a postcode from being treated as a number.
            Assert.Equal({"""Buying Client"",""Delivery Postcode""", "=""Hartley Wines Cellar door"",=""YO1 7HH"""}, lines)
        End Sub

        <Fact>
        Public Sub ACsvExportWithHiddenColumnHeadersWritesNoHeaderLine()
            Dim data As New DataTable
            data.Columns.Add("CLIENTNAME", GetType(String))
            data.Rows.Add("Hartley Wines")
            ' With HideColumnHeaders set, the caption line is dropped and only the single data
            ' line remains.
            Dim model As New QUAVIRA.Common.Helpers.CSVExportHelper.Model.CSVExportModel With {.OutputFilename = $"Clients_{Guid.NewGuid():N}.csv", .DataSource = data, .HideColumnHeaders = True}
            model.Columns.Add(New QUAVIRA.Common.Helpers.CSVExportHelper.Model.CSVColumn With {.Caption = "Buying Client", .FieldName = "CLIENTNAME"})
            Dim helper As New QUAVIRA.Common.Helpers.CSVExportHelper.CSVExportHelper(model)

            Assert.True(helper.ExportCSVFile(), helper.ErrorMessage)
            Dim lines = IO.File.ReadAllLines(helper.FileFullName)
            IO.File.Delete(helper.FileFullName)

            Assert.Equal({"=""Hartley Wines"""}, lines)
        End Sub

    End Class

End Namespace
