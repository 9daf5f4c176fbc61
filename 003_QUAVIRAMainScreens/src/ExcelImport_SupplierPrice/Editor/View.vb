' Builds the supplier-price import editor screen as a nested layout of sections, columns, rows and
' cells, placing controls taken from the configuration's Fields. CreateScreen makes an 88-high
' header with title and subtitle labels, and a content section whose single cell holds the panel
' from GetMainPanel. That panel stacks a progress row, with a label and a text box, above a footer
' holding a separator and the Cancel and Save buttons. Indexes such as v(1) and ViewRows(1) point
' to items by the order they were added, so the adds must stay in this sequence.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports QUAVIRA.Common

Namespace ExcelImport_SupplierPrice.Editor
	Public Class View

		''' <summary>
		''' Supplies every field control placed in the layout and is set once in the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Public Function CreateScreen() As LayoutPanel
			Dim v As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
			v(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			' Two 32-high rows are added in turn, so ViewRows(0) holds the title and ViewRows(1)
			' holds the subtitle.
			v(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			v(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			v(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			v(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			v.Add(New ViewSection)
			v(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
			' The main panel sits in one cell with 5 padding on the left and right, and Nothing in
			' a Padding argument becomes 0.
			v(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, Nothing, 5, Nothing)}}})
			Return New LayoutPanel(v, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
		End Function

		Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
			' The height is 49 because the 29-high row gets 10 top and 10 bottom padding from its
			' column.
			Dim v As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 49}}
			v(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})
			v(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

			' The label is fixed at 150 wide and the text box takes 100 percent. Padding arguments
			' run left, top, right, bottom, so each of these cells gets 6 below.
			v(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ImportProgressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(Nothing, Nothing, Nothing, 6)})
			v(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ImportProgressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(Nothing, Nothing, Nothing, 6)})

			' The height is 55 because the 5-high separator row and the 40-high button row add up
			' to 45, plus 10 bottom padding.
			v.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
			v(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, Nothing, 5, 10)})
			v(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			v(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})
			v(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' An empty leading cell comes before the buttons, which then appear in the order they
			' are added: Cancel, then Save.
			v(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
			v(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(Nothing, 10, 10, Nothing)})
			v(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(Nothing, 10, Nothing, Nothing)})
			Return New CloudStreet.WinForms.Layout.Panels.Panel(v)
		End Function

	End Class
End Namespace
