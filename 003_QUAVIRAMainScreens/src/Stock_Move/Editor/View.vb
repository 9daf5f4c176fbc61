Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators

Namespace Stock_Move.Editor
  ''' <summary>
  ''' Builds the editor's layout tree from the controls held in Fields; besides the configuration
  ''' reference it keeps no state.
  ''' </summary>
  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Builds two stacked sections: a fixed 88-pixel header in the application colours, and a
    ''' content section holding the main panel. The header's two 32-pixel rows plus 10 pixels of
    ''' padding above and below use 84 of the 88 pixels. HEADER_PANEL, CONTENT_PANEL and
    ''' SCREEN_PANEL are the Ids that panels are looked up by, as the list screen does with
    ''' FindPanelById.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
      sections(0).AddViewColumn(New ViewColumn() With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
      sections.Add(New ViewSection)
      sections(1).AddViewColumn(New ViewColumn() With {.Id = CONTENT_PANEL})
      ' The main panel gets 5 pixels of side padding and no vertical padding inside the content
      ' column.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
      Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Lays out five label-and-input rows above a button bar, each row pairing a 140-pixel label
    ''' cell with an input cell at 100 percent width. The heights add up exactly: five rows of 29
    ''' plus 10 pixels of padding above and below give the first section's 165, and the 5-pixel
    ''' separator row, the 40-pixel button row and 10 pixels of bottom padding give the second
    ''' section's 55.
    ''' </summary>
    Private Function GetMainPanel() As Panel
      Dim s As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 165}, New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55}}
      s(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 10, 10, 10)})
      s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140}, New ViewCell() With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100}}})
      s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ProductFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140}, New ViewCell() With {.Control = _cfg.Fields.ProductFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100}}})
      s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140}, New ViewCell() With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100}}})
      s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.StockQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140}, New ViewCell() With {.Control = _cfg.Fields.StockQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100}}})
      s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ToStockLocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140}, New ViewCell() With {.Control = _cfg.Fields.ToStockLocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100}}})
      s(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
      s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = New Separator}}})
      ' An empty leading cell comes before the two 100-pixel buttons, with Cancel placed before
      ' Save and spaced from it by Cancel's 10-pixel right padding; both buttons have 10 pixels of
      ' top padding.
      s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
      Return New Panel(s)
    End Function

  End Class
End Namespace
