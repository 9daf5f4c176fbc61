' Builds the WinForms layout for a delivery method details screen from a header band and a tabbed
' content area. The layout is a nested tree: sections stacked vertically, columns within a
' section, rows within a column, and cells within a row that each hold one control. CreateScreen
' builds the outer tree and registers three scrollable tab panels on the tab helper in
' _cfg.Fields: one form panel and two grid panels. Initialise selects the "Main" tab, which exists
' only once CreateScreen has added it. Every control placed here comes from _cfg.Fields except the
' separators, so the view arranges controls but does not create them.
Imports CloudStreet
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace DeliveryMethod.Details

Public Class View

    ''' <summary>
    ''' Source of every control and of the tab helper used below, fixed when the instance is built.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()

        ' The key must match the "Main" name passed to AddTabToTabDock in CreateScreen. If either
        ' string changes alone, the two no longer refer to the same tab.
        _cfg.Fields.Tabs.SelectTab("Main")

    End Sub

    ''' <summary>
    ''' Returns the root layout panel with two sections. The first is a fixed 118-pixel header. The
    ''' second is a content section whose single cell hosts the tab dock. The three tab panels are
    ''' built and registered before the dock is placed in the layout.
    ''' </summary>
    Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }

        ' Add header
        viewSections(0).AddViewColumn(New ViewColumn With {.Id = WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Header rows are 32, 32 and 29 pixels, or 93 in total. The column's 10-pixel top and
        ' bottom padding add 20, giving 113, which fits within the 118-pixel section.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title takes the percent-sized remainder of the row, while the user info label beside
        ' it keeps a fixed 300 pixels.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' Later lines reach rows by position, so ViewRows(2) is this third row only because it is
        ' added third; inserting a row earlier would shift every index after it.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
        ' This cell has no control and no size settings, so the row holds only the delete button
        ' followed by empty space.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' Add content area
        viewSections.Add(New ViewSection)
        ' The content section is added without height settings, unlike the header's absolute 118.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = WinForms.Constants.View.CONTENT_PANEL})

        ' Tab names act as keys on the tab helper; "Main" is the one Initialise later selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())

        _cfg.Fields.Tabs.AddTabToTabDock("DeliveryItemCost", GetDeliveryItemCostPanel())

        _cfg.Fields.Tabs.AddTabToTabDock("DeliveryBandCost", GetDeliveryBandCostPanel())

        ' Add Tabs in content ares
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
        }})

        ' Build and return screen
        Return New WinForms.Layout.Panels.LayoutPanel(viewSections) With {.Id = WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the form tab with two columns. A fixed 500-pixel left column stacks label and input
    ''' pairs. A percent-width right column holds only an empty cell and takes the remaining width.
    ''' A 35-pixel footer section below carries the cancel and save buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panels.Panel

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        ' Labels in this column are 210 pixels wide. After the column's 10-pixel side padding,
        ' about 480 − 210 = 270 pixels remain for each percent-sized input.
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

        ' Delivery Method Name
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each field row is 29 pixels high with 6 pixels of bottom padding, leaving about 23
        ' pixels for the control. This spacing repeats in every row of the column.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryMethodNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryMethodNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Cost Type
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryCostTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryCostTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Delivery method active
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Separator
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' A new Separator is created for each separator row. A WinForms control can have only one
        ' parent, so one shared instance could not appear in two cells.
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = New WinForms.Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Flat cost
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FlatCostTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FlatCostTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Separator
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = New WinForms.Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Pricing
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The excluding-VAT label fills the whole row on its own, acting as a heading over the
        ' shipping and packing cost rows that follow.
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExcVAT_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Rows 7 and 8 hold the first-batch and subsequent-batch shipping costs. Rows 9 to 12 then
        ' hold the packing costs for 1, 3, 6 and 12 items.
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ShippingCostFirstBatchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ShippingCostFirstBatchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ShippingCostSubsequentBatchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ShippingCostSubsequentBatchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo1ItemTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo1ItemTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo3ItemTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo3ItemTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo6ItemTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo6ItemTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' This is the thirteenth row, index 12. Thirteen 29-pixel rows take 377 pixels, and the
        ' column padding adds 20, giving 397.
        viewSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo12ItemTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PackingCostUpTo12ItemTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Second column of section 0, so it is addressed as ViewColumns(1). Its percent width
        ' fills whatever lies right of the fixed 500-pixel form column.
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        ' The 35-pixel footer section carries a 30-pixel button row. Added to the 397 above, the
        ' content needs 432 pixels, just within the 447-pixel scroll minimum set below.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        viewSections(1).AddViewColumn(New ViewColumn())
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' This empty leading cell comes before the fixed-width buttons, which end up at the right.
        ' Cancel sits left of Save, and each has a 10-pixel right gap.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, a viewport smaller than 1150 by 447 scrolls instead of shrinking the
        ' layout. The 1150 width is the same for all three tab panels.
        Return New Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Builds the item cost tab as a single grid filling a percent-height section, followed by the
    ''' same 35-pixel cancel and save footer used on the main tab, but with its own buttons.
    ''' </summary>
    Private Function GetDeliveryItemCostPanel() As Panels.Panel

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The grid is the only cell in a 100 percent row, so it stretches with the panel in both
        ' directions, less the 10-pixel column padding.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryItemCostGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        viewSections(1).AddViewColumn(New ViewColumn())
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' The empty cell comes first, as on the main tab, so the item cost buttons follow it on
        ' the right of the row.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryItemCostCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryItemCostSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' The 240-pixel minimum height is the point below which this tab starts scrolling; the
        ' same value is used for the band cost tab.
        Return New Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Builds the band cost tab with the same layout as the item cost tab, differing only in the
    ''' grid and the pair of buttons taken from _cfg.Fields.
    ''' </summary>
    Private Function GetDeliveryBandCostPanel() As Panels.Panel

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' Like the item cost grid, this grid fills the whole first section, and the footer keeps
        ' its fixed 35 pixels beneath it.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryBandCostGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        viewSections(1).AddViewColumn(New ViewColumn())
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' The leading empty cell places the band cost cancel and save buttons after it in the
        ' footer row.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryBandCostCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeliveryBandCostSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, a viewport smaller than 1150 by 240 scrolls this tab instead of
        ' shrinking the grid and footer.
        Return New Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function

End Class

End Namespace
