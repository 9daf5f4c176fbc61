Namespace CloudStreet.WinForms.Layout.Views

  ''' <summary>
  ''' One cell of a row, holding a control (or a report, or nothing: an empty cell takes up room). A cell
  ''' with no width set takes the room left.
  ''' </summary>
  Public Class ViewCell
    Public Property Control As Control
    Public Property WidthSizeType As SizeType = SizeType.Percent
    Public Property Width As Single = 100
    Public Property Padding As Padding

    ''' <summary>A report shown in the cell; placed like Control when it is a control.</summary>
    Public Property Report As Object
  End Class

End Namespace
