' Builds the supplier details screen as a nested layout of sections, columns, rows and cells,
' where each cell holds a control already exposed by the configuration's Fields object. The
' constructor stores the configuration. CreateScreen assembles a fixed-height header band and a
' content band whose one cell is the tab dock. Along the way it calls the three private panel
' builders and registers their results as the "Main", "Contact" and "ContactLog" tabs. No control
' is created here; every control comes from Fields and is only placed by this class. Initialise
' selects the "Main" tab by name, and within this class that tab is added only by CreateScreen.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Supplier.Details
    Public Class View
        ''' <summary>
        ''' The configuration is the only state the class keeps. Every builder places the control
        ''' instances held in its Fields, and the tab container comes from there too.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no layout is built until CreateScreen runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The string key "Main" must stay identical to the key passed to AddTabToTabDock in
        ''' CreateScreen. Renaming one without the other makes this select a name that was never
        ''' registered here.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Returns the whole screen as a LayoutPanel made of two sections stacked in list order: a
        ''' header band of fixed height, then a content band holding the tab dock. Building it also
        ''' builds all three tab pages, so each call makes three more AddTabToTabDock calls on the
        ''' shared Tabs object.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection)

            ' The header section is fixed at 118 pixels. Its three rows take 32 + 32 + 29 = 93
            ' pixels, and the column padding adds 10 at the top and 10 at the bottom, so 113 of
            ' the 118 are accounted for.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            ' The header column takes its colours from MAINFORMSV and is tagged with the library's
            ' HEADER_PANEL id. The content column and the returned panel are tagged with
            ' CONTENT_PANEL and SCREEN_PANEL the same way.
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                                            .BackColor = MAINFORMSV.ApplicationColor,
                                                            .ForeColor = MAINFORMSV.ForeColor,
                                                            .Padding = New Padding(10, 10, 10, 10)})
            ' Sections, columns and rows are reached by position right after they are added, so
            ' each index equals the number of items added before it. Inserting a row above another
            ' shifts every later ViewRows(n), and all of those indexes must be renumbered.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title cell uses SizeType.Percent at 100, while the user-info cell is an absolute
            ' 300 pixels. The user info therefore keeps a fixed width, and the title takes the
            ' width that remains.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle has a 32-pixel row of its own, with a single cell spanning the full
            ' width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The delete button is a fixed 160 pixels wide with 10 pixels of right padding. The
            ' bare ViewCell after it has no control and no size, and serves only to fill the rest
            ' of the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The content section is added with no height settings, so it relies on the defaults
            ' of ViewSection. It is the band below the 118-pixel header.
            sections.Add(New ViewSection())
            ' The content column gets no width or padding either, unlike the header column, so the
            ' tab dock is not inset.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' Each panel builder runs here, once per CreateScreen call, and its panel is
            ' registered under the key that serves as the tab name. The order of these three lines
            ' sets the order of the AddTabToTabDock calls.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Contact", GetContactPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ContactLog", GetContactLogPanel())
            ' The content column gets one row whose only cell holds the TabDock control. This row
            ' and cell are created through an inline list with no size settings, unlike the rows
            ' above, which set them explicitly.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The sections list is handed over in the order added, header first, so swapping the
            ' two Add calls would swap the bands.
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the Main tab as one full-height section split into three columns: 480 pixels of
        ''' supplier and bank fields, 450 pixels of address and notes, then a percent-width spare
        ''' column. Below it sits a 35-pixel footer with Cancel and Save.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)

            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The first column has fifteen rows of 29 pixels, indexed 0 to 14. Each row has a
            ' 150-pixel label cell followed by its input at 100 percent. Every cell carries 6
            ' pixels of bottom padding, which forms the gap between rows.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 480, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierShortNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierShortNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SageRefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SageRefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankAccountNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankAccountNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankSortCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BankSortCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VATNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VATNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OperationCountryIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OperationCountryIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VATCountryIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VATCountryIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 12 is the only row in this column with three cells: label, selector and a
            ' selector button.
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The button is a fixed 37 pixels, and its 6-pixel left padding keeps it apart from
            ' the selector. The selector shares the row's width with it, whereas other inputs in
            ' this column have the width after the label to themselves.
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AWRSCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AWRSCodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            ' The checkbox is given an absolute 40 pixels instead of 100 percent, unlike every
            ' other input in this column.
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 40, .Padding = New Padding(0, 0, 0, 6)})
            ' This empty 100 percent cell takes the remaining width, so the checkbox stays next to
            ' its label instead of stretching across the row.
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The second column is 450 pixels wide, and its labels are 90 pixels rather than the
            ' 150 used in the first column.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address1TextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address1TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Rows 1 and 2 start with an empty 90-pixel cell, the same width as the Address1
            ' label. This lines Address2 and Address3 up under Address1 without labels of their
            ' own.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 90})
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address2TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 90})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address3TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TownTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TownTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CountryTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CountryTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PostcodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PostcodeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' This row is 50 pixels tall rather than 29. Its spacer is 84 pixels and the button
            ' has 6 pixels of left padding, and 84 + 6 = 90, so the button's left edge lines up
            ' with the inputs beside the 90-pixel labels.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 50})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 84})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
            ' The notes row is the only row in this column sized by percent. It takes the height
            ' left after the seven fixed rows: six of 29 pixels plus one of 50, which is 224
            ' pixels, plus the column padding.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The third column has a percent width and holds one empty cell. It places no control
            ' and only absorbs whatever width the first two fixed columns leave.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The footer section is fixed at 35 pixels and holds one 30-pixel row.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            sections(1).AddViewColumn(New ViewColumn())
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' This leading cell has no control or size. Cancel and Save follow it at 100 pixels
            ' each with 10 pixels of right padding, so the two buttons sit together at the end of
            ' the row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Assigning to the function name sets Visual Basic's implicit return value. The
            ' property settings on the next lines therefore apply to the panel that End Function
            ' returns. Replacing this line with a Return statement would skip those settings
            ' unless they are moved above it.
            GetMainPanel = New Panel(sections)
            ' Together with AutoScroll, this gives the panel a minimum scrollable area of 1150 by
            ' 447 pixels, so a smaller tab area scrolls instead of squeezing the layout further.
            GetMainPanel.AutoScrollMinSize = New Size(1150, 447)
            GetMainPanel.AutoScroll = True

        End Function


        ''' <summary>
        ''' Builds the Contact tab. Both sections are added first and only then filled by index,
        ''' unlike GetMainPanel. So sections(0) is the 39-pixel toolbar band, sections(1) is the
        ''' percent-height grid band, and the footer added later becomes sections(2).
        ''' </summary>
        Private Function GetContactPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39})
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The toolbar band has a 200-pixel column holding the 160-pixel add button, next to a
            ' percent-width column that holds only an empty filler cell.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Contact_AddContact_SupplierButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
            sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid sits in the only percent row of the only percent section. It receives the
            ' height left after the 39-pixel toolbar and the 35-pixel footer.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ContactGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This footer is laid out like the Main tab's: an empty leading cell, then Cancel and
            ' Save at 100 pixels each with 10 pixels of right padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            sections(2).AddViewColumn(New ViewColumn())
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ContactCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ContactSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Uses the same implicit return variable as GetMainPanel. The minimum scrollable area
            ' is 1150 by 269, keeping the Main tab's width with a lower height.
            GetContactPanel = New Panel(sections)
            GetContactPanel.AutoScrollMinSize = New Size(1150, 269)
            GetContactPanel.AutoScroll = True

        End Function

        ''' <summary>
        ''' Builds the Contact log tab with the same toolbar and grid bands as GetContactPanel but
        ''' adds no footer section. The log grid therefore has no Cancel or Save buttons beneath it
        ''' and takes all the height below the 39-pixel toolbar.
        ''' </summary>
        Private Function GetContactLogPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39})
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The add button keeps the 160-pixel width and 200-pixel column used on the Contact
            ' tab, so the toolbars of the two tabs line up.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ContactLog_AddContactLog_SupplierButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
            sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ContactLogGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The minimum scrollable area is 1150 by 229, a lower height than the Contact tab's
            ' 269, which also includes a footer.
            GetContactLogPanel = New Panel(sections)
            GetContactLogPanel.AutoScrollMinSize = New Size(1150, 229)
            GetContactLogPanel.AutoScroll = True

        End Function


    End Class

End Namespace
