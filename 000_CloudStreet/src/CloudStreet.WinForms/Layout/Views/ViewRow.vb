Namespace CloudStreet.WinForms.Layout.Views

  ''' <summary>A row of a column: its cells sit side by side. A row with no height set takes the room left.</summary>
  Public Class ViewRow
    Public Property Id As String
    Public Property HeightSizeType As SizeType = SizeType.Percent
    Public Property Height As Single = 100
    Public Property Padding As Padding
    Public Property ViewCells As New List(Of ViewCell)

    ''' <summary>Adds a cell and gives the row back, for layouts built in one expression.</summary>
    Public Function AddViewCell(cell As ViewCell) As ViewRow
      ViewCells.Add(cell)
      Return Me
    End Function

    ''' <summary>Adds the cells in their order and gives the row back.</summary>
    Public Function AddViewCellRange(cells As IEnumerable(Of ViewCell)) As ViewRow
      ViewCells.AddRange(cells)
      Return Me
    End Function
  End Class

End Namespace
