Imports CloudStreet.WinForms.Layout.Panels

Namespace CloudStreet.WinForms.Layout.Views

  ''' <summary>
  ''' A column of a section: its rows sit one above the other. Setting Width after the layout is built
  ''' resizes the column on screen (a width of 0 hides it, as the collapsed filter panel does).
  ''' </summary>
  Public Class ViewColumn
    Private _width As Single = 100

    Public Property Id As String
    Public Property WidthSizeType As SizeType = SizeType.Percent
    Public Property Padding As Padding
    Public Property BackColor As Color
    Public Property ForeColor As Color
    Public Property ViewRows As New List(Of ViewRow)

    ''' <summary>The section table and column index this column was laid out in.</summary>
    Friend Property SectionPanel As LayoutPanel
    Friend Property ColumnIndex As Integer
    ''' <summary>The width the column was laid out with.</summary>
    Friend Property LaidOutWidth As Single

    ''' <summary>The width its fixed cells need (with paddings), for a column laid out with width 0.</summary>
    Friend ReadOnly Property ContentWidth As Single
      Get
        Dim widest As Single = 0
        For Each row In ViewRows
          Dim width = row.ViewCells.Where(Function(c) c.WidthSizeType = SizeType.Absolute).Sum(Function(c) c.Width + c.Padding.Horizontal)
          widest = Math.Max(widest, width + row.Padding.Horizontal)
        Next
        Return widest + Padding.Horizontal
      End Get
    End Property

    Public Property Width As Single
      Get
        Return _width
      End Get
      Set(value As Single)
        _width = value
        If SectionPanel IsNot Nothing Then
          SectionPanel.ColumnStyles(ColumnIndex) = New ColumnStyle(WidthSizeType, value)
          Dim columnPanel = SectionPanel.GetControlFromPosition(ColumnIndex, 0)
          If columnPanel IsNot Nothing Then columnPanel.Visible = (value > 0)
        End If
      End Set
    End Property

    ''' <summary>Adds a row and gives the column back, for layouts built in one expression.</summary>
    Public Function AddViewRow(row As ViewRow) As ViewColumn
      ViewRows.Add(row)
      Return Me
    End Function

    ''' <summary>Adds an empty row that takes the room left below the others.</summary>
    Public Sub AddRow()
      ViewRows.Add(New ViewRow)
    End Sub
  End Class

End Namespace
