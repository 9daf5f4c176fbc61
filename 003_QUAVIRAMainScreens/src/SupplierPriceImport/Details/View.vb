' Builds the supplier price import screen as a CloudStreet layout of two sections. The first
' section is a fixed-height header. The second section is a content area that holds a tab dock
' with two tabs. The "Valid" tab shows the valid-import grid and the "Grid" tab shows the
' invalid-import grid, and each tab gets its own scrolling panel from a private builder. All
' controls come from the configuration's Fields. Initialise selects a tab by the same key that
' CreateScreen registers, so the two strings must stay in step.
Imports CloudStreet.WinForms.Types
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels

Namespace SupplierPriceImport.Details
  Public Class View

#Region " Declarations "

#Region " Private Fields "
    ''' <summary>
    ''' Source of every control placed on the screen, including the labels, buttons, grids and the
    ''' tab set.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
    Public Sub New(ByVal config As Configuration)
      Me._cfg = config
    End Sub
#End Region

#End Region

#Region " Implementation "
    Public Sub Initialise()
      ' Selects the tab by its string key. This key must match the "Valid" key that CreateScreen
      ' adds to the tab dock.
      Me._cfg.Fields.Tabs.SelectTab("Valid")
    End Sub

    ''' <summary>
    ''' Each section, column and row is added before it is reached by index, so the ViewColumns(0)
    ''' and ViewRows(n) lookups below depend on the order of these Add calls.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      Dim sections As New List(Of ViewSection)

      ' The header section has a fixed height of 118. Its three rows take 32 + 32 + 29 = 93 of
      ' that, and the column's 10-pixel top and bottom padding sits in the rest.
      sections.Add(New ViewSection With
        {
          .HeightSizeType = SizeType.Absolute,
          .Height = 118
        })

      ' The header column takes its back and fore colours from MAINFORMSV and is identified by the
      ' header panel id.
      sections(0).AddViewColumn(New ViewColumn With
                                {
                                  .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                  .BackColor = MAINFORMSV.ApplicationColor,
                                  .ForeColor = MAINFORMSV.ForeColor,
                                  .Padding = New Padding(10, 10, 10, 10)
                                })

      ' COLUMN ONE
      sections(0).ViewColumns(0).AddViewRow(
        New ViewRow With
        {
          .HeightSizeType = SizeType.Absolute,
          .Height = 32
        })
      ' The title takes a 100% width cell. It shares the row with the fixed 300-wide user info
      ' cell that follows.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
        New ViewCell With
            {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
        New ViewCell With
            {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
            })
      sections(0).ViewColumns(0).AddViewRow(
        New ViewRow With
        {
          .HeightSizeType = SizeType.Absolute,
          .Height = 32
        })
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With
        {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })
      sections(0).ViewColumns(0).AddViewRow(
        New ViewRow With
        {
          .HeightSizeType = SizeType.Absolute,
          .Height = 29
        })
      ' The two action buttons are each 160 wide, and their 10-pixel right padding keeps them
      ' apart.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With
        {
            .Control = _cfg.Fields.EditExcelImport_SupplierPriceButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
       New ViewCell With
        {
            .Control = _cfg.Fields.CommitImportedRecordsButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })

      ' The trailing cell in the button row holds no control.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell)

      ' The content section is added with default sizing and takes its id from the content panel
      ' constant.
      sections.Add(New ViewSection)
      sections(1).AddViewColumn(New ViewColumn With
                                {
                                    .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                                })

      ' Each call builds its panel immediately and registers it under a key. "Valid" is the key
      ' that Initialise later selects.
      _cfg.Fields.Tabs.AddTabToTabDock("Valid", GetValidPanel)
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
      ' The single content row contains only the tab dock, so each tab panel fills the content
      ' area.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}
                                            })

      ' The returned panel is tagged with the screen panel id.
      Return New LayoutPanel(sections) With
      {
        .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
      }
    End Function

#End Region

    ''' <summary>
    ''' Builds the panel for the "Valid" tab. It is one full-size section, column and row holding
    ''' the valid-import grid, with 10-pixel padding around it and a 6-pixel gap below the grid.
    ''' </summary>
    Private Function GetValidPanel() As CloudStreet.WinForms.Layout.Panels.Panel

      Dim sections As New List(Of ViewSection)
      sections.Add(New ViewSection With
                 {
                     .HeightSizeType = SizeType.Percent,
                     .Height = 100
                 })
      sections(0).AddViewColumn(New ViewColumn With
                                {
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)
                                })
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                                .HeightSizeType = SizeType.Percent,
                                                .Height = 100
                                            })

      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With
                                                             {
                                                                 .Control = _cfg.Fields.SupplierPrice_ValidImportGrid,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                             })
      ' With AutoScroll on and a minimum of 1150 by 200, a smaller area scrolls instead of
      ' squeezing the grid.
      Return New CloudStreet.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Mirrors GetValidPanel but holds the invalid-import grid, and it is registered under the
    ''' "Grid" tab.
    ''' </summary>
    Private Function GetGridPanel() As CloudStreet.WinForms.Layout.Panels.Panel

      Dim sections As New List(Of ViewSection)
      sections.Add(New ViewSection With
                 {
                     .HeightSizeType = SizeType.Percent,
                     .Height = 100
                 })
      sections(0).AddViewColumn(New ViewColumn With
                                {
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)
                                })
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                                .HeightSizeType = SizeType.Percent,
                                                .Height = 100
                                            })

      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With
                                                             {
                                                                 .Control = _cfg.Fields.SupplierPrice_InvalidImportGrid,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                             })
      Return New CloudStreet.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

    End Function
  End Class
End Namespace
