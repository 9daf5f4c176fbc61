Imports System.IO
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces

Namespace Helpers
    ''' <summary>
    ''' Prints reports: each is rendered to PDF in the temp folder and handed to the printer
    ''' (the shell's print verb, or lp where there is no shell verb).
    ''' </summary>
    Public Module PrintHelper

        Public Sub PrintReportList(reports As List(Of IReport), Optional printerName As String = Nothing)
            For Each report In reports
                Dim helper As New ReportHelper(report)
                Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), helper.FileName(".pdf"))
                File.WriteAllBytes(path, helper.GetPDFBytes())
                Try
                    Process.Start(New ProcessStartInfo(path) With {.Verb = "print", .UseShellExecute = True, .CreateNoWindow = True})
                Catch ex As ComponentModel.Win32Exception
                    Dim args As String = If(String.IsNullOrEmpty(printerName), "", "-d """ & printerName & """ ") & """" & path & """"
                    Process.Start(New ProcessStartInfo("lp", args) With {.UseShellExecute = False, .CreateNoWindow = True})
                End Try
            Next
        End Sub

    End Module
End Namespace
