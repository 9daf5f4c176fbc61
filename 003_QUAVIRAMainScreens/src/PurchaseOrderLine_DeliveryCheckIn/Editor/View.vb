Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace PurchaseOrderLine_DeliveryCheckIn.Editor
    ''' <summary>
    ''' Lays out the screen from the controls that Fields creates.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Holds the screen configuration. Every control placed below is read from its Fields, so
        ''' Fields must already hold those controls when CreateScreen runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration. No layout is built until CreateScreen is called.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds two stacked sections: a fixed-height coloured header with the title and subtitle,
        ''' and a content section that holds the panel from GetMainPanel. Each call creates new
        ''' layout objects but places the same control instances taken from Fields.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header section is fixed at 88 high. Its two 32-high rows plus the column's 10
            ' top and 10 bottom padding take 84 of that.
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
            ' Padding takes left, top, right, bottom. The header colours are read from MAINFORMSV
            ' at the moment the screen is built.
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' The title and the subtitle each get a row with a single cell at 100 percent width.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            ' Unlike the header, this section is added with no height settings, so its size is
            ' left to the layout's defaults.
            sections.Add(New ViewSection)
            ' HEADER_PANEL, CONTENT_PANEL and SCREEN_PANEL tag the three levels of the screen with
            ' shared constants from the CloudStreet library.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel runs here, while the section list is still being built, so the form
            ' body exists before the LayoutPanel wraps the sections. Its left and right padding of
            ' 5 inset it from the screen edges.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the form body as two stacked sections: a fixed block of label and field rows
        ''' beside an empty column, then a button bar below.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' 368 is twelve 29-high rows (348) plus the column's 10 top and 10 bottom padding.
            ' Adding or removing a field row means changing this height by 29, or rows will be
            ' clipped or leave a gap.
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 368}}
            ' The column is fixed at 560 wide, which leaves 540 inside its 10 padding on each
            ' side; each label takes 170 of that.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 560, .Padding = New Padding(10, 10, 10, 10)})
            ' Every field row follows one pattern: a 170-wide label cell and an input cell sized
            ' at 100 percent. Both cells have 6 bottom padding, so the controls get 23 of the
            ' row's 29.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.DeliveryQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryRotationNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.DeliveryRotationNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.ItemQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.OutstandingQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.OutstandingQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ProductFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.ProductFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FaultyQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.FaultyQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NonDeliveryQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.NonDeliveryQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.RejectQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.RejectQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' The stock location is the only combo box. It uses the same label-and-input row shape
            ' as the text boxes above and is the twelfth row counted in the 368.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryStockLocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.DeliveryStockLocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' This second column has no width and no rows. It sits beside the fixed 560 column, so
            ' the field block keeps its width whatever space is left over.
            sections(0).AddViewColumn(New ViewColumn())
            ' 55 high is a 5-high separator row plus a 40-high button row plus the column's 10
            ' bottom padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            ' A new Separator is created on each call, unlike the controls that come from Fields.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = New Separator}}})
            ' The first cell has no control and no width, so it acts as a spacer ahead of the two
            ' 100-wide buttons. Cancel's 10 right padding sets the gap before Save, and the 10 top
            ' padding leaves each button 30 of the row's 40.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
            ' Returned as a plain Panel, which CreateScreen places into a cell of its content
            ' section.
            Return New Panel(sections)
        End Function

    End Class

End Namespace
