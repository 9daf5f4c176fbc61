Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views


Namespace WooCommerceExport.Details
    ''' <summary>
    ''' Builds the export screen: a header 118 high with the title, user info, subtitle and two
    ''' buttons, above a content column that holds one tab with the event log grid. Unlike the
    ''' import screen, it has no filter columns.
    ''' </summary>
    Public Class View

        Private ReadOnly _cfg As Configuration

#Region " Constructor "

        Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region

        ''' <summary>
        ''' The tab name must match the key that CreateScreen passes to AddTabToTabDock.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("EventLog_WooCommerce")

        End Sub

        Public Function CreateScreen() As LayoutPanel

            Dim lstViewSections As New List(Of ViewSection)

            ' The header rows are 32, 32 and 29 high. In the button row, the two 160-wide cells
            ' each keep 10 of right padding, and a cell with no size given follows them.
            lstViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

            lstViewSections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            lstViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportToWebButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SyncPreviewButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            lstViewSections.Add(New ViewSection)
            lstViewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetEventLog_WooCommercePanel is called here, so the grid panel is built once and
            ' registered under the tab name before the TabDock itself goes into the content row.
            _cfg.Fields.Tabs.AddTabToTabDock("EventLog_WooCommerce", GetEventLog_WooCommercePanel)
            lstViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The ids set on the header column, content column and outer panel are
            ' CloudStreet.WinForms constants, which screen code passes to FindPanelById to locate
            ' these panels.
            Return New LayoutPanel(lstViewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetEventLog_WooCommercePanel() As Panel

            Dim lstMainViewSections As New List(Of ViewSection)


            lstMainViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            lstMainViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            lstMainViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EventLog_WooCommerceGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Dim pnl As New Panel(lstMainViewSections)
            ' With AutoScroll on, scroll bars appear once the visible area is narrower than 935 or
            ' shorter than 400, so the grid is not squeezed below that size.
            pnl.AutoScrollMinSize = New System.Drawing.Size(935, 400)
            pnl.AutoScroll = True

            Return pnl
        End Function

    End Class

End Namespace
