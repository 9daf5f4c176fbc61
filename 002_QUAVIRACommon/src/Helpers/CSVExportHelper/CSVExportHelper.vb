' Builds a CSV from the model's DataTable and column list, writes it to disk and can then open it.
' ExportCSVFile drives the steps: VerifyModel, then CreateCSVFile (which calls CreateHeader and
' CreateRows), then WriteCSVFileToDisk, then OpenFile if asked. Each step runs only if the one
' before returned True. The steps share one StringBuilder, which is filled in memory before
' anything is written. A failing step stores its message in ErrorMessage rather than throwing.
Imports System.Text
Imports QUAVIRA.Common.Helpers.CSVExportHelper.Constant.Constants
Imports QUAVIRA.Common.Helpers.CSVExportHelper.Model

Namespace Helpers.CSVExportHelper
    Public Class CSVExportHelper
        Private ReadOnly _model As CSVExportModel
        ''' <summary>
        ''' Shared text buffer: CreateHeader and CreateRows append to it, and WriteCSVFileToDisk
        ''' writes it out. CreateCSVFile clears it first.
        ''' </summary>
        Private ReadOnly _csvBuilder As New StringBuilder
        ''' <summary>
        ''' Holds the message from the most recent failing step and is not reset on success, so read
        ''' it only after ExportCSVFile returns False.
        ''' </summary>
        Private _errorMessage As String
        Public ReadOnly Property ErrorMessage As String
            Get
                Return _errorMessage
            End Get
        End Property
        ''' <summary>
        ''' Joins OutputFolderPath and OutputFilename with Path.Combine. Both the writer and
        ''' OpenFile use this path.
        ''' </summary>
        Public ReadOnly Property FileFullName As String
            Get
                Return IO.Path.Combine(_model.OutputFolderPath, _model.OutputFilename)
            End Get
        End Property
        Public Sub New(model As CSVExportModel)
            _model = model
        End Sub

        ''' <summary>
        ''' Returns True only when every step succeeds. The file is opened only when openFileInExcel
        ''' is True and the write worked.
        ''' </summary>
        Public Function ExportCSVFile(Optional openFileInExcel As Boolean = False) As Boolean
            ' The null-conditional calls skip the hourglass when the delegate is Nothing.
            RENNONOR.ShowProcessHourGlass?.Invoke()

            Dim blnSuccess As Boolean = False
            If VerifyModel() Then
                If CreateCSVFile() Then
                    If WriteCSVFileToDisk() Then
                        If openFileInExcel Then
                            blnSuccess = OpenFile()
                        Else
                            blnSuccess = True
                        End If
                    End If
                End If
            End If

            RENNONOR.HideProcessHourGlass?.Invoke()
            Return blnSuccess
        End Function

        ''' <summary>
        ''' Checks DataSource, then OutputFilename, then Columns, and reports only the first missing
        ''' item. OutputFolderPath is not checked.
        ''' </summary>
        Private Function VerifyModel() As Boolean
            Dim blnSuccess As Boolean = False
            If _model.DataSource IsNot Nothing Then
                If _model.OutputFilename IsNot Nothing Then
                    If _model.Columns.Count > 0 Then
                        blnSuccess = True
                    Else
                        _errorMessage = "No column names specified"
                    End If
                Else
                    _errorMessage = "No output filename specified"
                End If
            Else
                _errorMessage = "No datasource specified"
            End If
            Return blnSuccess
        End Function

        Private Function CreateCSVFile() As Boolean
            Dim blnSuccess As Boolean = False
            ' Clearing lets a second export on the same instance start from an empty buffer.
            _csvBuilder.Clear()

            ' OrElse skips CreateHeader entirely when headers are hidden.
            If _model.HideColumnHeaders OrElse CreateHeader() Then
                If CreateRows(_model.DataSource) Then
                    blnSuccess = True
                End If
            End If
            Return blnSuccess
        End Function

        Private Function CreateHeader() As Boolean
            Dim blnSuccess As Boolean = True
            Try
                For Each col In _model.Columns
                    ' Falls back to FieldName when Caption is Nothing, and wraps the name in
                    ' double quotes.
                    Dim strField As String = """" & If(col.Caption, col.FieldName) & """"
                    ' Adds a comma after every column except the list's last, which ends the line.
                    strField &= If(Not _model.Columns.Last.Equals(col), ",", vbNewLine)
                    _csvBuilder.Append(strField)
                Next
            Catch ex As Exception
                blnSuccess = False
                _errorMessage = ex.Message
            End Try
            Return blnSuccess
        End Function

        Private Function CreateRows(data As DataTable) As Boolean
            Dim blnSuccess As Boolean = True
            Try
                For Each row As DataRow In data.Rows
                    For Each col In _model.Columns

                        Dim fieldValue As String
                        ' DBNull becomes an empty field, whatever the column's format.
                        If row.IsNull(col.FieldName) Then
                            fieldValue = ""
                        ElseIf Not col.IsBoolean Then
                            Select Case col.Format
                                Case Format.Date
                                    ' The day and month names in the other date formats come from
                                    ' the current culture.
                                    fieldValue = CDate(row(col.FieldName)).ToString("dd/MM/yyyy")
                                Case Format.DateWithDayAndMonth
                                    fieldValue = CDate(row(col.FieldName)).ToString("ddd dd MMM yyyy")
                                Case Format.DateTime
                                    fieldValue = CDate(row(col.FieldName)).ToString("dd/MM/yyyy HH:mm")
                                Case Format.DateTimeWithDayAndMonth
                                    fieldValue = CDate(row(col.FieldName)).ToString("ddd dd MMM yyyy HH:mm")
                                Case Format.Decimal2DP
                                    ' Math.Round defaults to banker's rounding, so 2.345 becomes
                                    ' 2.34 and 2.355 becomes 2.36.
                                    fieldValue = Math.Round(CDec(row(col.FieldName)), 2).ToString
                                Case Format.Decimal3DP
                                    fieldValue = Math.Round(CDec(row(col.FieldName)), 3).ToString
                                Case Format.Integer
                                    ' Written as stored, with no rounding or conversion.
                                    fieldValue = row(col.FieldName).ToString
                                Case Format.Money2DP
                                    ' For example, 12.5 gives "£12.5", because trailing zeros are
                                    ' not added.
                                    fieldValue = $"£{Math.Round(CDec(row(col.FieldName)), 2)}"
                                Case Format.Percentage0DP
                                    ' The fraction is multiplied by 100 before rounding: 0.1234
                                    ' becomes "12%" and 0.125 becomes "12%" under banker's
                                    ' rounding.
                                    fieldValue = $"{Math.Round(CDec(row(col.FieldName)) * 100, 0)}%"
                                Case Format.Percentage1DP
                                    fieldValue = $"{Math.Round(CDec(row(col.FieldName)) * 100, 1)}%"
                                Case Format.Percentage2DP
                                    fieldValue = $"{Math.Round(CDec(row(col.FieldName)) * 100, 2)}%"
                                Case Else
                                    ' Text, and any unlisted format, is the only path that cleans
                                    ' line breaks and commas.
                                    fieldValue = row(col.FieldName).ToString
                                    ' CR LF pairs, then any lone LF or CR, are replaced.
                                    fieldValue = fieldValue.Replace(vbNewLine, col.NewLineReplacementChar)
                                    fieldValue = fieldValue.Replace(vbLf, col.NewLineReplacementChar)
                                    fieldValue = fieldValue.Replace(vbCr, col.NewLineReplacementChar)
                                    ' Commas become the lookalike "٬" so the value cannot split
                                    ' into extra fields.
                                    fieldValue = fieldValue.Replace(","c, "٬"c)
                                    ' Doubles embedded quotes and wraps the value as a formula, so
                                    ' He said "hi" becomes ="He said ""hi""".
                                    fieldValue = $"=""{fieldValue.Replace("""", """""")}"""
                            End Select
                        Else
                            Select Case col.Format
                                Case Format.YesNo
                                    ' Reached only for IsBoolean columns, so the value is read as
                                    ' Boolean. A non-Boolean value throws and is caught below.
                                    fieldValue = If(row.Field(Of Boolean)(col.FieldName), "Yes", "No")
                                Case Format.YesNull
                                    fieldValue = If(row.Field(Of Boolean)(col.FieldName), "Yes", "")
                                Case Format.PassNull
                                    fieldValue = If(row.Field(Of Boolean)(col.FieldName), "Pass", "")
                                Case Format.FailNull
                                    fieldValue = If(row.Field(Of Boolean)(col.FieldName), "Fail", "")
                                Case Else
                                    ' Boolean columns with a non-Boolean format, such as Text,
                                    ' fall here.
                                    fieldValue = If(row.Field(Of Boolean)(col.FieldName), "True", "False")
                            End Select
                        End If

                        ' Same separator rule as the header: a comma, or a line break after the
                        ' last column.
                        fieldValue &= If(Not _model.Columns.Last.Equals(col), ",", vbNewLine)
                        _csvBuilder.Append(fieldValue)

                    Next
                Next
            Catch ex As Exception
                blnSuccess = False
                _errorMessage = ex.Message
            End Try
            Return blnSuccess
        End Function

        Private Function WriteCSVFileToDisk() As Boolean
            Dim blnSuccess As Boolean = True
            Try
                ' False overwrites any existing file. StreamWriter with Encoding.UTF8 writes a
                ' byte order mark.
                Using sw As New IO.StreamWriter(FileFullName, False, Encoding.UTF8)
                    ' The buffer text is passed through GeneralHelpers.TrimIfLast with vbNewLine
                    ' before writing.
                    sw.Write(GeneralHelpers.TrimIfLast(_csvBuilder.ToString, vbNewLine))
                End Using
            Catch ex As Exception
                blnSuccess = False
                _errorMessage = ex.Message
            End Try
            Return blnSuccess
        End Function

        Private Function OpenFile() As Boolean
            Dim blnSuccess As Boolean = True
            Try
                ' Hands the file path to Process.Start. Any exception is stored instead of being
                ' thrown.
                Process.Start(FileFullName)
            Catch ex As Exception
                blnSuccess = False
                _errorMessage = ex.Message
            End Try
            Return blnSuccess
        End Function
    End Class
End Namespace
