' Builds the Region editor's screen layout from controls already held in the configuration's
' Fields. The layout is a coloured header with a title and subtitle, then a content area holding
' four label and text box pairs above a row of Delete, Cancel and Save buttons. CreateScreen
' assembles the outer sections and calls GetMainPanel for the content cell, so the inner panel is
' built while CreateScreen runs. Both methods add sections, columns, rows and cells in order and
' then reach them by index, so each index refers to the item added at that position.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Forms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Panels

Namespace Region.Editor
Public Class View

  ''' <summary>
  ''' Read-Only copy of the config on this EditorView (Configuration)
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " CONSTRUCTOR "

  ''' <summary>
  ''' The configuration's Fields supply every labelled control the layout places; the only control
  ''' the View creates itself is the separator.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#End Region
#Region "Methods "

#Region " CREATE SCREEN "

  ''' <summary>
  ''' Returns the whole screen as a LayoutPanel of two sections, tagged SCREEN_PANEL. Each call
  ''' builds new sections and a new main panel but places the same Fields controls.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel
    Dim sections As New List(Of ViewSection)

    '########################
    '         HEADER
    '########################
    sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
    ' The 88 header height holds the 10 top padding, two 32-high rows and the 10 bottom padding:
    ' 10 + 32 + 32 + 10 = 84, with 4 to spare.
    sections(0).AddViewColumn(
            New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                       .WidthSizeType = SizeType.Percent,
                                       .Width = 100})
    ' ViewRows(1) is valid only because this second AddViewRow has run first. Adding a row above
    ' the subtitle would shift this index.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                       .WidthSizeType = SizeType.Percent,
                                       .Width = 100})
    '########################
    '         MAIN PANEL
    '########################
    sections.Add(New ViewSection())
    ' Unlike the fixed 88-high header, the main section sets no height of its own.
    sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
    ' The row is built with its cell list in one initialiser instead of AddViewRow followed by
    ' ViewCells.Add. Its single cell holds the panel from GetMainPanel, with 5 padding on the left
    ' and right.
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                              .ViewCells = New List(Of ViewCell)(
                                                {
                                                  New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                                })
                                            })

    Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
  End Function

#End Region

#Region " GET MAIN PANEL "

  ''' <summary>
  ''' Builds the form body as one fixed-height section of field rows over one fixed-height button
  ''' section.
  ''' </summary>
  Private Function GetMainPanel() As Panel
    Dim sections As New List(Of ViewSection)

    ' 136 fits exactly: 10 top padding + four 29-high rows + 10 bottom padding = 10 + 116 + 10 =
    ' 136. A fifth field row needs this raised by 29, to 165.
    sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 136})
    ' The column is fixed at 550 wide with 10 padding on each side. Each row pairs a fixed
    ' 150-wide label with a text box whose width is given as 100 percent rather than a fixed size.
    sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 10)})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' Every field cell has 6 bottom padding, so 23 of each 29-high row is left for the control.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentRegionNameTextBox_Label,
                                                                            .WidthSizeType = SizeType.Absolute,
                                                                            .Width = 150,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentRegionNameTextBox,
                                                                             .WidthSizeType = SizeType.Percent,
                                                                             .Width = 100,
                                                                             .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RegionTypeNameTextBox_Label,
                                                                             .WidthSizeType = SizeType.Absolute,
                                                                             .Width = 150,
                                                                             .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RegionTypeNameTextBox,
                                                                             .WidthSizeType = SizeType.Percent,
                                                                             .Width = 100,
                                                                             .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RegionNameTextBox_Label,
                                                                             .WidthSizeType = SizeType.Absolute,
                                                                             .Width = 150,
                                                                             .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RegionNameTextBox,
                                                                             .WidthSizeType = SizeType.Percent,
                                                                             .Width = 100,
                                                                             .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RegionCodeTextBox_Label,
                                                                             .WidthSizeType = SizeType.Absolute,
                                                                             .Width = 150,
                                                                             .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RegionCodeTextBox,
                                                                             .WidthSizeType = SizeType.Percent,
                                                                             .Width = 100,
                                                                             .Padding = New Padding(0, 0, 0, 6)})

    '########################
    '   BUTTON SECTION
    '########################
    sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
    ' The 55 section height = 5-high separator row + 40-high button row + 10 bottom padding on
    ' this column.
    sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
    ' This cell has no control and no size set, unlike the three fixed 100-wide button cells that
    ' follow it.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
    ' Delete and Cancel each carry 10 right padding, which makes the gap before the next button;
    ' Save, placed last, has none. Each button cell's 10 top padding leaves 30 of the 40-high row
    ' for the button.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton,
                                                                             .WidthSizeType = SizeType.Absolute,
                                                                             .Width = 100,
                                                                             .Padding = New Padding(0, 10, 10, 0)})
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton,
                                                                            .WidthSizeType = SizeType.Absolute,
                                                                            .Width = 100,
                                                                            .Padding = New Padding(0, 10, 10, 0)})
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton,
                                                                            .WidthSizeType = SizeType.Absolute,
                                                                            .Width = 100,
                                                                            .Padding = New Padding(0, 10, 0, 0)})


    ' Returned as a Panel rather than a LayoutPanel, and used by CreateScreen as the control of
    ' the content cell.
    Return New Panel(sections)
  End Function

#End Region

#End Region
End Class
End Namespace
