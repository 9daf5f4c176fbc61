' Builds the sales-order processing editor screen as a nested layout of sections, columns, rows
' and cells filled with controls taken from a Configuration object. CreateScreen makes a fixed
' header holding title and subtitle labels above a content section whose single cell holds the
' panel built by GetMainPanel. GetMainPanel lays out a 600-pixel-wide column of label and input
' pairs broken up by separators, followed by a footer section with cancel and save buttons. Apart
' from the separators and one empty footer cell, every control placed here is read from
' _cfg.Fields rather than created.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Separators
Namespace SalesOrder_Process.Editor
Public Class View

	''' <summary>
	''' Supplies every labelled input, header label and button this class places; it is set once in
	''' the constructor and only read afterwards.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Builds two sections, a fixed-height header and a content area, and wraps them in a
	''' LayoutPanel. GetMainPanel runs while the content cell is being built.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel
		' The first section is 88 pixels tall. Its two 32-pixel rows plus the column's 10-pixel
		' top and bottom padding use 84 of them.
		Dim sections As New List(Of ViewSection) From {
			New ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 88
			}
		}
		sections(0).AddViewColumn(New ViewColumn With {
			.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
			.BackColor = MAINFORMSV.ApplicationColor,
			.ForeColor = MAINFORMSV.ForeColor,
			.Padding = New Padding(10, 10, 10, 10)
		})
		' ViewRows(n) refers to the nth row added to the column, so each cell must be added after
		' its row's AddViewRow call.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 32
		})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.HeaderPanelTitleLabel,
			.WidthSizeType = SizeType.Percent,
			.Width = 100
		})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 32
		})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
			.WidthSizeType = SizeType.Percent,
			.Width = 100
		})
		' The content section is given no height, so it takes the ViewSection defaults rather than
		' a fixed size like the header.
		sections.Add(New ViewSection)
		sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
		' This row is built with its cell list inline, unlike the header rows, which are created
		' empty and filled afterwards.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = GetMainPanel(),
					.Padding = New Padding(5, 0, 5, 0)
				}
			}
		})

		' The outer panel gets the screen Id, while its two columns carry the header and content
		' Ids.
		Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
	End Function

	''' <summary>
	''' Lays out fifteen fixed rows of label and control pairs and separators in one section, then a
	''' footer section holding the buttons, and returns them as a Panel.
	''' </summary>
	Private Function GetMainPanel() As Panel
		' Fifteen rows of 29 pixels make 435. Adding the column's 10-pixel top and bottom padding
		' gives exactly this 455.
		Dim sections As New List(Of ViewSection) From {
			New ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 455
			}
		}
		' The fixed 600-pixel width, less 20 pixels of side padding, leaves 580 pixels for each
		' row.
		sections(0).AddViewColumn(New ViewColumn With {
			.WidthSizeType = SizeType.Absolute,
			.Width = 600,
			.Padding = New Padding(10, 10, 10, 10)
		})

		' Each pair row has a 200-pixel label cell followed by a 100-percent input cell, so the
		' input takes what remains: 580 minus 200 is 380 pixels. Every cell's 6-pixel bottom
		' padding leaves 23 of the row's 29 pixels for the control.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.PaymentMethodComboBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.PaymentMethodComboBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		' Row indices are hard-coded in the order rows are added. Inserting or removing a row
		' means renumbering every later ViewRows index and changing the 455-pixel section height
		' by 29 per row.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.OutstandingReceiptAmtTextBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.OutstandingReceiptAmtTextBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsAddToClientInvoiceSummaryCheckBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsAddToClientInvoiceSummaryCheckBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' Separators are created new on each call, unlike the field controls. Each one spans the
		' full row and divides the form into payment, dispatch, invoice, tasting-notes and
		' communication groups.
		sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
			.Control = New Separator,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.DeliveryMethodNameTextBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.DeliveryMethodNameTextBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsMarkAllItemsAsDispatchedCheckBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsMarkAllItemsAsDispatchedCheckBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsPrintDispatchNoteCheckBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsPrintDispatchNoteCheckBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
			.Control = New Separator,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsPrintEmailInvoiceCheckBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsPrintEmailInvoiceCheckBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
			.Control = New Separator,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsPrintEmailTastingNotesCheckBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsPrintEmailTastingNotesCheckBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' This combo box sits directly below the tasting-notes checkbox. The gift-format row
		' follows it before the next separator.
		sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.TastingNotesContactIDComboBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.TastingNotesContactIDComboBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsGiftFormatCheckBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.IsGiftFormatCheckBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {
			.Control = New Separator,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' The communication type row is the fifteenth and last row. Its index of 14 is why the
		' section height covers fifteen rows.
		sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.CommTypeIDComboBox_Label,
			.WidthSizeType = SizeType.Absolute,
			.Width = 200,
			.Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.CommTypeIDComboBox,
			.WidthSizeType = SizeType.Percent,
			.Width = 100,
			.Padding = New Padding(0, 0, 0, 6)
		})

		' The footer is 55 pixels: a 5-pixel separator row plus a 40-pixel button row is 45, and
		' the column's 10-pixel bottom padding makes 55.
		sections.Add(New ViewSection With {
			.HeightSizeType = SizeType.Absolute,
			.Height = 55
		})
		sections(1).AddViewColumn(New ViewColumn With {
			.Padding = New Padding(5, 0, 5, 10)
		})
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
		' This separator cell sets no width, so it is sized by the ViewCell defaults.
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
		' An empty cell is added ahead of the buttons so they follow it in the row. Its size is
		' also left at the ViewCell defaults.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
		' The cancel button's 10-pixel right padding is what separates it from the save button.
		' Both buttons are pushed 10 pixels down from the separator by their top padding.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.MainCancelButton,
			.WidthSizeType = SizeType.Absolute,
			.Width = 100,
			.Padding = New Padding(0, 10, 10, 0)
		})
		' Save comes after cancel, so it is the last cell in the row.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.MainSaveButton,
			.WidthSizeType = SizeType.Absolute,
			.Width = 100,
			.Padding = New Padding(0, 10, 0, 0)
		})

		' Unlike CreateScreen, this returns a plain Panel with no Id. CreateScreen places it
		' directly into the content cell.
		Return New Panel(sections)
	End Function
End Class
End Namespace
