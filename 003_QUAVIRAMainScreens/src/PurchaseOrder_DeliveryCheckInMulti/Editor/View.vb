' Builds the layout of the multi-order delivery check-in editor from controls supplied by the
' configuration. CreateScreen stacks an 88-high coloured header, holding the title and subtitle
' labels, above a content section whose single cell is the panel from GetMainPanel. That panel
' stacks a 194-high details column of six label and field rows over a 55-high strip with a
' separator and the cancel and save buttons. Apart from the separator and an empty cell, every
' control placed here comes from _cfg.Fields.
Imports System.Collections.Generic
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
	Public Class View
		''' <summary>
		''' Supplies every field control placed on the screen; it is set once in the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Function CreateScreen() As LayoutPanel
			Dim sections As New List(Of ViewSection)
			' Sections, columns and rows are fetched back by position (Item(0), ViewColumns(0),
			' ViewRows(n)) right after they are added. Each Add must therefore come before the
			' indexed access that uses it, and inserting a row shifts the index of every later
			' row.
			With sections
				.add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})
				' Header section
				With .Item(0)
					' The two 32-high rows plus 10 padding at top and bottom use 84 of the
					' section's 88.
					.AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
					With .ViewColumns(0)
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
						.ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
						.ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
					End With
				End With

				.add(New ViewSection)
				' Content section
				With .Item(1)
					.AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
					With .ViewColumns(0)
						' The content column holds one row whose only cell is the whole
						' details-and-buttons panel, inset 5 on the left and right.
						.AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
					End With
				End With
			End With

			' The returned panel carries the screen-panel id, alongside the header and content ids
			' set on the two columns.
			Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
		End Function

		Private Function GetMainPanel() As Panel
			Dim sections = New List(Of ViewSection)

			With sections
				' Details sections (1)
				.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 194})
				With .Item(0)
					' The height fits exactly: six 29-high rows give 174, and 10 top plus 10
					' bottom padding makes the section's 194. Adding a row here needs the section
					' height raised by 29.
					.AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 10)})
					With .ViewColumns(0)
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
						' Every details row repeats one pattern: a label cell fixed at 150 wide
						' and a field cell sized at 100 percent, both with 6 padding at the
						' bottom.
						.ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
						.ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
						.ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
						.ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
						.ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
						.ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
						.ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DeliveryFromDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
						.ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DeliveryFromDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
						.ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DeliveryToDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
						.ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DeliveryToDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
						.ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OrderCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
						.ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OrderCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
					End With
				End With

				' Buttons section
				.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
				With .Item(1)
					' This height also adds up: the 5-high separator row plus the 40-high button
					' row plus 10 bottom padding equals the section's 55.
					.AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
					With .ViewColumns(0)
						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
						.ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Controls.Separators.Separator})

						.AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
						' The empty first cell carries no control or size and comes before the two
						' fixed 100-wide buttons, with cancel placed before save.
						.ViewRows(1).ViewCells.Add(New ViewCell())
						.ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
						.ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
					End With
				End With
			End With

			Return New Panel(sections)
		End Function

	End Class
End Namespace
