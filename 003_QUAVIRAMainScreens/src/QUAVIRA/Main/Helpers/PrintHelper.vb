Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces

Namespace Global.QUAVIRA.Main
  ''' <summary>
  ''' Sends reports to a printer as PDF documents: the named printer, or the default one when none is named.
  ''' </summary>
  Public Module PrintHelper

    Public Sub PrintReportList(reports As IEnumerable(Of IReport), Optional printerName As String = Nothing)
      For Each report In reports
        Dim helper As New ReportHelper(report)
        Dim filePath = IO.Path.Combine(IO.Path.GetTempPath(), helper.FileName(".pdf"))
        IO.File.WriteAllBytes(filePath, helper.GetPDFBytes())
        ' Where no printing program can be started (a machine without lp) the user is told where the PDF was saved.
        Try
          If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' CUPS prints PDF files as they are.
            Dim arguments = If(String.IsNullOrEmpty(printerName), "", "-d """ & printerName & """ ") & """" & filePath & """"
            Using p = Process.Start(New ProcessStartInfo("lp", arguments) With {.UseShellExecute = False})
              p.WaitForExit()
            End Using
          Else
            Dim info As New ProcessStartInfo(filePath) With {.UseShellExecute = True, .CreateNoWindow = True}
            If String.IsNullOrEmpty(printerName) Then
              info.Verb = "print"
            Else
              info.Verb = "printto"
              info.Arguments = """" & printerName & """"
            End If
            Process.Start(info)
          End If
        Catch ex As Exception
          Global.CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"The report was saved as {filePath} but could not be printed: {ex.Message}")
        End Try
      Next
    End Sub

  End Module
End Namespace
