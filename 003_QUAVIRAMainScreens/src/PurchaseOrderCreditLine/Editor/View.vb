Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace PurchaseOrderCreditLine.Editor
    ''' <summary>
    ''' Lays out the screen from the controls that Fields creates.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once by the constructor. Every control on the editor is read from its Fields when
        ''' CreateScreen and GetMainPanel run, not at construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only keeps the configuration; no control is read here.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds a header band and a content band whose only cell holds the editor panel from
        ''' GetMainPanel. The later rows reach their columns as sections(i).ViewColumns(0), so the
        ''' order of the Add and AddViewColumn calls matters: reordering them would point AddViewRow
        ''' at a different column or at one that does not exist yet.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' 88 holds the two 32-pixel title rows plus top and bottom padding of 10: 32 + 32 + 20
            ' = 84.
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
            ' This column carries the HEADER_PANEL Id and takes its back and fore colours from
            ' MAINFORMSV when the screen is built.
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            ' The content section has no height settings. sections(1) exists only after this Add.
            sections.Add(New ViewSection)
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel runs here on every CreateScreen call. Its panel gets 5 pixels of
            ' padding on the left and right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds one 560-wide column of ten label-and-field rows, followed by a bar holding the
        ''' separator and the three action buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' 310 = ten rows of 29 (290) plus the column's top and bottom padding of 10. Adding or
            ' removing a field row needs this height changed by 29 to keep the sum.
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 310}}
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 560, .Padding = New Padding(10, 10, 10, 10)})
            ' Every field row follows the same pattern: a label 170 wide, then the field at
            ' percent 100, and a bottom padding of 6 that leaves 23 of the 29 pixels for the
            ' controls.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CreditTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.CreditTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CurrencyCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.CurrencyCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.OrderDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.OrderDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' This is the only row with three cells. The selector sits between its 170-wide label
            ' and a 37-wide button, and the button's left padding of 6 separates it from the
            ' selector.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)}}})
            ' Item price, quantity and line price sit on consecutive rows. CustomMethods sets line
            ' price to item price × quantity rounded to 2 places (for example, 2.50 × 3 = 7.50).
            ' When line price is validated with a quantity other than zero, it sets item price
            ' back to line price / quantity rounded to 4 places.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CreditItemPriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.CreditItemPriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CreditItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.CreditItemQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CreditLinePriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.CreditLinePriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.OrderLineSummaryTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.OrderLineSummaryTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' Adds a second column with no rows after the fixed 560-wide field column.
            sections(0).AddViewColumn(New ViewColumn())
            ' 55 = the 5-pixel separator row + the 40-pixel button row + the column's bottom
            ' padding of 10.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = New Separator}}})
            ' The first cell is empty and has no size settings. The three 100-wide buttons follow
            ' it in the order Delete, Cancel, Save. Delete and Cancel each have a right padding of
            ' 10, and Save, as the last cell, has none.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
            Return New Panel(sections)
        End Function

    End Class

End Namespace
