' Builds the export editor's screen from nested sections, columns, rows and cells, placing
' controls that already exist on the configuration's Fields. CreateScreen stacks a fixed-height
' header above a content section, and it fills that content section with the panel from
' GetMainPanel. That panel arranges the export progress field, a separator and the cancel and save
' buttons. Only the separator is created here, so the Fields controls must exist before
' CreateScreen is called.
Option Explicit On
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace ExcelExport_ProductPrice.Editor
	Public Class View

	#Region " Constructors "

		''' <summary>
		''' Configuration passed in by the caller; every control placed in the layout is read from
		''' its Fields.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

	#End Region

	#Region " Methods "

		''' <summary>
		''' Returns the whole screen panel. The header section is 88 pixels tall, and its 10-pixel
		''' padding plus two 32-pixel rows (10+32+32+10 = 84) fit inside it. The content section
		''' sets no height.
		''' </summary>
		Public Function CreateScreen() As LayoutPanel
			Dim viewSections As New List(Of ViewSection) From {
					New ViewSection With {
						.HeightSizeType = Windows.Forms.SizeType.Absolute,
						.Height = 88
					}
				}
			'Header Panel Details
			viewSections(0).AddViewColumn(New ViewColumn With {
				.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
			})
			' Rows are reached by index after AddViewRow, so each row must be added before its
			' cells and in this order: title is row 0, subtitle is row 1.
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 32
			})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelTitleLabel,
				.WidthSizeType = Windows.Forms.SizeType.Percent,
				.Width = 100
			})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 32
			})
			viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				.WidthSizeType = Windows.Forms.SizeType.Percent,
				.Width = 100
			})

			'Content Details
			viewSections.Add(New ViewSection())
			viewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
			' The main panel is built here, each time CreateScreen runs, and is inset 5 pixels
			' left and right.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = GetMainPanel(),
						.Padding = New Padding(5, 0, 5, 0)
					}
				}
			})

			Return New LayoutPanel(viewSections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
		End Function

		''' <summary>
		''' Lays out the inner panel in two sections. The first is 49 pixels tall: 10 padding + 29
		''' row + 10 padding. The second is 55 pixels tall: 5 separator row + 40 button row + 10
		''' bottom padding.
		''' </summary>
		Private Function GetMainPanel() As Panel
			Dim viewSections As New List(Of ViewSection) From {
					New ViewSection With {
						.HeightSizeType = Windows.Forms.SizeType.Absolute,
						.Height = 49
					}
				}
			' The column is a fixed 300 pixels wide, so with 10-pixel padding on each side the row
			' has 280 pixels for the label and text box.
			viewSections(0).AddViewColumn(New ViewColumn With {
				.WidthSizeType = Windows.Forms.SizeType.Absolute,
				.Width = 300,
				.Padding = New Padding(10, 10, 10, 10)
			})
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 29
			})
			' The label takes a fixed 150 of those 280 pixels, and the text box beside it is set
			' to 100 percent.
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.ExportProgressTextBox_Label,
				.WidthSizeType = Windows.Forms.SizeType.Absolute,
				.Width = 150,
				.Padding = New Padding(0, 0, 0, 6)
			})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.ExportProgressTextBox,
				.WidthSizeType = Windows.Forms.SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})
			viewSections.Add(New ViewSection With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 55
			})
			viewSections(1).AddViewColumn(New ViewColumn With {
				.Padding = New Padding(5, 0, 5, 10)
			})
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 5
			})
			viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = New Separator()
			})
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = Windows.Forms.SizeType.Absolute,
				.Height = 40
			})
			' This leading cell holds no control and sets no width; the cancel and save buttons
			' follow it in the row.
			viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
			' Cancel has 10 pixels of right padding and Save has none, which leaves a gap between
			' the two 100-pixel buttons.
			viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.MainCancelButton,
				.WidthSizeType = Windows.Forms.SizeType.Absolute,
				.Width = 100,
				.Padding = New Padding(0, 10, 10, 0)
			})
			viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
				.Control = _cfg.Fields.MainSaveButton,
				.WidthSizeType = Windows.Forms.SizeType.Absolute,
				.Width = 100,
				.Padding = New Padding(0, 10, 0, 0)
			})

			Return New Panel(viewSections, Nothing, Nothing)
		End Function

	#End Region

	End Class

End Namespace
