Imports System.Diagnostics
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering

Namespace CloudStreet.Reporting.Helpers

    ''' <summary>
    ''' Produces a report as a file and opens it, or as bytes (e-mail attachments, printing, report tabs).
    ''' OpenAs* never throw: they return False and leave the reason in ErrorMessage.
    ''' </summary>
    Public Class ReportHelper

        Private ReadOnly _report As IReport

        Public Sub New(report As IReport)
            _report = report
        End Sub

        Public ReadOnly Property ErrorMessage As String

        ''' <summary>Writes "DocumentFileName.xlsx" to the temp folder and opens it. The arguments are not used (callers pass Nothing).</summary>
        Public Function OpenAsExcel(Optional p1 As Object = Nothing, Optional p2 As Object = Nothing) As Boolean
            Return Open(".xlsx", AddressOf GetExcelBytes)
        End Function

        ''' <summary>Writes "DocumentFileName.pdf" to the temp folder and opens it. The arguments are not used (callers pass Nothing).</summary>
        Public Function OpenAsPDF(Optional p1 As Object = Nothing, Optional p2 As Object = Nothing) As Boolean
            Return Open(".pdf", AddressOf GetPDFBytes)
        End Function

        ''' <summary>The report rendered to PDF.</summary>
        Public Function GetPDFBytes() As Byte()
            Return PdfRenderer.Render(_report.GenerateReport())
        End Function

        ''' <summary>The report rendered to an .xlsx workbook.</summary>
        Public Function GetExcelBytes() As Byte()
            Return XlsxRenderer.Render(_report.GenerateReport(), _report.DocumentFileName)
        End Function

        ''' <summary>The file name (with extension) that DocumentFileName gives.</summary>
        Public Function FileName(extension As String) As String
            Return ReportValues.SafeFileName(_report.DocumentFileName) & extension
        End Function

        Private Function Open(extension As String, render As Func(Of Byte())) As Boolean
            _ErrorMessage = Nothing
            Dim filePath As String
            Try
                REPORTSV.ShowHourGlass?.Invoke()
                Dim bytes = render()
                ' A copy still open from an earlier run (locked by Excel) gets a numbered name beside it.
                Dim name = ReportValues.SafeFileName(_report.DocumentFileName)
                For n = 1 To 20
                    filePath = IO.Path.Combine(IO.Path.GetTempPath(), If(n = 1, name, $"{name} ({n})") & extension)
                    Try
                        IO.File.WriteAllBytes(filePath, bytes)
                        Exit For
                    Catch ex As IO.IOException When n < 20
                    End Try
                Next
            Catch ex As Exception
                _ErrorMessage = "The report could not be produced: " & ex.Message
                Return False
            Finally
                REPORTSV.HideHourGlass?.Invoke()
            End Try

            ' Open with the program the system associates with the file (Excel, a PDF viewer). Where there is
            ' none (e.g. a Linux machine without a desktop opener) the file stays in the temp folder.
            Try
                Process.Start(New ProcessStartInfo(filePath) With {.UseShellExecute = True})
            Catch ex As Exception
                _ErrorMessage = $"The report was saved as {filePath} but could not be opened: {ex.Message}"
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace
