' Builds the layout for a screen with a header and a body holding a notes box and Cancel/Save
' buttons, and is compiled only when CONFIG is not "Mobile". CreateScreen stacks a fixed-height
' header section over a content section whose single cell holds the panel built by GetMainPanel.
' Every control placed here comes from _cfg.Fields, so those controls must exist before
' CreateScreen is called. Sections, columns and rows are reached by index right after they are
' added, so the positions used depend on the order of the Add calls.
#If CONFIG <> "Mobile" Then
Namespace ClientStatement_Process.Editor

  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

      Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

      ' The header height of 88 holds the two 32-high rows plus 10 top and 10 bottom padding,
      ' which is 84, leaving 4 spare.
      sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
      ' The header column takes its colours from MainForm, so the header follows the application
      ' colour rather than a fixed value.
      sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = My.Forms.MainForm.ApplicationColor, .ForeColor = My.Forms.MainForm.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' ViewRows(1) below is valid only because this is the second row added to this column;
      ' adding a row in between would shift the index.
      sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})


      ' This section sets no height, unlike the header, so its size is left to the layout panel's
      ' defaults.
      sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection)
      sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

      ' GetMainPanel runs here, while the screen is being built, so each call to CreateScreen
      ' builds a new body panel.
      sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow _
                                          With {.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

      Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
      Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

      ' The height of 165 is the column's 10 top padding, the 145-high notes row and the 10 bottom
      ' padding.
      sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 165})
      sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
      ' The label gets a fixed 150 width, and the text box's 100 percent width is taken in the
      ' same row beside it.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The footer height of 55 is the 5-high separator row, the 40-high button row and the
      ' column's 10 bottom padding.
      sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

      sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow _
                                          With {.HeightSizeType = SizeType.Absolute, .Height = 5})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})

      sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow _
                                           With {.HeightSizeType = SizeType.Absolute, .Height = 40})
      ' This empty cell has no control and comes before the two 100-wide button cells in the row.
      sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell)
      ' The 10 right padding on Cancel is what separates it from Save.
      sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      Return New CloudStreet.WinForms.Layout.Panels.Panel(sections)

    End Function

  End Class

End Namespace
#End If
