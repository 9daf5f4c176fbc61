' Builds the sales order editor screen as a tree of sections, columns, rows and cells, each cell
' holding a control taken from the configuration's Fields object. CreateScreen makes the outer
' screen panel: a fixed-height header band with title and subtitle, and a content section whose
' only cell holds the panel from GetMainPanel. That inner panel stacks eight labelled input rows
' above a footer with a separator and the cancel and save buttons. The configuration passed to the
' constructor supplies every control except the separator and an empty spacer cell.
Imports QUAVIRA.Main
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Constants

Namespace SalesOrder.Editor
''' <summary>
''' Keeps only the configuration, so each CreateScreen call builds a new layout tree around the same
''' control instances from _cfg.Fields.
''' </summary>
Public Class View

#Region " Attributes, properties & initialization "
	' 
	' attributes & properties
	' 

	Private ReadOnly _cfg As Configuration

#End Region

#Region " Public methods "
	' 
	' Public methods
	' 

	Public Sub New(config As Configuration)
		' No null check is made here, so a Nothing configuration only fails later with a
		' NullReferenceException when CreateScreen reads _cfg.Fields.
		_cfg = config
	End Sub
	Public Function CreateScreen() As LayoutPanel
		' The 88-pixel header fits two 32-pixel rows plus 10 pixels of top and bottom padding,
		' which is 84 pixels and leaves 4 spare.
		Dim sections As New List(Of ViewSection) From {
				New ViewSection With {.Height = 88, .HeightSizeType = SizeType.Absolute}
		}

		sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
		' Rows are reached by position, so the index in each ViewRows(n) must match the number of
		' rows added before it; adding or reordering a row means renumbering the lines after it.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 32, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .Width = 100, .WidthSizeType = SizeType.Percent})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 32, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .Width = 100, .WidthSizeType = SizeType.Percent})

		' Unlike the header, this section gets no height settings and keeps whatever defaults
		' ViewSection has.
		sections.Add(New ViewSection())
		sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
		' The row and its cell list are built in one initializer here, rather than by AddViewRow
		' followed by ViewCells.Add. The main panel is placed as an ordinary cell control with 5
		' pixels of padding on each side.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
			}
		})

		Return New LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
	End Function

#End Region

#Region " Private methods "
	' 
	' Private methods
	' 
	Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
		' The height comes from eight 29-pixel rows plus 10 pixels of padding top and bottom: 8 ×
		' 29 + 20 = 252.
		Dim sections As New List(Of ViewSection) From {
				New ViewSection With {.Height = 252, .HeightSizeType = SizeType.Absolute}
		}

		' Each row below pairs a 150-pixel label with a 100 percent field. If the percent cell
		' takes the space left over, a plain row gets 600 − 20 − 150 = 430 pixels for its field,
		' and a row with a 37-pixel button leaves 393.
		sections(0).AddViewColumn(New ViewColumn With {.Width = 600, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		' The 6-pixel bottom padding on every cell is the gap between rows, so each control gets
		' 23 of its row's 29 pixels.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleByUIDComboBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleByUIDComboBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockTypeIDComboBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockTypeIDComboBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
		' The button's 6-pixel left padding separates it from the selector beside it; only this
		' row and the selling client row carry a button.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Button, .Width = 37, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(6, 0, 0, 6)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderContactIDComboBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OrderContactIDComboBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SellingClientIDSelector_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SellingClientIDSelector, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SellingClientIDSelector_Button, .Width = 37, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(6, 0, 0, 6)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleLocationIDComboBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleLocationIDComboBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLocationIDComboBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLocationIDComboBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.Height = 29, .HeightSizeType = SizeType.Absolute})
		sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryLocationIDComboBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryLocationIDComboBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})

		' The footer height is 5 for the separator row, 40 for the button row and 10 of bottom
		' column padding: 5 + 40 + 10 = 55.
		sections.Add(New ViewSection With {
			.Height = 55,
			.HeightSizeType = SizeType.Absolute
		})

		sections(1).AddViewColumn(New ViewColumn With {
			.Padding = New Padding(5, 0, 5, 10)
		})
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.Height = 5, .HeightSizeType = SizeType.Absolute
		})
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = New CloudStreet.WinForms.Controls.Separators.Separator()
		})

		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.Height = 40, .HeightSizeType = SizeType.Absolute
		})
		' This cell holds no control and sits ahead of the two fixed 100-pixel buttons as a
		' spacer.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
		' The 10-pixel right padding keeps cancel apart from save, and the 10-pixel top padding
		' leaves each button 30 of the row's 40 pixels.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.MainCancelButton,
			.Width = 100,
			.WidthSizeType = SizeType.Absolute,
			.Padding = New Padding(0, 10, 10, 0)
		})
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.MainSaveButton,
			.Width = 100,
			.WidthSizeType = SizeType.Absolute,
			.Padding = New Padding(0, 10, 0, 0)
		})


		' Unlike CreateScreen, this returns a plain Panel without an Id, passing Nothing for both
		' extra constructor arguments.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
	End Function


#End Region

End Class
End Namespace
