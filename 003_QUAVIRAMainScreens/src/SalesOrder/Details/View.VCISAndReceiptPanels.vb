' Builds two scrollable layout panels for the sales order details view by nesting ViewSection,
' ViewColumn, ViewRow and ViewCell objects around controls read from _cfg.Fields. Each method
' stacks an absolute-height top section of labelled fields or buttons over a percent-height
' section that holds a single grid. Neither method keeps state between calls; each call builds and
' returns a new Panel. Sections, columns and rows are reached by list position, so each Add has to
' run before the index that reads it.
Imports System.Linq.Expressions
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.Composition

Namespace SalesOrder.Details
Partial Public Class View

    ''' <summary>
    ''' Lays out seven label and text box pairs in a 600 px left column, an empty filler column to
    ''' their right, and the VCIS grid across the full width below.
    ''' </summary>
    Private Function GetSalesOrderLine_VCISPanel() As Panel

        Dim vs As New List(Of ViewSection)
        ' The seven fixed rows placed in this section add up to 261 px (six of 29 plus one of 87);
        ' the other 10 px of the 271 matches one side of the column's 10 px padding.
        vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 271})
        ' Percent sizing at 100 lets this section take whatever height the 271 px section above
        ' leaves, so the grid grows with the panel.
        vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

        ' Every label cell in this column is a fixed 150 px, and each text box cell at Percent 100
        ' takes what is left of the 600 px width.
        vs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        ' Rows are addressed by position after they are added, so inserting a new field row means
        ' renumbering every later ViewRows index in this column.
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CustomerPurchaseRefTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CustomerPurchaseRefTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryMethodTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryMethodTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        ' This row is 87 px, three times the 29 px used by the other field rows, giving the
        ' delivery address box extra height.
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 87})
        vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryAddressTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryAddressTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryPointNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryPointNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryContactNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryContactNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryContactPhoneTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryContactPhoneTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryInstructionsTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryInstructionsTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        ' This column has a single cell with no Control; at Percent 100 it fills the width to the
        ' right of the fixed 600 px column.
        vs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        vs(1).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        ' The grid is the only control in the lower section, so it gets the full width and all of
        ' the remaining height.
        vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_VCISGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        ' The 447 px minimum scroll height is the 271 px top section plus 176 px kept for the
        ' grid; the 1150 px minimum width is shared with the receipt panel.
        Return New Panel(vs) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks the add receipt and add payment buttons in a 200 px left column, puts an empty filler
    ''' column beside them, and places the reconciliation grid below.
    ''' </summary>
    Private Function GetClientReceiptReconciliationPanel() As Panel

        Dim vs As New List(Of ViewSection)
        ' Two 29 px button rows make 58 px; the extra 10 px matches one side of the column's
        ' padding, as in the VCIS panel.
        vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 68})
        vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

        vs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' At 160 px the button cell fits inside the 200 px column less its 10 px padding on each
        ' side, which leaves 180 px.
        vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientReceiptReconciliation_AddClientReceiptButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
        vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientReceiptReconciliation_AddClientPaymentButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        vs(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' This empty 29 px cell only takes up the width to the right of the buttons.
        vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        vs(1).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        ' The grid's cell uses the same 6 px bottom padding as every other control cell in this
        ' file.
        vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientReceiptReconciliationGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        ' The 258 px minimum scroll height is the 68 px top section plus 190 px kept for the grid.
        Return New Panel(vs) With {.AutoScrollMinSize = New Size(1150, 258), .AutoScroll = True}

    End Function

End Class
End Namespace
