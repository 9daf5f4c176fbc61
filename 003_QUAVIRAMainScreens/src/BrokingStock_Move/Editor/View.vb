Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators

Namespace BrokingStock_Move.Editor
  ''' <summary>
  ''' Lays out the stock-move editor: a header section over a content column holding a two-section
  ''' form. The structure matches the add editor, but with seven field rows and no lookup buttons.
  ''' </summary>
  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' The 88-pixel header holds two 32-pixel rows plus 10 pixels of padding top and bottom: 32 +
    ''' 32 + 20 = 84, leaving 4.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
      Dim header As New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)}
      sections(0).AddViewColumn(header)
      header.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel}}})
      header.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel}}})
      sections.Add(New ViewSection)
      ' The content column is created inline, so the next step finds it as ViewColumns(0). This
      ' depends on it being the first and only column in the section.
      sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
      ' The main panel is inset 5 pixels on its left and right.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
      Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Every field row has the same shape: a 150-pixel label cell, then an input cell at 100
    ''' percent of the remaining width. Each cell has 6 pixels of bottom padding. Seven 29-pixel
    ''' rows plus 10-pixel padding top and bottom come to 7 × 29 + 20 = 223 pixels.
    ''' </summary>
    Private Function GetMainPanel() As Panel
      Dim sections As New List(Of ViewSection) From {New ViewSection}
      Dim col As New ViewColumn With {.Padding = New Padding(10, 10, 10, 10)}
      sections(0).AddViewColumn(col)
      ' The first five rows show the stock line's client, location, product, stock location and
      ' quantity in text boxes.
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
          New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
          New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.ProductFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
          New ViewCell With {.Control = _cfg.Fields.ProductFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
          New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.StockQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
          New ViewCell With {.Control = _cfg.Fields.StockQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
      ' The last two rows hold combo boxes for the location and the target stock location.
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
          New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.ToStockLocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)},
          New ViewCell With {.Control = _cfg.Fields.ToStockLocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
      ' Adds a final row with no properties set after the seven field rows.
      col.AddRow()
      ' 55 pixels matches the button column exactly: a 5-pixel separator, a 40-pixel button row
      ' and 10 pixels of bottom padding.
      sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      Dim buttons As New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)}
      sections(1).AddViewColumn(buttons)
      buttons.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = New Separator}}})
      ' The leading empty, unsized cell sits before the buttons. Cancel and Save follow at 100
      ' pixels each, with 10 pixels of padding above and to their right.
      Dim buttonRow As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40}
      buttonRow.ViewCells.Add(New ViewCell)
      buttonRow.ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      buttonRow.ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      buttons.AddViewRow(buttonRow)
      Return New Panel(sections)
    End Function

  End Class
End Namespace
