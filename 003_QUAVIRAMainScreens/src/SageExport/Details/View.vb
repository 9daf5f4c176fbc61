Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace SageExport.Details
    ''' <summary>
    ''' Lays out the screen from the controls that Fields creates.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor and never replaced; every method below takes its controls
        ''' and the tab dock from _cfg.Fields rather than creating them, so the layout only
        ''' positions controls that already exist.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; nothing is laid out until CreateScreen runs.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            ' Adds no tabs itself: this class adds the seven tabs to the dock only inside
            ' CreateScreen, and here Tabs is just asked to select its default one.
            _cfg.Fields.Tabs.SelectDefaultTab()
        End Sub

        ''' <summary>
        ''' Returns the whole screen as a LayoutPanel of two stacked sections, a fixed header and
        ''' the content area that holds the tab dock.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header section is fixed at 118 pixels. Its three fixed rows take 32 + 32 + 29 =
            ' 93, and the column's 10 pixel top and bottom padding adds 20, so 113 of the 118 are
            ' used.
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}}
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' First header row: the user info label is fixed at 300 pixels wide, while the title
            ' label is given a 100 percent width alongside it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}, New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            ' The three sync and export buttons are 160 pixels each with 10 pixels of right
            ' padding, so together they span 510 pixels; the last cell has no control and no size
            ' set.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.QuickSyncButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.FullSyncButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.ExportToSageButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell()}})

            ' The content section is added with no height type or height, unlike the header, and
            ' is reached below as sections(1), so it must stay second in the list.
            sections.Add(New ViewSection)
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' Every call builds a new panel for each tab and adds them in this order under these
            ' keys, before the dock itself is placed in the content row.
            _cfg.Fields.Tabs.AddTabToTabDock("Sage_ExportCustomer", GetSage_ExportCustomerPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Sage_ExportSupplier", GetSage_ExportSupplierPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Sage_ExportSalesInvoice", GetSage_ExportSalesInvoicePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Sage_ExportClientReceipt", GetSage_ExportClientReceiptPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Sage_ExportSupplierInvoice", GetSage_ExportSupplierInvoicePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Sage_ExportJournal", GetSage_ExportJournalPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("EventLog", GetEventLogPanel())
            ' The content column holds a single row whose single cell is the whole tab dock, with
            ' no size type set on the row or the cell.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The returned panel wraps both sections; its Id, like the header and content column
            ' Ids, comes from CloudStreet.WinForms.Constants.View.
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the customer export tab. All seven tab builders below share this shape and differ
        ''' only in the grid they place: one section 100 percent high, one column 100 percent wide
        ''' with 10 pixel padding, and one row with a single grid cell.
        ''' </summary>
        Private Function GetSage_ExportCustomerPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' The cell's 6 pixel bottom padding sits inside the column's 10 pixel padding, leaving
            ' 16 pixels below the grid and 10 on each other side.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Sage_ExportCustomerGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' AutoScroll lets the tab scroll when the grid does not fit in the space the tab dock
            ' gives it.
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        Private Function GetSage_ExportSupplierPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Sage_ExportSupplierGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        Private Function GetSage_ExportSalesInvoicePanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Sage_ExportSalesInvoiceGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        Private Function GetSage_ExportClientReceiptPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Sage_ExportClientReceiptGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        Private Function GetSage_ExportSupplierInvoicePanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Sage_ExportSupplierInvoiceGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        Private Function GetSage_ExportJournalPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Sage_ExportJournalGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        Private Function GetEventLogPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' Same layout as the export tabs, but the grid placed is EventLog_SageGrid, shown
            ' under the EventLog key that CreateScreen adds last.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.EventLog_SageGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

    End Class

End Namespace
