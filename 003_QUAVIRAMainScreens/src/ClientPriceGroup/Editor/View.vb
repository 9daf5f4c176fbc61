' Builds the editor's layout from the controls in _cfg.Fields, so those controls must exist before
' CreateScreen runs. The top section is an 88-high header on the application colour, holding the
' title and subtitle labels. Below it, a content section holds the panel from GetMainPanel. That
' panel has a 600-wide form row with the name label and text box, then a footer with a separator
' and the Close and Save buttons.
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms

Namespace ClientPriceGroup.Editor
Public Class View
	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	Public Function CreateScreen() As LayoutPanel
		Dim sections = New List(Of ViewSection) From {
			New ViewSection() With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 88
			}
		}

		' Two 32-high rows plus 10 of top and 10 of bottom padding take 84 of the section's 88.
		sections(0).AddViewColumn(New ViewColumn With {
			.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor,
			.ForeColor = MAINFORMSV.ForeColor,
			.Padding = New Padding(10, 10, 10, 10)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = Windows.Forms.SizeType.Absolute,
			.Height = 32
		})
		' ViewRows(0) and ViewRows(1) depend on the order in which rows are added. Inserting a row
		' earlier would shift these indices onto the wrong row.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
			.Control = _cfg.Fields.HeaderPanelTitleLabel,
			.WidthSizeType = Windows.Forms.SizeType.Percent,
			.Width = 100
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = Windows.Forms.SizeType.Absolute,
			.Height = 32
		})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
			.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
			.WidthSizeType = Windows.Forms.SizeType.Percent,
			.Width = 100
		})

		' Unlike the header, this section is given no fixed height.
		sections.Add(New ViewSection())
		sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = GetMainPanel(),
					.Padding = New Padding(5, 0, 5, 0)
				}
			}
		})

		Dim panel = New LayoutPanel(sections, Nothing)
		panel.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL

		Return panel
	End Function

	Private Function GetMainPanel() As Panel
		Dim sections = New List(Of ViewSection) From {
			New ViewSection() With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 49
			}
		}

		' Inside the 600 width, the 10 padding on each side leaves 580. The 150-wide label cell
		' then leaves about 430 for the text box, which takes 100 percent of the remainder.
		sections(0).AddViewColumn(New ViewColumn With {
			.WidthSizeType = Windows.Forms.SizeType.Absolute,
			.Width = 600,
			.Padding = New Padding(10, 10, 10, 10)
		})

		' A 29-high row plus 10 of top and 10 of bottom padding gives the 49 set on this section.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = Windows.Forms.SizeType.Absolute,
			.Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientPriceGroupNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientPriceGroupNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		' The 5-high separator row, the 40-high button row and 10 of bottom padding add up to this
		' 55.
		sections.Add(New ViewSection() With {
			.HeightSizeType = Windows.Forms.SizeType.Absolute,
			.Height = 55
		})

		sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = Windows.Forms.SizeType.Absolute,
			.Height = 5
		})
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = Windows.Forms.SizeType.Absolute,
			.Height = 40
		})
		' This empty cell comes before the two fixed 100-wide button cells. The buttons appear
		' Close first, then Save, with a 10 gap to the right of Close.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

		Return New Panel(sections, Nothing, Nothing)
	End Function
End Class
End Namespace
