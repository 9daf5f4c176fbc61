' Builds the supplier-price editor screen as a tree of sections, columns, rows and cells, placing
' the controls held in the configuration's Fields into fixed slots. CreateScreen makes a header
' section with title and subtitle rows, then a content section whose only cell holds the panel
' built by GetMainPanel. That panel stacks an input section of six label-and-control rows above a
' section with a separator line and the Delete, Cancel and Save buttons. Rows and cells are
' reached by index right after they are added, so each ViewRows(n) or ViewColumns(0) index depends
' on the order of the Add calls before it.
Imports QUAVIRA.Common
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace SupplierPrice.Editor

    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen; the view only positions these controls and
        ''' never creates them, apart from the separator line.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel; GetMainPanel runs while the content row is
        ''' being built, so the Fields controls must exist by the time this is called.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections = New List(Of ViewSection)

            'Header
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            ' The header column's 10-pixel padding on all sides surrounds the two 32-high text
            ' rows stacked below.
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Title row; it is ViewRows(0) because it is the first row added to this column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' This row replaces its cell list outright instead of adding to it, and it sets no
            ' height, unlike the fixed-height header rows.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell)({New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}})})

            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the editable part of the screen: a 500-wide input column over a 55-high button
        ''' strip.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections = New List(Of ViewSection)

            'InfoPanel
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 194})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            'Supplier ID
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each input row follows the same pattern: a 110-wide label, then the input at 100
            ' percent; the 6-pixel bottom padding leaves a gap between the 29-high rows.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'StockTypeID
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'SupplierQuoteID
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierQuoteIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierQuoteIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'ProductVolume
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductVolumeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductVolumeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'BatchSize
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BatchSizeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BatchSizeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'BatchPrice
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BatchPriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            ' The currency code gets a fixed 30-wide cell between the price label and the price
            ' box, so this row has three cells while every other input row has two.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyCodeTextBox, .WidthSizeType = SizeType.Absolute, .Width = 30, .Padding = New Padding(0, 0, 0, 6)}) 'Size to fit
            ' Added after the currency cell, so the price box sits to the right of the currency
            ' code.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BatchPriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            '************* SEPARATOR ************
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            'Padding
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' Only control in the view created here rather than taken from the configuration's
            ' Fields.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})

            'Main Buttons
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell holds no control and sets no width, so the buttons are not the row's first
            ' cell; it is ViewCells(0) of this row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' Delete and Cancel carry 10 right padding and Save carries none, so the gaps fall
            ' between buttons, not after the last one; the 10 top padding lowers each button
            ' inside the 40-high row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New Panel(sections)
        End Function
    End Class
End Namespace
