Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace PurchaseOrder.Details
    ''' <summary>
    ''' Lays out the screen from the controls that Fields creates.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor and never replaced. Every panel builder reads its controls
        ''' through _cfg.Fields at the moment it runs, so whatever Fields holds then is what gets
        ''' placed. Controls created or swapped in after a panel is built do not appear in it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration and builds nothing, so Fields may still be filling when
        ''' the View is constructed. It only has to be complete before CreateScreen is called.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Tabs gets its panels only inside CreateScreen, so call this after CreateScreen has
        ''' docked them. Selecting earlier works on a strip that has no panels docked.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectDefaultTab()
        End Sub

        ''' <summary>
        ''' Builds the whole screen from two stacked sections: a fixed header holding the title,
        ''' subtitle, user info and the order action buttons, and a content section holding the tab
        ''' dock. As a side effect, each tab panel is built and docked into Fields.Tabs along the
        ''' way. The returned LayoutPanel carries the screen panel Id.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header height of 118 has to hold its three rows plus padding. The rows are 32 +
            ' 32 + 29 = 93, and the top and bottom padding of 10 each bring that to 113. A taller
            ' row or an extra row must raise this figure, or the content will be clipped.
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}}
            ' The header column gets the header panel Id, and its colours come from MAINFORMSV.
            ' The rows added below index ViewColumns(0), which exists only because of this call.
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' The title takes the 100 percent share of the row, and the user info label keeps a
            ' fixed 300 beside it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}, New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            ' There are five action buttons at 160 each, each with 10 of right padding. The
            ' trailing empty ViewCell has no size set, so it absorbs what is left of the row
            ' instead of a button stretching. Keep it last if more buttons are added.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AddPurchaseOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.CancelPurchaseOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.PendingPurchaseOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.EditPurchaseOrder_ProcessButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.EditPurchaseOrder_DeliveryCheckInButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell()}})

            ' This section has no height set, unlike the fixed header above it. The tab dock
            ' therefore lives here and is not held to the header's absolute height.
            sections.Add(New ViewSection)
            ' sections(1) is valid only because of the Add just above. Reordering these lines
            ' breaks the index.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' Each panel is built by its Get method before being docked under its string key. The
            ' docking order here is the order the tabs are added. "PurchaseOrderReport" is docked
            ' again by DisplayPurchaseOrderReportReportPanel under the same key, so the key
            ' strings must stay in step.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderLine", GetPurchaseOrderLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("DeliveryOrderLine", GetDeliveryOrderLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderLine_Delivery", GetPurchaseOrderLine_DeliveryPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderCreditLine", GetPurchaseOrderCreditLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SupplierInvoiceReconciliation", GetSupplierInvoiceReconciliationPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderReport", GetPurchaseOrderReportPanel())
            ' The whole tab dock goes into a single cell with no size settings. All tab content is
            ' therefore laid out by the panels docked above, not by this row.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The sections list is handed to the LayoutPanel after every tab has been docked. Tab
            ' panels built after this call are not part of CreateScreen's work.
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the editable header form as two fixed 480-wide columns of label/control pairs,
        ''' followed by a spare empty column. A separate 50-high strip underneath holds the main
        ''' cancel and save buttons. The result scrolls when the space is too small.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' 426 is exactly the height of the left column. It has 14 rows of 29, which is 406,
            ' plus top and bottom padding of 10 each, giving 426. A 15th left row would need 455,
            ' so the height must rise with it. The right column's 13 rows come to 377 + 20 = 397
            ' and fit.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 426})
            ' Inside the 480 width, 20 goes to padding and 170 to each label. The control's 100
            ' percent share gets what remains of that row.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 480, .Padding = New Padding(10, 10, 10, 10)})
            ' Every form row uses the same pattern: a label cell fixed at 170 and a control cell
            ' at 100 percent, each with 6 of bottom padding. To add a field, copy a row and keep
            ' the _Label / control pair together.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AdminNoteTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.AdminNoteTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ConfirmedDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.ConfirmedDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CreditExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.CreditExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CurrencyCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.CurrencyCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.DeliveryExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.DeliveryLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DutyOnlyPurchaseOrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.DutyOnlyPurchaseOrderNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ExchangeRateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.ExchangeRateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.GoodsExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.GoodsExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.LastDeliveryDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.LastDeliveryDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.OrderDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.OrderDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.OrderStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.OrderStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseByUserInitialsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseByUserInitialsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderNoTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' The second column is added only after every left-hand row, because the rows below
            ' address ViewColumns(1). Moving this call after them makes that index invalid.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 480, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.RedsExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.RedsExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.RelatedBondedPickListRefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.RelatedBondedPickListRefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.RelatedSalesOrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.RelatedSalesOrderNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' This row places the scheduled delivery date picker in the same 170 / 100 percent
            ' cell pattern used for the masked text boxes.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ScheduledDeliveryDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.ScheduledDeliveryDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.StockTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.StockTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierNoteTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.SupplierNoteTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TotalCaseEquivalentsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.TotalCaseEquivalentsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TotalCasesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.TotalCasesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TotalExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.TotalExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TotalIncCreditExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.TotalIncCreditExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TotalVolumeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.TotalVolumeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TotalWeightTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.TotalWeightTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' A third column with no size settings follows the two fixed 480 columns. It gives any
            ' extra width somewhere to go, so the form columns keep their width.
            sections(0).AddViewColumn(New ViewColumn())
            ' The button strip is 50 high, which is the row height of 40 plus 10 of bottom padding
            ' from the column below.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 50})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 0, 10, 10)})
            ' The empty first cell comes before the fixed 100-wide buttons, so they follow
            ' whatever space it takes. Cancel has 10 of right padding to separate it from Save,
            ' while Save, being last, has none.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
            ' AutoScroll lets the fixed 426 + 50 form stay reachable when the tab is shorter than
            ' that.
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' The line grid fills a 100 percent section above a fixed 50-high button strip. Adding
        ''' extra rows or sections changes how that percentage share is split.
        ''' </summary>
        Private Function GetPurchaseOrderLinePanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 50})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 0, 10, 10)})
            ' Three 100-wide buttons follow the empty spacer cell: line save, line cancel and add
            ' line. Save comes before cancel here, the reverse of the main tab's order. Only the
            ' last button drops its right padding.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLineCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_AddPurchaseOrderLineButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' This panel has the same grid-plus-strip shape as the purchase order line panel, but its
        ''' strip holds only the add delivery order line button.
        ''' </summary>
        Private Function GetDeliveryOrderLinePanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DeliveryOrderLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 50})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 0, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.DeliveryOrderLine_AddDeliveryOrderLineButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' A 39-high filter strip sits above a grid section that takes 100 percent of the remaining
        ''' height. There is no button strip.
        ''' </summary>
        Private Function GetPurchaseOrderLine_DeliveryPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' 39 is the filter row's 29 plus the column's top padding of 10, with no bottom
            ' padding. A taller filter row would need this figure raised.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39})
            ' The filter column is fixed at 420, with 150 of it going to the label. A further
            ' empty column follows so that the filter does not stretch across the tab.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 420, .Padding = New Padding(10, 10, 10, 0)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).AddViewColumn(New ViewColumn())
            ' The section is held in a local variable so that its column and row can be added
            ' without relying on the sections(1) index.
            Dim gridSection As New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            sections.Add(gridSection)
            gridSection.AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' The delivery grid shares this tab with the status filter combo above. Fields also
            ' holds that combo, and its cache is checked by
            ' TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.IsValid.
            gridSection.ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderLine_DeliveryGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' This panel has the grid-plus-strip layout. Its single button adds purchase order credit
        ''' lines.
        ''' </summary>
        Private Function GetPurchaseOrderCreditLinePanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderCreditLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 50})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 0, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' The reconciliation grid fills the whole tab, with no button strip, so it offers no add,
        ''' save or cancel action of its own.
        ''' </summary>
        Private Function GetSupplierInvoiceReconciliationPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierInvoiceReconciliationGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' This builds only an empty column with no rows. It is docked under "PurchaseOrderReport"
        ''' so the tab exists before any report has been built.
        ''' DisplayPurchaseOrderReportReportPanel later docks a panel that holds the report.
        ''' </summary>
        Private Function GetPurchaseOrderReportPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn())
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' Puts the bound report in the PurchaseOrderReport tab, in place of the panel it had.
        ''' </summary>
        Public Sub DisplayPurchaseOrderReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("PurchaseOrderReport", GetPurchaseOrderReportReportPanel())
        End Sub

        ''' <summary>
        ''' This reads PurchaseOrderReport_TabReport when it runs, so that field must hold the
        ''' report before DisplayPurchaseOrderReportReportPanel is called. Whatever it holds at that
        ''' moment is what gets shown.
        ''' </summary>
        Private Function GetPurchaseOrderReportReportPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' No height or width size types are set on the section, column or row. The layout of
            ' the report cell is therefore left to the library's defaults.
            sections.Add(New ViewSection())
            sections(0).AddViewColumn(New ViewColumn)
            ' The cell sets Report instead of Control, because the field holds a report object
            ' rather than a control.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.PurchaseOrderReport_TabReport}}})
            ' Unlike the other tab panels, this one does not set AutoScroll.
            Return New Panel(sections)
        End Function

    End Class

End Namespace
