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

    ''' <summary>Adds a column and gives the section back, for layouts built in one expression.</summary>
    Public Function AddViewColumn(column As ViewColumn) As ViewSection
      ViewColumns.Add(column)
      Return Me
    End Function
  End Class

End Namespace
