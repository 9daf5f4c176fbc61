Namespace CloudStreet.WinForms.Layout.Views

  ''' <summary>
  ''' A horizontal band of a layout: its columns sit side by side. A section with no height set takes
  ''' the room left (100 percent).
  ''' </summary>
  Public Class ViewSection
    Public Property HeightSizeType As SizeType = SizeType.Percent
    Public Property Height As Single = 100
    Public Property Padding As Padding
    Public Property ViewColumns As New List(Of ViewColumn)

    Public Sub AddViewColumn(column As ViewColumn)
      ViewColumns.Add(column)
    End Sub
  End Class

End Namespace
