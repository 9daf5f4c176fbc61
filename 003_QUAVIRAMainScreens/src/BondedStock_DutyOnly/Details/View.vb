Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators

Namespace BondedStock_DutyOnly.Details
  ''' <summary>
  ''' Builds the details screen layout: a fixed header and a single content column holding the Main
  ''' tab, with no filter panel.
  ''' </summary>
  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub Initialise()
      ' Makes Main the selected tab at start; it is the only tab added in CreateScreen.
      _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    ''' <summary>
    ''' The header repeats the list screens' layout, with 32 + 32 + 29 pixel rows and 10-pixel
    ''' padding giving 113 of its 118 pixels. The body holds only the content column.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}
      Dim header As New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)}
      sections(0).AddViewColumn(header)
      header.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel}, New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300}}})
      header.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel}}})
      Dim buttons As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29}
      buttons.ViewCells.Add(New ViewCell)
      header.AddViewRow(buttons)
      sections.Add(New ViewSection)
      Dim content As New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL}
      sections(1).AddViewColumn(content)
      _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
      content.AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})
      Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' The grid fills the whole tab and there is no button row. Scrollbars appear below 935 by 240
    ''' pixels.
    ''' </summary>
    Private Function GetMainPanel() As Panel
      Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
      Dim col As New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)}
      sections(0).AddViewColumn(col)
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Grid, .Padding = New Padding(0, 0, 0, 6)}}})
      Return New Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 240), .AutoScroll = True}
    End Function

  End Class
End Namespace
