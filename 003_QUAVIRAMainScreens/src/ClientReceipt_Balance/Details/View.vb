Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators

Namespace ClientReceipt_Balance.Details
    ''' <summary>
    ''' Lays out the screen: the header with its action buttons, then the tab dock.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Screen configuration that supplies the fields this layout places.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the only tab added by CreateScreen.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        Public Function CreateScreen() As LayoutPanel
            Dim lstViewSections As New List(Of ViewSection)
            lstViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            ' The header rows take 32 + 32 + 29 = 93, plus 10 + 10 padding = 113, inside the
            ' 118-high section.
            lstViewSections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            lstViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The third header row holds a single empty cell.
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The body section has no size set and takes the remaining height. Its one column
            ' holds the tab dock.
            lstViewSections.Add(New ViewSection)
            lstViewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' Registers "Main" with the tab dock before the dock is placed in the layout.
            ' GetMainPanel is called here, so the panel is built at this point.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            lstViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(lstViewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Three stacked sections: the summary text boxes at a fixed height, the two grids filling
        ''' the middle, and a fixed button strip at the bottom.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' Six AddRow rows of 29 give 174, and the top padding of 10 brings that to 184.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 184})
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 0)})
            ' The empty second column takes the rest of the width, which keeps the text boxes at
            ' 600 wide.
            sections(0).AddViewColumn(New ViewColumn)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.ClientNameTextBox_Label, _cfg.Fields.ClientNameTextBox)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.ClientBalanceTextBox_Label, _cfg.Fields.ClientBalanceTextBox)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.UnallocatedInvoiceAmtTextBox_Label, _cfg.Fields.UnallocatedInvoiceAmtTextBox)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.UnallocatedReceiptAmtTextBox_Label, _cfg.Fields.UnallocatedReceiptAmtTextBox)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.ClientReceiptTotalTextBox_Label, _cfg.Fields.ClientReceiptTotalTextBox)
            AddRow(sections(0).ViewColumns(0), _cfg.Fields.SalesOrderTotalTextBox_Label, _cfg.Fields.SalesOrderTotalTextBox)
            ' After their 23-high label rows, the two grids split the remaining height equally as
            ' 50% rows.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientReceipt_UnallocatedGrid_Label})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 50})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientReceipt_UnallocatedGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
            sections(1).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrder_UnallocatedGrid_Label})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 50})
            sections(1).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrder_UnallocatedGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' A 5-high separator row and a 40-high button row make 45, and the bottom padding of
            ' 10 brings that to 55.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(2).AddViewColumn(New ViewColumn With {.Padding = New Padding(10, 0, 10, 10)})
            sections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
            sections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddClientReceipt_AdjustmentButton, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 10, 10, 0)})
            ' The empty cell pushes Cancel and Save to the right and leaves the adjustment button
            ' at the left.
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            Return New Panel(sections)
        End Function

        ''' <summary>A 29-high row: a 150-wide label, the control, and its look-up button if it has one.</summary>
        Private Sub AddRow(column As ViewColumn, label As Control, ctl As Control, Optional button As Control = Nothing)
            Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29}
            row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            ' The control takes all width left after the 150-wide label and any button.
            row.ViewCells.Add(New ViewCell With {.Control = ctl, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The look-up cell is added only when a button is passed. None of the calls in this
            ' file pass one, so their rows have two cells.
            If button IsNot Nothing Then row.ViewCells.Add(New ViewCell With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            column.AddViewRow(row)
        End Sub

    End Class
End Namespace
