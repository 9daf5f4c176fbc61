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

    ''' <summary>Puts a control in the cell and gives the cell back, for cells built in one expression.</summary>
    Public Function SetControl(control As Control) As ViewCell
      Me.Control = control
      Return Me
    End Function
  End Class

End Namespace
