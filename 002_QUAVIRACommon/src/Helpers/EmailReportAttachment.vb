Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces

Namespace Helpers

  ''' <summary>
  ''' A report rendered once, when attached, to PDF or XLSX bytes and named after its
  ''' DocumentFileName. Rendering errors (including a CacheItemException from the report's data)
  ''' reach the caller.
  ''' </summary>
  Public Class EmailReportAttachment

    Public Enum FileTypeOption
      PDF
      XLSX
    End Enum

    Public ReadOnly Property FileName As String
    Public ReadOnly Property ByteData As Byte()

    ''' <summary>
    ''' A new stream over the bytes on every read, because a sent mail attachment disposes the
    ''' stream it was given.
    ''' </summary>
    Public ReadOnly Property MemoryStream As IO.MemoryStream
      Get
        Return New IO.MemoryStream(ByteData, False)
      End Get
    End Property

    Public Sub New(report As IReport, fileType As FileTypeOption)
      Dim helper As New ReportHelper(report)
      If fileType = FileTypeOption.PDF Then
        _ByteData = helper.GetPDFBytes()
        _FileName = helper.FileName(".pdf")
      Else
        _ByteData = helper.GetExcelBytes()
        _FileName = helper.FileName(".xlsx")
      End If
    End Sub

  End Class

End Namespace
