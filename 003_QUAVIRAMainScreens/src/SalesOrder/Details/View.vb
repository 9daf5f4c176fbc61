' Builds the sales order details screen from the Configuration passed to the constructor, whose
' Fields supply every control and the tab dock. CreateScreen lays out two sections: a fixed-height
' header with titles, user info and a row of action buttons, and a content section holding the tab
' dock. While it builds the layout, it registers the standard content tabs on the dock. Initialise
' selects the tab keyed "Main", which is registered only by CreateScreen. The Display methods each
' add one report panel as a further tab when called.
Imports CloudStreet.WinForms.Layout.Views

Namespace SalesOrder.Details

    Partial Public Class View

        ''' <summary>
        ''' Shared by every method here, because all controls, panels and the tab dock are reached
        ''' through its Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The config is stored without a null check, so a missing config only fails on the first
        ''' call that reads _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Relies on a tab registered under the key "Main", and CreateScreen is the only method
        ''' here that adds it.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Each report method asks its Get method for a panel and adds it under its own key.
        ''' Calling a method again adds under the same key again, so what happens then depends on
        ''' the tab dock.
        ''' </summary>
        Public Sub DisplaySalesOrder_DispatchReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrder_DispatchReport", GetSalesOrder_DispatchReportReportPanel())
        End Sub

        Public Sub DisplaySalesOrder_PickListReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrder_PickListReport", GetSalesOrder_PickListReportReportPanel())
        End Sub

        Public Sub DisplaySalesOrder_VCISOrderReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrder_VCISOrderReport", GetSalesOrder_VCISOrderReportReportPanel())
        End Sub

        Public Sub DisplaySalesOrder_TastingNotesGiftReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrder_TastingNotesGiftReport", GetSalesOrder_TastingNotesGiftReportReportPanel())
        End Sub

        Public Sub DisplaySalesOrder_TastingNotesReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrder_TastingNotesReport", GetSalesOrder_TastingNotesReportReportPanel())
        End Sub

        Public Sub DisplaySalesOrderReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderReport", GetSalesOrderReportReportPanel())
        End Sub

        Public Sub DisplaySalesOrder_BrokingReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrder_BrokingReport", GetSalesOrder_BrokingReportReportPanel())
        End Sub

        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            Dim screenSections As New List(Of ViewSection)

            Dim viewSection As ViewSection
            viewSection = New ViewSection

            viewSection.HeightSizeType = Windows.Forms.SizeType.Absolute
            ' The three header rows total 32 + 32 + 29 = 93 pixels. Adding the 10-pixel top and
            ' bottom padding gives 113, which fits within the 118-pixel section.
            viewSection.Height = 118

            screenSections.Add(viewSection)

            ' The header colours come from MAINFORMSV rather than being set per screen. The
            ' padding insets every header row by 10 pixels on all sides.
            screenSections(0).AddViewColumn(New ViewColumn() With {
                    .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                })

            ' The later code reaches rows by position (ViewRows(0), (1), (2)), so rows must be
            ' added in this order. Inserting a row earlier would shift each index.
            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 32
                })

            ' The title takes 100 percent of the width left after the fixed 300-pixel user info
            ' cell beside it.
            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = CType(_cfg.Fields.HeaderPanelTitleLabel, Control),
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100
                })

            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = CType(_cfg.Fields.HeaderPanelUserInfoLabel, Control),
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 300
                })

            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })

            screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                    .Control = CType(_cfg.Fields.HeaderPanelSubTitleLabel, Control),
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100
                })
            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            ' The button row has room for five buttons. The first four each take 160 pixels plus
            ' 10 pixels of right padding as a gap.
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                    .Control = CType(_cfg.Fields.AddSalesOrderButton, Control),
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                })

            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                    .Control = CType(_cfg.Fields.CancelSalesOrderButton, Control),
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                })

            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                    .Control = CType(_cfg.Fields.ConfirmSalesOrderButton, Control),
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                })

            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                    .Control = CType(_cfg.Fields.EditSalesOrder_ProcessButton, Control),
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                })

            ' This button is wider than the others at 179 pixels but uses the same 10-pixel gap.
            ' Together the five buttons reserve 4 × 160 + 179 = 819 pixels.
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = CType(_cfg.Fields.AddBondedPickListButton, Control),
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 179,
                .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
            })


            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' This section sets no height size type or height, unlike the fixed 118-pixel header.
            screenSections.Add(New ViewSection())

            screenSections(1).AddViewColumn(New ViewColumn() With {
                    .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                })

            ' Tabs are registered under string keys, and SelectTab("Main") in Initialise depends
            ' on the key used here. "Main" is added first among these.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("WooCommerceError", GetWooCommerceErrorPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine", GetSalesOrderLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderCreditLine", GetSalesOrderCreditLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("DeliveryDetails", GetDeliveryDetailsPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_VCIS", GetSalesOrderLine_VCISPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientReceiptReconciliation", GetClientReceiptReconciliationPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_Dispatch", GetSalesOrderLine_DispatchPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("History", GetHistoryPanel())

            ' The whole tab dock sits in one cell of one row. The tabs are added before the dock
            ' is placed in the layout.
            screenSections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .ViewCells =
                New List(Of ViewCell) From
                {
                    New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
                }
            })

            ' The returned panel is built from both sections and tagged with the screen-level id.
            ' The header and content columns carry their own ids.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(screenSections) With {
                    .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
                }

        End Function

    End Class

End Namespace
