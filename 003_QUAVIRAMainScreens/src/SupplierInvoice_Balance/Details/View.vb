Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views


Namespace SupplierInvoice_Balance.Details
    Public Class View

        Private ReadOnly _cfg As Configuration

#Region " Constructor "

        Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region

        ''' <summary>
        ''' Selects the tab registered as "Main" in CreateScreen; the two string keys must match.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

        ''' <summary>
        ''' Builds the whole screen from two sections. The first is a header fixed at 118 pixels.
        ''' The second is a body section with no size set, holding the tab dock. The header column
        ''' has three rows of 32, 32 and 29 pixels.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim lstViewSections As New List(Of ViewSection)

            ' Later lines reach this section as lstViewSections(0), so the order of the Add calls
            ' fixes every index below.
            lstViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

            ' The header column takes its colours from MAINFORMSV and has 10 pixels of padding on
            ' each side.
            lstViewSections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title cell is sized in percent beside the user-info cell, which is fixed at 300
            ' pixels, so the user-info label keeps its width when the window narrows.
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            lstViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The third header row gets one empty cell, so it only reserves 29 pixels of blank
            ' space under the subtitle.
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            lstViewSections.Add(New ViewSection)
            ' The CONTENT_PANEL Id lets this column be looked up by id, as the list screen's
            ' Configuration does with FindPanelById.
            lstViewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel is called here, because Visual Basic allows a call without parentheses.
            ' It builds the tab's panel and registers it as "Main" before the TabDock is placed in
            ' the cell on the next line.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            lstViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The root panel carries the SCREEN_PANEL Id, under which the Configuration finds its
            ' sub-panels through ScreenWindow.ScreenPanel.
            Return New LayoutPanel(lstViewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the "Main" tab from three stacked sections: a form fixed at 223 pixels, a
        ''' flexible section with two grids, and a button bar fixed at 35 pixels. The form height
        ''' fits its contents: 7 input rows of 29 pixels make 203, and 10 pixels of column padding
        ''' above and below add 20, giving 223.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            Dim lstMainViewSections As New List(Of ViewSection)

            lstMainViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 223})
            ' The form column is fixed at 600 pixels. The second column has no settings and takes
            ' the rest of the section's width.
            lstMainViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            lstMainViewSections(0).AddViewColumn(New ViewColumn)
            With _cfg.Fields
                ' The supplier name passes 0 as its width, so AddInputRow sizes it in percent. It
                ' fills the 600 − 20 padding − 180 label = 400 pixels left in the row.
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .SupplierNameTextBox_Label, .SupplierNameTextBox, 0, 29)
                ' This row and the five below pass 150. AddInputRow then gives the input a fixed
                ' cell and adds an empty trailing cell, because no button is passed.
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .CurrencyCodeTextBox_Label, .CurrencyCodeTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .SupplierBalanceTextBox_Label, .SupplierBalanceTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .PurchaseOrderTotalTextBox_Label, .PurchaseOrderTotalTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .SupplierInvoiceTotalTextBox_Label, .SupplierInvoiceTotalTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .UnallocatedOrderAmtTextBox_Label, .UnallocatedOrderAmtTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .UnallocatedInvoiceAmtTextBox_Label, .UnallocatedInvoiceAmtTextBox, 150, 29)
            End With

            ' The grid section is 100 percent high, so it takes the height left between the
            ' 223-pixel form and the 35-pixel button bar.
            lstMainViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' Each grid column gets a 29-pixel caption row above a 100-percent grid row. This
            ' column and the one added at the next AddViewColumn carry the same 100-percent width.
            lstMainViewSections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            lstMainViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            lstMainViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PurchaseOrder_UnallocatedGrid_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            lstMainViewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PurchaseOrder_UnallocatedGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' This second column mirrors the first, with the invoice grid instead of the order
            ' grid.
            lstMainViewSections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            lstMainViewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            lstMainViewSections(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierInvoice_UnallocatedGrid_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            lstMainViewSections(1).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SupplierInvoice_UnallocatedGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' In the button bar, the leading empty cell takes the spare width, which pushes Cancel
            ' and Save, each 100 pixels wide, to the right-hand side.
            lstMainViewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            lstMainViewSections(2).AddViewColumn(New ViewColumn())
            lstMainViewSections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            lstMainViewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            lstMainViewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            lstMainViewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The tab content goes into a scrolling panel.
            Dim pnl As New Panel(lstMainViewSections)
            ' With AutoScroll on, the panel shows scrollbars instead of shrinking the layout once
            ' its visible area falls below 935 by 400 pixels.
            pnl.AutoScrollMinSize = New System.Drawing.Size(935, 400)
            pnl.AutoScroll = True

            Return pnl
        End Function

        ' One row: the label in a fixed 180-pixel cell, then the input (fixed width when given, else
        ' the rest of the column), then the input's selector button when it has one.
        Private Sub AddInputRow(column As ViewColumn, label As Control, input As Control, inputWidth As Integer, height As Integer, Optional button As Control = Nothing)
            ' Each row has a fixed height. Every cell in it has 6 pixels of bottom padding, so the
            ' inputs line up with their labels.
            Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = height}
            row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            ' An inputWidth of 0 or less selects the percent branch. For example, the call with 0
            ' gives a stretching input, while a call with 150 gives a fixed 150-pixel cell.
            If inputWidth > 0 Then
                row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Absolute, .Width = inputWidth, .Padding = New Padding(0, 0, 0, 6)})
            Else
                row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            End If
            ' A button gets a 37-pixel cell with 6 pixels of left padding. Without a button, a
            ' fixed-width input is followed by an empty cell that takes the row's remaining width.
            ' A percent-width input gets no extra cell.
            If button IsNot Nothing Then
                row.ViewCells.Add(New ViewCell With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            ElseIf inputWidth > 0 Then
                row.ViewCells.Add(New ViewCell)
            End If
            column.AddViewRow(row)
        End Sub

    End Class

End Namespace
