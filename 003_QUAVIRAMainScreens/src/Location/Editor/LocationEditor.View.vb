' Builds the location editor screen as a nested layout of sections, columns, rows and cells, and
' returns it as one layout panel. The configuration passed to the constructor supplies every
' label, input and button. The view only places those controls and creates nothing itself except
' one separator. CreateScreen builds a coloured header with a title and a subtitle, then calls
' GetMainPanel for the body. The body stacks nine label-and-field rows above a footer of delete,
' cancel and save buttons. Rows and cells are reached by position straight after being added, so
' the order of the Add calls sets both the indexes and the on-screen order.
Namespace Location.Editor

	Public Class View

#Region " Contructors "

		''' <summary>
		''' Both methods read their controls only through _cfg.Fields, so the view must be built
		''' with a configuration whose Fields are already populated.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Stores the configuration without checking it. A Nothing config is accepted here and only
		''' fails later, when CreateScreen dereferences _cfg.Fields.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region " Methods "

		''' <summary>
		''' Section 0 is a fixed 88-high header with the title and subtitle stacked in two 32-high
		''' rows. Section 1 holds the body from GetMainPanel. The header column, the content column
		''' and the returned panel carry the view Id constants, which tag them for lookup by Id.
		''' </summary>
		Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

			' This list is handed whole to the LayoutPanel constructor at the end. The indexes 0
			' and 1 used below depend on the order of the Add calls.
			Dim _sections = New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

			' ------------------------------------------------------------------
			' Añadimos la primera sección
			' ------------------------------------------------------------------
			_sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 88
				  })

			' ------------------------------------------------------------------
			' Añadimos el panel de cabecera
			' ------------------------------------------------------------------
			_sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn with {
				  .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
				  .BackColor = MAINFORMSV.ApplicationColor,
				  .ForeColor = MAINFORMSV.ForeColor,
				  .Padding = New Padding(10, 10, 10, 10)
				  })

			' ------------------------------------------------------------------
			' Añadimos el título del documento
			' ------------------------------------------------------------------
			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow with {
			    .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
			    .Height = 32
			})

			' ViewRows(0) is the row added just above. Its single cell is 100 percent wide, so the
			' title spans the header column inside the column's 10-pixel padding on every side.
			_sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {
				  .Control = _cfg.Fields.HeaderPanelTitleLabel,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100
				  })

			' ------------------------------------------------------------------
			' Añadimos el subtítulo
			' ------------------------------------------------------------------
			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow with {
			    .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
			    .Height = 32
			})

			' The index is 1 because the subtitle row is the second AddViewRow call on this
			' column. Swapping the two AddViewRow blocks would swap which label sits on top.
			_sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {
				  .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100
				  })

			' ------------------------------------------------------------------
			' Añadimos la segunda sección
			' ------------------------------------------------------------------
			_sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection())
			' Unlike the header, this section and column set no colours or sizes, so they keep the
			' defaults of the layout types. The column's only row holds one cell with the body
			' panel and 5 pixels of left and right padding.
			_sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
				 .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
				 })

			' ------------------------------------------------------------------
			' Panel principal
			' ------------------------------------------------------------------
			_sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {
				 .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
						New CloudStreet.WinForms.Layout.Views.ViewCell With {
							.Control = GetMainPanel(),
							.Padding = New Padding(5, 0, 5, 0)
					   }
					}
				})

			' ------------------------------------------------------------------
			' Devolvemos el panel.
			' ------------------------------------------------------------------
			Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(_sections) With {
					   .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
					   }

		End Function

		''' <summary>
		''' Builds the body as a plain Panel with two fixed-height sections: a 600-wide form column
		''' and a button footer. Each form row pairs a 180-wide label cell with a 100 percent field
		''' cell. Every cell has 6 pixels of bottom padding, which keeps consecutive rows apart.
		''' </summary>
		Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

			' This list is separate from the one in CreateScreen. Section 0 is the form and
			' section 1 is the footer.
			Dim _sections = New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

			' ------------------------------------------------------------------
			' Sección para la zona superior.
			' ------------------------------------------------------------------
			_sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 397
			  })

			' The 397 height of this section matches the column's content. Seven rows of 29 make
			' 203, the two 87-high rows make 174, and the top and bottom padding add 20: 203 + 174
			' + 20 = 397. Adding or resizing a row means updating that height as well. The 600
			' width less 20 of padding and the 180 label leaves 400 for the field cell.
			_sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 600,
				  .Padding = New Padding(10, 10, 10, 10)
			  }
			  )

			' Each AddViewRow is followed by cells added through ViewRows(n), where n equals the
			' number of rows already added. Inserting a row in the middle means renumbering every
			' later index.
			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 29
			  })
			' The label takes a fixed 180 pixels, so the fields in every row start at the same
			' horizontal position.
			_sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.LocationTypeIDComboBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			' This is the only Percent cell in the row, so it is the one sized against the row's
			' width while the label keeps its absolute width.
			_sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.LocationTypeIDComboBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 29
			  })
			_sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.SupplierIDSelector_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			' This row has three cells instead of two. The percent-width selector sits between the
			' fixed 180 label and a fixed 37-wide button.
			_sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.SupplierIDSelector,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			' The 6 pixels of left padding separate the button from the selector. The bottom
			' padding matches the other cells so the row lines up with its neighbours.
			_sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.SupplierIDSelector_Button,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 37,
				  .Padding = New Padding(6, 0, 0, 6)
			  })

			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 29
			  })
			_sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.LocationNameTextBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			_sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.LocationNameTextBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 29
			  })
			_sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.DefaultStockLocationIDComboBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			_sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.DefaultStockLocationIDComboBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 29
			  })
			_sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.DepartmentCodeTextBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			_sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.DepartmentCodeTextBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 29
			  })
			_sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.RemoteServerIDComboBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			_sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.RemoteServerIDComboBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			' The address row is 87 high, three times the 29 of the single-field rows. This row
			' and the contact row are the two tall rows counted in the 397 section height.
			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 87
			  })
			_sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.AddressTextTextBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			_sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.AddressTextTextBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 87
			  })
			_sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.ContactTextTextBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			_sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.ContactTextTextBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			' This is index 8, the ninth and last form row. After it the form column holds exactly
			' nine rows.
			_sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 29
			  })
			_sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.IsActiveCheckBox_Label,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 180,
				  .Padding = New Padding(0, 0, 0, 6)
			  })
			_sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.IsActiveCheckBox,
				  .WidthSizeType = System.Windows.Forms.SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
			  })

			' The footer height of 55 is the 5-high separator row plus the 40-high button row plus
			' the column's 10 pixels of bottom padding.
			_sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 55
			  })
			' No width is set on this column, so it uses the default width of the column type. It
			' has 5 pixels of left and right padding.
			_sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
				  .Padding = New Padding(5, 0, 5, 10)
			  })
			_sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 5
			  })
			' This separator is the only control the view creates itself, and a new one is made on
			' every call. It has no size settings, so it fills the 5-high row by the cell
			' defaults.
			_sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = New CloudStreet.WinForms.Controls.Separators.Separator()
			  })

			_sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				  .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Height = 40
			  })
			' This empty cell has no control and no size set. It comes first in the row, ahead of
			' the three fixed 100-wide buttons, so the buttons follow it in delete, cancel, save
			' order.
			_sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
			' Each button is 100 wide with 10 pixels of top padding. Delete and cancel also carry
			' 10 pixels of right padding to space the buttons apart.
			_sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.MainDeleteButton,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 100,
				  .Padding = New Padding(0, 10, 10, 0)
			  })
			_sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.MainCancelButton,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 100,
				  .Padding = New Padding(0, 10, 10, 0)
			  })
			' Save is the last cell and has no right padding, so it ends at the column's own
			' 5-pixel right padding.
			_sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
				  .Control = _cfg.Fields.MainSaveButton,
				  .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
				  .Width = 100,
				  .Padding = New Padding(0, 10, 0, 0)
			  })

			' Returns a plain Panel with no Id, not a LayoutPanel. CreateScreen embeds it as the
			' control of a cell in its own layout.
			Return New CloudStreet.WinForms.Layout.Panels.Panel(_sections)

		End Function

#End Region

	End Class

End Namespace
