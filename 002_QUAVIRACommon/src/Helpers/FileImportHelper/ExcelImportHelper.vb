' Loads the rows of an Excel worksheet, read through EPPlus, into a DataTable whose columns come
' from an ImportFileModel, and checks each cell against its column's type, required flag and
' length. When IsGenerateModel is set, the constructor builds that column list from the sheet's
' header row and appends the RowNo, IsValid and ErrorMessage bookkeeping columns. Otherwise the
' caller must have filled the list, including those three. Import first checks the header captions
' or the column count, then reads rows from StartRowNo until it reaches a row with no data.
' Problems in a row are recorded on that row rather than stopping the import. Each non-blank row
' is added to _importData and, when a saveRow delegate is given, passed to it at once; a failed
' save or any exception ends the import with a failed FileImportResult.
Imports System.Globalization
Imports OfficeOpenXml
Imports QUAVIRA.Common.Helpers.FileImportHelper.Base
Imports QUAVIRA.Common.Helpers.FileImportHelper.Model

Namespace Helpers.FileImportHelper
    Public Class ExcelImportHelper
        Inherits Base.FileImportHelper

        ''' <summary>
        ''' In generate mode HeaderRowNo must have a value, since .Value is read without a check.
        ''' </summary>
        Public Sub New(importFileModel As ImportFileModel)
            MyBase.New(importFileModel)

            'Assume correct format - Build col list from the header row
            If _importFileModel.IsGenerateModel Then
                Using pck As New ExcelPackage(New IO.FileInfo(_importFileModel.FileName))
                    Dim sheet As ExcelWorksheet
                    ' A named sheet is used when one is given; otherwise the sheet at index 1 is
                    ' used. Import chooses the sheet the same way, so both read the same
                    ' worksheet.
                    If _importFileModel.SheetName IsNot Nothing Then
                        sheet = pck.Workbook.Worksheets(_importFileModel.SheetName)
                    Else
                        sheet = pck.Workbook.Worksheets(1)
                    End If
                    Dim columns As Integer = sheet.Dimension.Columns
                    For i As Integer = 1 To columns
                        Dim colCaption As String = sheet.Cells(_importFileModel.HeaderRowNo.Value, i).Value?.ToString
                        ' Each used column becomes a String column named from its header caption,
                        ' or from Column{i} when the header cell is empty (an empty third header
                        ' gives Column3), passed through ConformSQLFieldName. The raw caption,
                        ' possibly Nothing, is kept for messages.
                        _importFileModel.AddColumn(ConformSQLFieldName(If(colCaption, $"Column{i}")), colCaption)
                    Next
                    ' The bookkeeping columns go last and have no caption; Import fills them
                    ' itself rather than from cells.
                    _importFileModel.AddColumn("RowNo", Nothing, GetType(Integer))
                    _importFileModel.AddColumn("IsValid", Nothing, GetType(Boolean))
                    _importFileModel.AddColumn("ErrorMessage", Nothing, GetType(String))
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Row-level validation problems do not fail the import: they are stored in each row's
        ''' IsValid and ErrorMessage, and success is returned once reading stops at the first blank
        ''' row.
        ''' </summary>
        Public Overrides Function Import(Optional saveRow As SaveRowDelegate = Nothing) As FileImportResult
            Dim fiEx As New IO.FileInfo(_importFileModel.FileName)
            _importData = New DataTable
            ' Declared outside the Try so the Catch can report whatever error notes the failing
            ' row had collected.
            Dim strCellText As String = ""

            Try
                ' The table mirrors ColumnList in order and type, so the later writes to RowNo,
                ' IsValid and ErrorMessage need those entries in the list.
                For Each col In _importFileModel.ColumnList
                    _importData.Columns.Add(col.FieldName, col.Type)
                Next

                Using Pck As New ExcelPackage(fiEx)
                    Dim ws1 As ExcelWorksheet
                    If _importFileModel.SheetName IsNot Nothing Then
                        ws1 = Pck.Workbook.Worksheets(_importFileModel.SheetName)
                    Else
                        ws1 = Pck.Workbook.Worksheets(1)
                    End If
                    If Not _importFileModel.IsGenerateModel Then
                        If _importFileModel.HeaderRowNo.HasValue Then
                            'Check that the header captions match the expected col list
                            Dim hc As Integer = 1
                            ' hc walks the sheet columns from 1 and advances only for data
                            ' entries, so the nth data entry is compared with the nth sheet
                            ' column. An entry without a caption is not checked but still uses up
                            ' a sheet column.
                            Dim headerRowNo As Integer = _importFileModel.HeaderRowNo.Value
                            For i As Integer = 0 To _importFileModel.ColumnList.Count - 1
                                Dim headerCol As ImportColumnModel = _importFileModel.ColumnList(i)
                                If headerCol.FieldName <> "RowNo" AndAlso headerCol.FieldName <> "ErrorMessage" AndAlso headerCol.FieldName <> "IsValid" Then
                                    If Not String.IsNullOrEmpty(headerCol.Caption) Then
                                        ' Line feeds in the cell text are widened to CRLF before
                                        ' comparing, so a caption written with vbCrLf matches a
                                        ' wrapped header; an empty header cell fails the check.
                                        If ws1.Cells(headerRowNo, hc).Value Is Nothing OrElse ws1.Cells(headerRowNo, hc).Value.ToString.Replace(vbLf, vbCrLf) <> headerCol.Caption Then
                                            Return New FileImportResult(False, $"This file ({_importFileModel.FileName}) is in an invalid format.{vbNewLine & vbNewLine}Column '{ws1.Cells(headerRowNo, hc).Address}' should be '{headerCol.Caption.Replace(vbNewLine, "")}'")
                                        End If
                                    End If
                                    hc += 1
                                End If
                            Next
                        Else
                            'Check that the columns match the expected col list - not reliable for xls
                            Dim unsavedColumnCount As Integer = 3 'Only ImportColumnModel added RowNo, IsValid and ErrorMessage as columns - these are not saved
                            ' With 8 list entries, 5 sheet columns are expected.
                            Dim expectedColumns As Integer = _importFileModel.ColumnList.Count - unsavedColumnCount
                            Dim columns As Integer = ws1.Dimension.Columns
                            If expectedColumns <> columns Then
                                Return New FileImportResult(False, $"This file does not have the expected ({expectedColumns}) number of column on the first row ({columns})")
                            End If
                        End If
                    End If
                    Dim r As Integer = _importFileModel.StartRowNo
                    Dim isInvalidRow As Boolean
                    Dim isBlankRow As Boolean = False
                    ' Stops at the first row whose cells are all empty or whitespace, so data
                    ' below a gap row is never read.
                    Do Until isBlankRow
                        strCellText = ""
                        isInvalidRow = False
                        Dim dtRow As DataRow = _importData.NewRow()
                        ' RowNo holds the sheet row number, not the position among imported rows.
                        dtRow("RowNo") = r
                        isBlankRow = True

                        ' c is the sheet column and advances only for data entries, as in the
                        ' header check. The emptiness test runs for every list entry, so a
                        ' bookkeeping entry reads the cell c currently points at.
                        Dim c As Integer = 1
                        For i As Integer = 0 To _importFileModel.ColumnList.Count - 1
                            Dim strColData As String = Nothing
                            If Not String.IsNullOrWhiteSpace(ws1.Cells(r, c).Value?.ToString) Then
                                strColData = ws1.Cells(r, c).Value.ToString
                                isBlankRow = False
                            End If
                            Dim importCol As ImportColumnModel = _importFileModel.ColumnList(i)
                            Dim colName As String = importCol.FieldName
                            If colName <> "RowNo" AndAlso colName <> "ErrorMessage" AndAlso colName <> "IsValid" Then
                                'Data Columns - Only if not the the last 3 col which are ErrorMessage, IsValid etc
                                If String.IsNullOrEmpty(strColData) AndAlso importCol.IsRequired Then
                                    'Check required value
                                    If strCellText <> "" Then
                                        strCellText &= vbNewLine
                                    End If
                                    ' An empty optional value takes the other branch and leaves
                                    ' the field DBNull.
                                    strCellText &= $"* {importCol.CompositeCaption} must have a value"
                                    isInvalidRow = True
                                Else
                                    'Conform column data type
                                    'Add note to error message if data cannot be loaded
                                    If Not String.IsNullOrEmpty(strColData) Then
                                        ' Each conversion failure appends a bullet line and flags
                                        ' the row, and the loop carries on, so one row can list
                                        ' several problems.
                                        Select Case importCol.Type
                                            Case GetType(Decimal)
                                                If strColData.IsNumeric(Globalization.NumberStyles.Float) Then
                                                    dtRow(colName) = CDec(strColData)
                                                ElseIf Not String.IsNullOrEmpty(strColData) Then
                                                    If strCellText <> "" Then
                                                        strCellText &= vbNewLine
                                                    End If
                                                    strCellText &= $"* {importCol.CompositeCaption} '{strColData}' is not a recognised decimal format"
                                                    isInvalidRow = True
                                                End If
                                            Case GetType(Integer)
                                                ' The value must pass the Integer-style check and
                                                ' have no fractional part. A number outside Integer
                                                ' range makes CInt throw, and the Catch turns that
                                                ' into a failed import.
                                                If strColData.IsNumeric(Globalization.NumberStyles.Integer) AndAlso CDec(strColData) Mod 1 = 0 Then
                                                    dtRow(colName) = CInt(strColData)
                                                ElseIf Not String.IsNullOrEmpty(strColData) Then
                                                    If strCellText <> "" Then
                                                        strCellText &= vbNewLine
                                                    End If
                                                    strCellText &= $"* {importCol.CompositeCaption} '{strColData}' is not a recognised integer format"
                                                    isInvalidRow = True
                                                End If
                                            Case GetType(DateTime)
                                                ' Text that IsDate accepts goes through CDate.
                                                ' Otherwise a number is read as an OLE Automation
                                                ' date serial, with whole days counted from its base
                                                ' date and the fraction giving the time of day, so
                                                ' 0.5 means noon on the base day.
                                                If strColData.IsDate Then
                                                    dtRow(colName) = CDate(strColData)
                                                Else
                                                    Dim dblVal As Double
                                                    If Double.TryParse(strColData, dblVal) Then
                                                        dtRow(colName) = DateTime.FromOADate(CDbl(strColData))
                                                    ElseIf Not String.IsNullOrEmpty(strColData) Then
                                                        If strCellText <> "" Then
                                                            strCellText &= vbNewLine
                                                        End If
                                                        strCellText &= $"* {importCol.CompositeCaption} '{strColData}' is not a recognised date format"
                                                        isInvalidRow = True
                                                    End If
                                                End If
                                            Case GetType(String)
                                                ' A Length of Nothing means no limit. Length is
                                                ' counted before non-breaking spaces (ChrW(160))
                                                ' become plain spaces, and the swap does not change
                                                ' it.
                                                If importCol.Length Is Nothing OrElse strColData.Length <= importCol.Length Then
                                                    strColData = strColData.Replace(ChrW(160), " ")
                                                    dtRow(colName) = strColData
                                                Else
                                                    If strCellText <> "" Then
                                                        strCellText &= vbNewLine
                                                    End If
                                                    strCellText &= $"* {importCol.CompositeCaption} '{strColData}' exceeds the maximum length of {importCol.Length} characters"
                                                    isInvalidRow = True
                                                End If
                                        End Select
                                    End If
                                End If
                                c += 1
                            End If
                        Next
                        dtRow("ErrorMessage") = If(isInvalidRow, strCellText, Nothing)
                        dtRow("IsValid") = Not isInvalidRow
                        ' The blank row that ends the loop is never added or saved.
                        If Not isBlankRow Then
                            _importData.Rows.Add(dtRow)
                            If saveRow IsNot Nothing Then
                                ' The delegate gets a 1-based position counted from StartRowNo
                                ' (StartRowNo 2 and r 5 give 4), while the failure message quotes
                                ' sheet row r. Rows already added to _importData stay there when a
                                ' save fails.
                                Dim saveRowResult As SaveRowResult = saveRow.Invoke(1 + r - _importFileModel.StartRowNo, dtRow)
                                If Not saveRowResult.IsSuccess Then
                                    Return New FileImportResult(saveRowResult.IsSuccess, $"An error occurred while importing Row {r}: {saveRowResult.ErrorMessage}")
                                End If
                            End If
                        End If
                        r += 1
                    Loop
                End Using
            Catch ex As Exception
                'Return the cell details of the cause of the error
                Return New FileImportResult(False, $"An error occurred while importing {_importFileModel.FileName}: {If(Not String.IsNullOrEmpty(strCellText), $"Cell {strCellText}", "")}{vbNewLine}{ex.Message}")
            End Try
            ' On an exception, the Catch puts the failing row's collected notes after "Cell",
            ' followed by the exception message.
            Return New FileImportResult(True)
        End Function

    End Class
End Namespace
