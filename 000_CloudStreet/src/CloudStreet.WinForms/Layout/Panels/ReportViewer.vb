Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces

Namespace CloudStreet.WinForms.Layout.Panels

  ''' <summary>
  ''' Shows a cell's report (an IReport) read-only, page after page in a scrolling panel. The report is
  ''' rendered to PDF and poppler's pdftoppm turns the pages into images; without pdftoppm the cell says
  ''' that the report can be opened as PDF.
  ''' </summary>
  Public Class ReportViewer
    Inherits FlowLayoutPanel

    ''' <summary>A viewer for the report, or Nothing when the object is no IReport.</summary>
    Friend Shared Function ForReport(report As Object) As Control
      Dim r = TryCast(report, IReport)
      Return If(r Is Nothing, Nothing, New ReportViewer(r))
    End Function

    Public Sub New(report As IReport)
      FlowDirection = FlowDirection.TopDown
      WrapContents = False
      AutoScroll = True
      BackColor = Color.Gray
      Dim pages As List(Of Image)
      Try
        pages = RenderPages(New ReportHelper(report).GetPDFBytes())
      Catch ex As Exception
        ' As a report viewer does, a report that cannot be generated shows why in its place.
        AddMessage(ex.Message)
        Exit Sub
      End Try
      If pages Is Nothing Then
        AddMessage("This report cannot be shown here (pdftoppm is not installed): open it as PDF.")
        Exit Sub
      End If
      For Each page In pages
        Controls.Add(New PictureBox With {.Image = page, .SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(8)})
      Next
    End Sub

    Private Sub AddMessage(text As String)
      Controls.Add(New Label With {.AutoSize = True, .BackColor = Color.White, .Margin = New Padding(8), .Text = text})
    End Sub

    ''' <summary>The PDF's pages as images, or Nothing when pdftoppm cannot be started.</summary>
    Private Shared Function RenderPages(pdf As Byte()) As List(Of Image)
      Dim folder = Path.Combine(Path.GetTempPath(), "report-" & Guid.NewGuid().ToString("N"))
      Directory.CreateDirectory(folder)
      Try
        File.WriteAllBytes(Path.Combine(folder, "report.pdf"), pdf)
        Dim info As New ProcessStartInfo("pdftoppm", "-png -r 96 report.pdf page") With {
          .WorkingDirectory = folder, .UseShellExecute = False, .CreateNoWindow = True}
        Try
          Using p = Process.Start(info)
            p.WaitForExit()
          End Using
        Catch ex As Win32Exception
          Return Nothing
        End Try
        ' pdftoppm pads the page numbers to one width, so the names sort in page order.
        Return Directory.GetFiles(folder, "page-*.png").OrderBy(Function(f) f, StringComparer.Ordinal).
          Select(AddressOf LoadPage).ToList()
      Finally
        Directory.Delete(folder, True)
      End Try
    End Function

    ''' <summary>A copy of the page image: under Mono a PictureBox left a bitmap read from a stream unpainted.</summary>
    Private Shared Function LoadPage(file As String) As Image
      Using page As New Bitmap(New MemoryStream(IO.File.ReadAllBytes(file)))
        Return New Bitmap(page)
      End Using
    End Function

  End Class

End Namespace
