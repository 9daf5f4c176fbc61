Imports Telerik.WinControls.UI
Imports QUAVIRA.Main.SalesOrdersDS
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Helper
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet

Namespace SalesOrder.List
Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub


    Public Function CreateScreen() As LayoutPanel
        Dim s As New List(Of ViewSection) From
           {
              New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
           }

        '----------------
        ' HEADER SECTION
        '----------------
        s(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding With {.All = 10}})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})


        'COMMAND Buttons
        If True Then

            'Add
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding With {.Right = 10}})

            'Add Generate
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddSalesOrder_GenerateButton, .WidthSizeType = SizeType.Absolute, .Width = 186, .Padding = New Padding With {.Right = 10}})

            'ExportReportButton
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding With {.Right = 10}})

            'Empty for remaining width
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        End If

        '----------------
        ' CONTENT SECTION
        '----------------
        'Content Section
        s.Add(New ViewSection())

        'Expanded
        s(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding With {.Left = 5, .Bottom = 10}})

        s(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding With {.Right = 2}, .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells =
                                                               New List(Of ViewCell)(New ViewCell() {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}})})
        'Filter
        s(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                     New ViewCell With {
                                                         .Control = GetFilterPanel}})})
        'Filter Panel Validation Label
        s(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells =
                                                               New List(Of ViewCell)(New ViewCell() {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}})})


        'Filter Panel Clear/Filter Button
        s(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding With {.Left = 5, .Right = 10}, .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells =
                                                               New List(Of ViewCell)(New ViewCell() {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                          New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}})})

        'Collapsed
        s(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding With {.Left = 5, .Bottom = 10, .Right = 2}, .WidthSizeType = SizeType.Absolute, .Width = 0})

        s(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell)(New ViewCell() {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                           New ViewCell()})})
        s(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells =
                                                               New List(Of ViewCell)(New ViewCell() {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}})})

        'Content
        s(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        s(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell)(New ViewCell() {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}})})

        Return New LayoutPanel(s) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function


    Private Function GetGridPanel() As Panel
        Dim s As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

        s(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding With {.All = 10}})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding With {.Bottom = 6}})

        Return New Panel(s, Nothing, New Padding) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}

    End Function


    Private Function GetFilterPanel() As Panel
        Dim s As New List(Of ViewSection) From {New ViewSection() With {.Padding = New Padding With {.Top = 20}}}

        s(0).AddViewColumn(New ViewColumn With {.Padding = New Padding With {.Right = 5}})

        'OrderNo
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.SalesOrderNoFilterTextBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.SalesOrderNoFilterTextBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'WooCommerceNo
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.WooCommerceNoFilterTextBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                        New ViewCell With {.Control = _cfg.Fields.WooCommerceNoFilterTextBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'ClientPORef
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.ClientPORefFilterTextBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.ClientPORefFilterTextBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'FilterSaleLocationIDFilterComboBox
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.FilterSaleLocationIDFilterComboBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.FilterSaleLocationIDFilterComboBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'ClientID
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding With {.Right = 3}},
                                                         New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding With {.Bottom = 6}}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'OrderFromDateFilterDatePicker
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.OrderFromDateFilterDatePicker_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.OrderFromDateFilterDatePicker}})})


        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        'OrderToDateFilterDatePicker()
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.OrderToDateFilterDatePicker_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.OrderToDateFilterDatePicker}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'ClientTypeIDFilterComboBox
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox_Label}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'AccountManagerUIDFilterComboBox
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'SaleByUIDFilterComboBox
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.SaleByUIDFilterComboBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.SaleByUIDFilterComboBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'OrderStatusIDFilterComboBox
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'StockTypeIDFilterComboBox
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.StockTypeIDFilterComboBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.StockTypeIDFilterComboBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'PaymentMethodID
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.PaymentMethodIDFilterComboBox_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.PaymentMethodIDFilterComboBox}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        'DispatchFromDateFilterDatePicker()
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.DispatchFromDateFilterDatePicker_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.DispatchFromDateFilterDatePicker}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        'DispatchToDateFilterDatePicker()
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.DispatchToDateFilterDatePicker_Label}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                         New ViewCell With {.Control = _cfg.Fields.DispatchToDateFilterDatePicker}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' IsTilburyDispatch
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                            New ViewCell With {.Control = _cfg.Fields.IsTilburyDispatchFilterCheckBox_Label},
                                                             New ViewCell With {.Control = _cfg.Fields.IsTilburyDispatchFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        'IsUnpaid
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                            New ViewCell With {.Control = _cfg.Fields.IsUnpaidFilterCheckBox_Label},
                                                             New ViewCell With {.Control = _cfg.Fields.IsUnpaidFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}})})

        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        'IsNotFullyDispatchedFilterCheckBox
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)(New ViewCell() {
                                                                    New ViewCell With {.Control = _cfg.Fields.IsNotFullyDispatchedFilterCheckBox_Label},
                                                             New ViewCell With {.Control = _cfg.Fields.IsNotFullyDispatchedFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}})})
        s(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        s(0).ViewColumns(0).AddRow()

        Return New Panel(s, 1089, Nothing)
    End Function


End Class
End Namespace
