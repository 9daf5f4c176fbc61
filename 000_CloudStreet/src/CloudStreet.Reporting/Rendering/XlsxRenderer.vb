Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Sections
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>
    ''' Renders a CloudStreetReport to an .xlsx workbook with EPPlus: one worksheet; each grid as a heading row,
    ''' typed cells with Excel number formats, group title rows and a totals row (SUM formulas); list, text and
    ''' filter sections as label/value rows.
    ''' </summary>
    Friend Module XlsxRenderer

        ''' <summary>
        ''' Builds a one-sheet workbook in memory and returns its bytes. Render walks report.Items
        ''' in order and keeps a running row number r that every branch moves forward; it hands each
        ''' grid to AddGrid, which writes the heading, group, data and totals rows and returns the
        ''' next free row. SetCell stores numbers and dates as typed values with ExcelFormat's
        ''' number formats and everything else as text, while ToAlign maps AlignmentH to Excel
        ''' alignments. Columns that AddGrid sizes explicitly are collected in a shared set, so the
        ''' final auto-fit pass leaves them alone. Sections that are not grids, lists, text or
        ''' filter lists add no rows.
        ''' </summary>
        Friend Function Render(report As CloudStreetReport, sheetName As String) As Byte()
            Using package As New ExcelPackage()
                Dim name = ReportValues.SafeFileName(sheetName)
                ' Beyond what file names forbid, Excel also refuses these characters in sheet
                ' names, so they become "_" as well.
                For Each c In "[]*?:/\"
                    name = name.Replace(c, "_"c)
                Next
                ' Excel limits sheet names to 31 characters.
                If name.Length > 31 Then name = name.Substring(0, 31)
                Dim ws = package.Workbook.Worksheets.Add(name)
                ws.PrinterSettings.Orientation = If(report.PageType = PageTypes.A4_Landscape, eOrientation.Landscape, eOrientation.Portrait)
                ws.PrinterSettings.PaperSize = ePaperSize.A4
                ' One page wide with FitToHeight 0 lets long reports run to as many pages as they
                ' need vertically.
                ws.PrinterSettings.FitToPage = True
                ws.PrinterSettings.FitToWidth = 1
                ws.PrinterSettings.FitToHeight = 0

                Dim r = 1
                ' Holds the 1-based numbers of columns that a grid gave an explicit width, so the
                ' auto-fit pass skips them.
                Dim sized As New HashSet(Of Integer)
                If report.Header IsNot Nothing AndAlso Not String.IsNullOrEmpty(report.Header.TitleText) Then
                    ws.Cells(r, 1).Value = report.Header.TitleText
                    ws.Cells(r, 1).Style.Font.Bold = True
                    ws.Cells(r, 1).Style.Font.Size = 13
                    ' The title takes one row and is followed by one blank row.
                    r += 2
                End If

                ' Panes are frozen only when there is exactly one grid and it starts on row 1,
                ' that is, when no title was written above it.
                Dim gridCount = report.Items.Where(Function(i) TypeOf i.Section Is GridSection).Count()
                For Each item In report.Items
                    Dim s = item.Section
                    If TypeOf s Is GridSection Then
                        ' AddGrid returns the row after its last written row; the extra increment
                        ' leaves one blank row between sections.
                        r = AddGrid(ws, DirectCast(s, GridSection), r, sized, freeze:=gridCount = 1 AndAlso r = 1)
                        r += 1
                    ElseIf TypeOf s Is ListSection Then
                        ' The block count is the largest number of values any item holds, for
                        ' example 3 when a field item read three data rows; with no items at all
                        ' DefaultIfEmpty gives one block.
                        Dim blocks = DirectCast(s, ListSection).Columns.SelectMany(Function(c) c.Items).Select(Function(i) i.Values.Count).DefaultIfEmpty(1).Max()
                        For b = 0 To blocks - 1
                            For Each col In DirectCast(s, ListSection).Columns
                                For Each li In col.Items
                                    ws.Cells(r, 1).Value = li.Label
                                    ws.Cells(r, 1).Style.Font.Bold = True
                                    ' An item with fewer values than blocks repeats its last
                                    ' value, so a literal item shows the same text in every block.
                                    ws.Cells(r, 2).Value = li.Values(Math.Min(b, li.Values.Count - 1))
                                    r += 1
                                Next
                            Next
                        Next
                        r += 1
                    ElseIf TypeOf s Is TextSection Then
                        ws.Cells(r, 1).Value = DirectCast(s, TextSection).Text
                        ' The text takes one cell, followed by one blank row.
                        r += 2
                    ElseIf TypeOf s Is FilterListSection Then
                        ' Filters are written in the order they were added, one label/value row
                        ' each.
                        For Each kv In DirectCast(s, FilterListSection).Items
                            ws.Cells(r, 1).Value = kv.Key
                            ws.Cells(r, 1).Style.Font.Bold = True
                            ws.Cells(r, 2).Value = kv.Value
                            r += 1
                        Next
                        r += 1
                    End If
                Next

                ' Dimension is Nothing when the sheet has no cells, so there is nothing to size.
                If ws.Dimension IsNot Nothing Then
                    For c = 1 To ws.Dimension.End.Column
                        ' Columns sized by AddGrid keep their set width.
                        If sized.Contains(c) Then Continue For
                        Try
                            ' AutoFit is limited to between 8 and 60 characters.
                            ws.Column(c).AutoFit(8, 60)
                        Catch ex As Exception
                            ' Measuring needs System.Drawing's fonts; without them the default width stays.
                            ws.Column(c).Width = 15
                        End Try
                    Next
                End If
                ' Evaluates the SUM and COUNTA formulas so the saved file carries their computed
                ' values.
                ws.Calculate()
                Return package.GetAsByteArray()
            End Using
        End Function

        ''' <summary>Writes one grid from row r; returns the row after it.</summary>
        Private Function AddGrid(ws As ExcelWorksheet, grid As GridSection, r As Integer, sized As HashSet(Of Integer), freeze As Boolean) As Integer
            Dim cols = grid.Columns
            ' A grid with no columns writes nothing and leaves r unchanged.
            If cols.Count = 0 Then Return r
            Dim headRow = r
            For i = 0 To cols.Count - 1
                Dim col = cols(i)
                Dim cell = ws.Cells(r, i + 1)
                ' CRLF becomes LF so a wrapped heading breaks once per line; a Nothing heading
                ' becomes an empty cell.
                cell.Value = If(col.Header, "").Replace(vbCrLf, vbLf).Trim()
                cell.Style.Font.Bold = True
                cell.Style.WrapText = True
                cell.Style.VerticalAlignment = ExcelVerticalAlignment.Bottom
                cell.Style.HorizontalAlignment = ToAlign(col.Alignment, grid, col)
                cell.Style.Border.Bottom.Style = ExcelBorderStyle.Thin
                If col.Width.HasValue AndAlso col.Width.Value > 0 Then
                    ' The stored width is divided by 7 with a floor of 6: a width of 140 gives 20
                    ' and a width of 28 gives 6.
                    ws.Column(i + 1).Width = Math.Max(6, col.Width.Value / 7.0)
                    sized.Add(i + 1)
                ElseIf col.WordWrap Then
                    ' A wrapping column with no width gets a fixed 40, so wrapping has room to
                    ' take effect.
                    ws.Column(i + 1).Width = 40
                    sized.Add(i + 1)
                End If
            Next
            r += 1
            ' Marks the first data row, which the totals formulas and the auto-filter range start
            ' from.
            Dim firstData = r

            For Each gr In GridRows.Layout(grid)
                ' A layout row with no DataRow is a group title: its text goes in column 1 and no
                ' other cells are written.
                If gr.Row Is Nothing Then
                    ws.Cells(r, 1).Value = gr.GroupText
                    ws.Cells(r, 1).Style.Font.Bold = True
                    r += 1
                    Continue For
                End If
                For i = 0 To cols.Count - 1
                    Dim col = cols(i)
                    Dim cell = ws.Cells(r, i + 1)
                    SetCell(cell, col, gr.Row)
                    cell.Style.HorizontalAlignment = ToAlign(col.Alignment, grid, col)
                    If col.Bold Then cell.Style.Font.Bold = True
                    If col.WordWrap Then cell.Style.WrapText = True
                Next
                r += 1
            Next
            ' When the grid has no rows, lastData ends up one below firstData, and the branches
            ' below check for that.
            Dim lastData = r - 1

            If GridRows.HasTotals(grid) Then
                For i = 0 To cols.Count - 1
                    Dim col = cols(i)
                    Dim cell = ws.Cells(r, i + 1)
                    cell.Style.Font.Bold = True
                    cell.Style.Border.Top.Style = ExcelBorderStyle.Thin
                    If col.Summary <> SummaryKind.None Then
                        ' The range covers group title rows as well; SUM ignores their text.
                        ' Math.Max keeps the address valid when there are no data rows.
                        Dim range = ExcelCellBase.GetAddress(firstData, i + 1, Math.Max(firstData, lastData), i + 1)
                        ' With no data rows the total is the constant 0 rather than a formula.
                        If lastData < firstData Then
                            cell.Value = 0
                        ElseIf col.Summary = SummaryKind.Count Then
                            cell.Formula = $"COUNTA({range})"
                        Else
                            ' The sum uses the column's own number format, so a "{0:c2}" column
                            ' also shows its total as currency.
                            cell.Formula = $"SUM({range})"
                            Dim fmt = ReportValues.ExcelFormat(col.Format)
                            If fmt IsNot Nothing Then cell.Style.Numberformat.Format = fmt
                        End If
                        cell.Style.HorizontalAlignment = ToAlign(col.Alignment, grid, col)
                    ElseIf i = 0 AndAlso grid.TotalsText IsNot Nothing Then
                        cell.Value = grid.TotalsText
                    End If
                Next
                r += 1
            End If

            ' Freezing below the heading row keeps the column headings on screen while scrolling.
            If freeze Then ws.View.FreezePanes(headRow + 1, 1)
            If grid.UseFilter AndAlso lastData >= firstData Then
                ' The filter spans the heading and data rows across every column, leaving out the
                ' totals row; it is skipped when there is no data.
                ws.Cells(headRow, 1, lastData, cols.Count).AutoFilter = True
            End If
            Return r
        End Function

        ''' <summary>Numbers and dates stay typed with the column's format turned into an Excel format; the rest is text.</summary>
        Private Sub SetCell(cell As ExcelRange, col As GridColumn, row As DataRow)
            Dim v = GridRows.CellValue(col, row)
            ' A Nothing value leaves the cell empty.
            If v Is Nothing Then Return
            Dim fmt = ReportValues.ExcelFormat(col.Format)
            ' Yes/No columns and Booleans are written as the text from GridRows.CellText rather
            ' than as TRUE/FALSE.
            If col.IsYesNo OrElse TypeOf v Is Boolean Then
                cell.Value = GridRows.CellText(col, row)
            ElseIf ReportValues.IsNumber(v) Then
                ' A Decimal is stored as a Double; other numeric types are stored as they are.
                cell.Value = If(TypeOf v Is Decimal, CDbl(v), v)
                If fmt IsNot Nothing Then cell.Style.Numberformat.Format = fmt
            ElseIf TypeOf v Is Date Then
                cell.Value = v
                ' Without a column format, dates get a date-only or date-and-time format chosen by
                ' the time of day, the same shape FormatValue uses.
                cell.Style.Numberformat.Format = If(fmt, If(CDate(v).TimeOfDay = TimeSpan.Zero, "dd/mm/yyyy", "dd/mm/yyyy hh:mm"))
            ElseIf TypeOf v Is String Then
                ' CRLF becomes LF so line breaks in the text show as a single break in the cell.
                cell.Value = CStr(v).Replace(vbCrLf, vbLf)
            Else
                ' Any other type falls back to the column's text rendering.
                cell.Value = GridRows.CellText(col, row)
            End If
        End Sub

        Private Function ToAlign(a As AlignmentH?, grid As GridSection, col As GridColumn) As ExcelHorizontalAlignment
            ' With no alignment set, General lets Excel align numbers right and text left.
            If Not a.HasValue Then Return ExcelHorizontalAlignment.General
            Select Case a.Value
                Case AlignmentH.Right : Return ExcelHorizontalAlignment.Right
                Case AlignmentH.Center : Return ExcelHorizontalAlignment.Center
                Case Else : Return ExcelHorizontalAlignment.Left
            End Select
        End Function
    End Module
End Namespace
