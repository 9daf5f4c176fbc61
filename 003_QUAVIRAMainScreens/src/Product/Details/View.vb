Imports CloudStreet.WinForms

Namespace Product.Details
    ''' <summary>
    ''' Builds the product details screen layout from controls that the configuration already holds.
    ''' The view places those controls but never creates them.
    ''' </summary>
    Public Class View

#Region "Private Fields"

        ''' <summary>
        ''' This is the only source of controls for every layout method. All Fields members used
        ''' below must exist before CreateScreen runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Public Constructors"

        ''' <summary>
        ''' config is stored as given, with no check for Nothing. A missing value fails at the first
        ''' use in Initialise or CreateScreen.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' Only the reference is kept. Every layout method reads _cfg.Fields at the moment it
            ' runs, so the controls placed are the ones Fields holds when CreateScreen is called,
            ' not when the view is constructed.
            _cfg = config
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' "Main" is the key that CreateScreen passes to AddTabToTabDock, so this call can only
        ''' find the tab once CreateScreen has registered it. If that key changes, this string must
        ''' change with it.
        ''' </summary>
        Public Sub Initialise()

            ' Initialise must run after CreateScreen, because only CreateScreen registers the tabs
            ' on _cfg.Fields.Tabs. Nothing in this class records whether CreateScreen has run, so
            ' the caller has to keep that order.
            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

        ''' <summary>
        ''' Builds a header section of fixed 118-pixel height and a content section holding the tab
        ''' dock with all five tab panels, and returns them wrapped in a panel with the SCREEN_PANEL
        ''' Id.
        ''' </summary>
        Public Function CreateScreen() As Layout.Panels.LayoutPanel

            ' The code below reaches the sections by index, 0 for the header and 1 for the
            ' content. Those indexes come from the order of the Add calls, so a section inserted
            ' before the header would break every sections(0) reference.
            Dim sections As New List(Of Layout.Views.ViewSection)

            'Section 0 - Header
            '******************
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 118
            })
            ' The header rows take 32 + 32 + 29 = 93 pixels and the column padding takes 10 + 10 =
            ' 20, so 113 of the section's 118 fixed pixels are used.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '             Row 0
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' The title takes the percent share of the row. The user info label keeps a fixed 300
            ' pixels beside it.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })
            ' The cells of a row follow the order of the Add calls, so the user info label comes
            ' after the title. Its fixed 300 pixels are set aside first, and the title's percent
            ' cell gets whatever is left of the padded column.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 300
            })

            '             Row 1
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' The subtitle is the only cell in row 1. Its percent width gives it the whole row
            ' inside the column's 10 pixels of padding on each side.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            '             Row 2
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Each 160-pixel button cell has 10 pixels of right padding. That leaves 150 pixels
            ' for the button and a 10-pixel gap before the next cell. The delete button is added
            ' first, so it is first in the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                .Control = _cfg.Fields.DeleteButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' The button cells reach this row as ViewRows(2). That index exists only because three
            ' AddViewRow calls ran before it, so a header row inserted above would mean changing
            ' every ViewRows(2) here.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                .Control = _cfg.Fields.AddProductButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' This cell has the same 160-pixel width and 10-pixel gap as the other buttons, so the
            ' four button cells together take 4 x 160 = 640 pixels of the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                .Control = _cfg.Fields.AddCopyProductButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' This is the last fixed button. A fifth button needs another 160-pixel cell added
            ' here, before the empty cell that closes the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                .Control = _cfg.Fields.CalcAvgCostButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' The four buttons are absolute-sized and do not stretch. This control-less cell is
            ' the only other cell in the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell)

            'Section 1 - Content
            '********************
            sections.Add(New Layout.Views.ViewSection)
            ' The tab keys registered below ("Main", "ProductNotes", "AdditionalDetails",
            ' "Movement_LocationStock", "ProductItemCost") are the names that SelectTab looks up.
            ' The tabs are added in call order.
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
            })

            '***
            '*** Tabs ***
            '***

            '*** Main ***
            '************
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)

            '*** Product ***
            '***************
            _cfg.Fields.Tabs.AddTabToTabDock("ProductNotes", GetProductNotesPanel)

            '*** Additional Details ***
            '**************************
            _cfg.Fields.Tabs.AddTabToTabDock("AdditionalDetails", GetAdditionalDetailsPanel)

            '*** Movement - Location Stock ***
            '*********************************
            _cfg.Fields.Tabs.AddTabToTabDock("Movement_LocationStock", GetMovement_LocationStockPanel)

            '*** Product Item Cost ***
            '*************************
            _cfg.Fields.Tabs.AddTabToTabDock("ProductItemCost", GetProductItemCostPanel)

            '             Tab Dock
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .ViewCells = New List(Of Layout.Views.ViewCell) From {
                    New Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            })

            ' Every tab panel has already been built by this point, because each Get...Panel call
            ' runs while CreateScreen is building the tab dock.
            Return New Layout.Panels.LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Lays out the main tab: a 600-pixel details column, a 370-pixel prices column, a percent
        ''' filler column, and a 35-pixel button section below.
        ''' </summary>
        Private Function GetMainPanel() As Layout.Panels.Panel

            ' Section 0 is percent-sized and section 1 is a fixed 35 pixels, so the field area
            ' takes all the tab height the button strip does not use. A new list and panel are
            ' built on every call.
            Dim sections As New List(Of Layout.Views.ViewSection)

            '*** Main ***
            '************
            'Section 0 - Main
            sections.Add(New Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            '             Column 0 - Left Side
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - Product Details
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            'Product No
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductNoTextTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Every field row is 29 pixels high. The 6-pixel bottom padding leaves 23 for the
            ' control and puts the gap between rows.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductNoTextTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 1 - Product Name
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row indexes follow the AddViewRow calls one for one, so ViewRows(1) is the row added
            ' just above. Removing a row means renumbering every later ViewRows index in this
            ' column.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductNameTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' In the 600-pixel column, 20 pixels go to column padding and 125 to the label. Each
            ' input in this column therefore gets 600 - 20 - 125 = 455 pixels of width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductNameTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 2
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row 2 has no heading comment, but it follows the same pattern as the rows around it:
            ' a 125-pixel label cell, then a percent input cell.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductCodeTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Like every input cell in this column, this one has 6 pixels of bottom padding and no
            ' side padding. So it starts exactly where the 125-pixel label cell ends.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductCodeTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 3 - Product Type
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' From row 3 on, several inputs are combo boxes. Their cell settings are identical to
            ' the text box rows; only the control placed in the cell is different.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductTypeIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The combo box gets its width from the cell alone: the percent share, which is the
            ' 455 pixels left after the label.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductTypeIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 4 - Product Category
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Each field in this column is a pair of cells, label then input. A new field needs
            ' its own AddViewRow call before its cells; otherwise the ViewRows index used for the
            ' cells points past the end of the list.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductCategoryIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The category combo box has the same row layout as the type combo box above. Both
            ' inputs start at the same left edge, 125 pixels past the padding.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductCategoryIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            '                      Row 5 - Sub Category
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Eleven rows of 29 pixels fill this column: 11 x 29 = 319 pixels, plus 20 pixels of
            ' column padding, for 339 in all.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductSubCategoryIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Changing the label width on one row moves only that row's input. To keep the inputs
            ' lined up, the 125 has to change on all eleven rows of this column.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductSubCategoryIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 6 - Producer
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The label and input of a row carry the same bottom padding, so they stay level with
            ' each other. Giving only one of them padding would shift it against its partner.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProducerIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The producer combo box is the row's only percent cell, so it gets the full remainder
            ' of the row.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProducerIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            '                      Row 7 - Vintage
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The index 7 comes from counting the AddViewRow calls above it in this column only.
            ' The right-hand column keeps its own count, starting from 0.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.VintageTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This column reserves no width for buttons, unlike the 37- and 80-pixel cells in the
            ' price column. So the vintage box keeps the full 455 pixels.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.VintageTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            '                      Row 8 - Region
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The field rows in this column have no spacer row between them, so each field sits 29
            ' pixels below the one before it.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.RegionIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Index 8 in this column is the region field, while index 8 in column 1 is the blank
            ' spacer. The same number means different rows in the two columns.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.RegionIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            '                      Row 9 - Colour
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Every label cell uses an Absolute width. When the tab is resized, only the percent
            ' inputs change width.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ColourIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The colour combo box is the second-to-last field in the left column. Only the active
            ' check box row comes after it.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ColourIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 10 - Is Active Checkbox
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The check box row uses the same label width and padding as the text rows. This puts
            ' the check box under the inputs above it, not under the labels.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsActiveCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 125,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The check box sits in a percent cell of the same 455-pixel width as the inputs
            ' above. This is the last row of column 0.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsActiveCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '         Column 1
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 370,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - Retail Price
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Labels in this column are 135 wide, against 125 in the left column. Each column's
            ' rows only line up within that column.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.RetailPriceTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The retail box is the only percent cell in this row. It gets what is left after the
            ' column padding, the label and the two button cells: 370 - 20 - 135 - 37 - 80 = 98
            ' pixels.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.RetailPriceTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 37-pixel edit cell has 6 pixels of left padding, which leaves 31 for the button.
            ' The 80-pixel view cell likewise leaves 74.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_EditProductPrice_RetailButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37,
                .Padding = New Padding(6, 0, 0, 6)
            })
            ' The view button is the last cell of the row. Both price buttons come after the box
            ' because their cells are added after it.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_ViewProductPriceRetailButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Padding(6, 0, 0, 6)
            })

            '                      Row 1 - Trade Price
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The trade price row repeats row 0 cell for cell, so both price boxes get the same
            ' 98-pixel width and line up.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.TradePriceTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' If any of the four cell widths changes in one price row, that row's box falls out of
            ' line with the boxes in the other price rows.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.TradePriceTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The trade edit button uses the same 37-pixel cell and 6-pixel left gap as the retail
            ' edit button, so the edit buttons form one vertical line.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_EditProductPrice_TradeButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37,
                .Padding = New Padding(6, 0, 0, 6)
            })
            ' This is the trade view button: an 80-pixel cell with a 6-pixel left gap, the same as
            ' in row 0.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_ViewProductPriceTradeButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Padding(6, 0, 0, 6)
            })

            '                      Row 2 - Bonded Price
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The bonded row has the same cells in the same order as the two rows above: label,
            ' percent box, 37-pixel edit button, 80-pixel view button.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.BondedPriceTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The bonded price box gets the same 98 pixels as the retail and trade boxes, because
            ' this row has the same fixed cells.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.BondedPriceTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This is the third of the edit buttons that share the 37-pixel cell width.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_EditProductPrice_BondedButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37,
                .Padding = New Padding(6, 0, 0, 6)
            })
            ' This cell completes the three price rows that have both buttons. The next row drops
            ' the edit button but keeps its width.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_ViewProductPriceBondedButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Padding(6, 0, 0, 6)
            })

            '                      Row 3 - Client Price
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The client price label is 135 pixels wide, like every label in column 1.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ClientPriceCountTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The client price box is still 98 pixels wide. The empty 37-pixel cell and the
            ' 80-pixel view cell after it take up the same room as the buttons in rows 0 to 2.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ClientPriceCountTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This empty 37-pixel cell stands in for an edit button. It keeps this text box the
            ' same width as the price text boxes above, which do have edit buttons.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37
            })
            ' The client price view button keeps the 80-pixel cell and 6-pixel left gap, so it
            ' lines up under the view buttons above.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_ViewClientPriceButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Padding(6, 0, 0, 6)
            })

            '                      Row 4 - Recommended Purchase Price
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Rows 4, 6 and 7 each have a label, a box and two empty cells. Row 5, between them,
            ' has both buttons.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ItemCostPriceTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The item cost box gets 98 pixels, the same as the price boxes. This works because
            ' the two empty cells after it keep 37 + 80 = 117 pixels of fixed width.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ItemCostPriceTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' There is no edit or view button on this row, so empty 37- and 80-pixel cells keep
            ' the text box aligned with the rows above. Rows 6 and 7 repeat this pattern.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37
            })
            ' Unlike the view button cells, this 80-pixel empty cell has no padding. It only holds
            ' the width.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80
            })

            '                      Row 5 - Supplier Item Price
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Unlike rows 4, 6 and 7 around it, the supplier price row has both an edit button and
            ' a view button.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.SupplierItemPriceTextTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The supplier price box is again 98 pixels wide: 350 usable pixels, less 135, 37 and
            ' 80.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.SupplierItemPriceTextTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' As with the retail edit button, the 37-pixel cell with a 6-pixel left gap leaves 31
            ' pixels for the button.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_EditSupplierPriceButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37,
                .Padding = New Padding(6, 0, 0, 6)
            })
            ' The supplier view button is the last cell in row 5.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Main_ViewSupplierPriceButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Padding(6, 0, 0, 6)
            })

            '                      Row 6 - Item Delivery Cost
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The index 6 used for these cells must match the AddViewRow call just above.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ItemDeliveryCostTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The delivery cost box is 98 pixels wide. The two empty cells that follow keep it in
            ' line with the boxes above.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ItemDeliveryCostTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This empty 37-pixel cell holds the width of an edit button.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37
            })
            ' This empty 80-pixel cell holds the width of a view button.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80
            })

            '                      Row 7 - RRP
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' RRP is the last of the eight price rows, 0 to 7. All of these rows end at the same
            ' right edge.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.RRPTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The RRP box is 98 pixels wide, like every box in rows 0 to 7.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.RRPTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This is an empty 37-pixel cell, as in rows 4 and 6.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 37
            })
            ' This empty 80-pixel cell closes row 7. Without the two empty cells, the RRP box
            ' would widen to 215 pixels and fall out of line with the rows above.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80
            })

            '                      Row 8
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' This is a blank spacer row with no control. It separates the price rows from the
            ' excise and duty rows, and it shifts every later row index in this column by one.
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            '                      Row 9 - Excise Code
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The excise code row has index 9 because the spacer takes row 8.
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ExciseCodeTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' From row 9 on, rows hold only a label and a box, with no cells kept for buttons.
            ' These boxes are 370 - 20 - 135 = 215 pixels wide, wider than the 98-pixel price
            ' boxes above.
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ExciseCodeTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 10 - Duty Item Price
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Like every row from 9 to 14, the duty price row has only two cells.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.DutyItemPriceTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The duty price box is 215 pixels wide, like the other boxes after the spacer.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.DutyItemPriceTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 11 - Volume
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The volume row is index 11. Its index counts the spacer row, too.
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductVolumeTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The volume box takes the whole rest of the row, 215 pixels.
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductVolumeTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 12 - Weight
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Each row from 9 to 14 is 29 pixels high, so the six rows after the spacer take 6 x
            ' 29 = 174 pixels.
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductWeightTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The weight box is 215 pixels wide, like the other boxes after the spacer.
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductWeightTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 13 - Strength
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The strength row is index 13, the next to last row in this column.
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductStrengthTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The strength box is 215 pixels wide, like the other boxes after the spacer.
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductStrengthTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            '                      Row 14 - VAT Type
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' VAT type is the last of the 15 rows in column 1. The rows add up to 15 x 29 = 435
            ' pixels, or 455 with the column padding.
            sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.VATTypeIDComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 135,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The VAT type combo box ends column 1. A new row added below it would take index 15.
            sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.VATTypeIDComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '         Column 2 - Tab Dock Alignment
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0
            sections(0).ViewColumns(2).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' This column holds only an empty percent cell. It takes the width the two fixed
            ' columns (600 + 370 = 970) leave, so those columns keep their sizes.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            '             Section 1 - Main Screen Buttons
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 35
            })
            ' No width or padding is set on the button column, so its size comes from the
            ' ViewColumn defaults.
            sections(1).AddViewColumn(New Layout.Views.ViewColumn)
            ' This 30-pixel row leaves 5 of the section's 35 pixels unused by the buttons.
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' This empty first cell has no control. Only the two 100-pixel buttons after it have
            ' fixed widths.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell())
            ' The Cancel cell is 100 pixels wide with a 10-pixel right gap, which leaves 90 for
            ' the button. It is added before Save, so it comes first of the two.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' Save is the last cell in the row. The two buttons take 2 x 100 = 200 fixed pixels,
            ' and the empty first cell has no width set here.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })


            ' Scroll bars appear once the tab is smaller than 1150 x 447. At 1150 wide, the filler
            ' column gets 1150 - 970 = 180 pixels.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Lays out the notes tab: a stretching left column for notes and grids, a fixed 200-pixel
        ''' column of check boxes, and a 35-pixel button section.
        ''' </summary>
        Private Function GetProductNotesPanel() As Layout.Panels.Panel

            ' This method builds its own list and panel. The only thing it shares with the other
            ' tabs is the control objects in _cfg.Fields.
            Dim sections As New List(Of Layout.Views.ViewSection)

            '*** Product Notes ***
            '*********************
            'Section 0 - Product Notes
            sections.Add(New Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            '             Column 0 - Left Side
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - Short Tasting Notes
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            'Short Notes
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ShortTastingNoteTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 130,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The short tasting note box sits in a fixed 29-pixel row. Labels in this column are
            ' 130 pixels wide, against 125 on the main tab.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ShortTastingNoteTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 1 - Tasting Notes
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            'Long Notes
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.LongTastingNoteTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 130,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Rows 1 and 3 are both Percent 100, so they share whatever height the two 29-pixel
            ' rows leave. The long notes box and the grids grow with the tab, while the other rows
            ' stay fixed.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.LongTastingNoteTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            '                      Row 2
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            'Producer Short Notes
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProducerShortNotesTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 130,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The producer notes box is a percent cell between a 130-pixel label and a 100-pixel
            ' button. It gets the column width less 20 + 130 + 100 = 250 pixels.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProducerShortNotesTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The edit button cell is 100 pixels wide with a 6-pixel left gap, leaving 94 pixels
            ' for the button. It is the only button in this column.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductNotes_EditProducerButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(6, 0, 0, 6)
            })

            '                      Row 3 - Synonyms Grid
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' This empty 130-pixel cell matches the label width of the rows above, so the variety
            ' grid lines up with the text boxes rather than the labels.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 130
            })
            ' The variety grid is the only percent cell in row 3, so it alone grows with the
            ' column. The 130-, 20- and 280-pixel cells keep their widths, 430 pixels in all.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductVarietyGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This 20-pixel empty cell is the gap between the stretching variety grid and the tag
            ' grid, which has a fixed width of 280.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 20
            })
            ' The tag grid is the last cell in row 3 and has a fixed width. Widening the tab
            ' widens only the variety grid.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductTagItemGrid,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 280,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '             Column 1 - Right Side
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 200,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - Is Biodynamic Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The column is 200 wide. After 20 pixels of padding and the 150-pixel label, 30
            ' pixels are left for each check box.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsBiodynamicCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The check box sits in a percent cell. In this fixed 200-pixel column, that share
            ' comes to 30 pixels.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsBiodynamicCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 1 - Is Fine Wine Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Every row in column 1 has a 150-pixel label and a percent check box cell.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsFineWineCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The fine wine check box gets the same 30-pixel cell as the check box above.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsFineWineCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 2 - Is Organic Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The organic row is index 2. Every row in this column is a fixed 29 pixels high.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsOrganicCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The organic check box is placed with the same width and padding as the rows above.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsOrganicCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 3 - Is Sparkling Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The column's 13 check box rows take 13 x 29 = 377 pixels, or 397 with padding.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsSparklingCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The sparkling check box is placed in the same 30-pixel cell as the others.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsSparklingCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 4 - Is Vegetarian Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Row indexes run from 0 to 12 in this column. Each index is set by the AddViewRow
            ' call just above its cells.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsVegetarianCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The vegetarian check box gets the 30 pixels left after the label.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsVegetarianCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 5 - Is Vegan Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The vegan row keeps the same 150-pixel label width as the rest of the column.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsVeganCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The vegan check box is placed like the check boxes above it.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsVeganCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 6 - Is Agency Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Each label cell here keeps 6 pixels of bottom padding, like its check box, so the
            ' two stay level.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsAgencyCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The agency check box is placed in the same 30-pixel percent cell as the others.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsAgencyCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 7 - Is Vindies Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' IsVindiesCheckBox_Label takes the standard 150-pixel label cell.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsVindiesCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The check box gets the same percent cell as the other rows in this column.
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsVindiesCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 8 - Is Pending Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The pending row is index 8 in this column.
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsPendingCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The pending check box is placed like the check boxes above it.
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsPendingCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 9 - Is Web Always Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The four web rows, 9 to 12, use the same cell sizes as the rows above them.
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebAlwaysCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The check box gets the 30-pixel percent share of the row.
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebAlwaysCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 10 - Is Web If Stock Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The web if-stock row is index 10.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebIfStockCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The check box is placed with the same settings as the other web rows.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebIfStockCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 11 - Is Web Bonded Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The web bonded row is index 11.
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebBondedCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The check box gets the same 30-pixel cell as the rest of the column.
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebBondedCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 12 - Is Web Duty Paid Checkbox
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The web duty paid row is index 12, the last row in this column.
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebDutyPaidCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This is the last check box, so column 1 ends with 13 rows.
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.IsWebDutyPaidCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '             Section 1 - Product Notes Buttons
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 35
            })
            ' As on the main tab, this column is left at the ViewColumn defaults.
            sections(1).AddViewColumn(New Layout.Views.ViewColumn)
            ' The button row is 30 pixels high inside the 35-pixel section.
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' This is the same button layout as the Main tab: an empty leading cell, then Cancel,
            ' then Save. Each tab has its own pair of buttons.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell())
            ' The notes Cancel cell is 100 pixels wide with a 10-pixel right gap, the same as on
            ' the main tab.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductNotesCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' The notes Save cell is added last, so it ends the row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductNotesSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })

            ' This uses the same 1150 x 447 minimum as the main tab. The check box column needs
            ' 397 pixels, and with the 35-pixel button section that makes 432, within the 447
            ' minimum.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Lays out the additional details tab: fixed-height fields at the top, a stretching empty
        ''' section, then the buttons.
        ''' </summary>
        Private Function GetAdditionalDetailsPanel() As Layout.Panels.Panel

            ' When the method finishes there are three sections: 0 for the fixed fields, 1 for the
            ' percent filler, and 2 for the buttons.
            Dim sections As New List(Of Layout.Views.ViewSection)

            '*** Additional Details ***
            '**************************
            'Section 0 - Additional Details
            sections.Add(New Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 184
            })
            ' Both sections are added up front, so the button section added later lands at index
            ' 2. The percent-sized section 1 holds only an empty cell; it sits between the fixed
            ' 184-pixel fields and the buttons.
            sections.Add(New Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            '             Column 0 - Left Side
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - LastUpdated
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            'Last Updated Text
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.LastUpdatedTextTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The last updated box is the only percent cell in row 0. It gets 600 - 20 - 160 = 420
            ' pixels.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.LastUpdatedTextTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 1 - Delivery Lead Time
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' Labels in this column are 160 pixels wide, wider than on the main and notes tabs.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.DeliveryLeadTimeDaysTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The lead time box is 420 pixels wide, as in row 0.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.DeliveryLeadTimeDaysTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 2 - Product Url
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' This row has a button cell, so its box is narrower than the boxes in rows 0 and 1.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductURLTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The URL box gets 600 - 20 - 160 - 80 = 340 pixels. The open button's cell follows it
            ' at the end of the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductURLTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The open button's 80-pixel cell has a 6-pixel left gap, which leaves 74 pixels for
            ' the button.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AdditionalDetails_OpenButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 80,
                .Padding = New Padding(6, 0, 0, 6)
            })

            '                      Row 3 - Barcode Number
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The barcode row is the only row in this column with two label-and-box pairs.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.BarCodeNoTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The bottle barcode box and the case barcode box are both percent cells, so they
            ' share the 300 free pixels between them.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.BarCodeNoTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 15-pixel left padding separates the case barcode label from the bottle barcode
            ' box. The column is 600 wide; after 20 of padding and the 160 and 120 label cells,
            ' 300 pixels are left for the two percent-sized text boxes.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.BarCodeCaseNoTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 120,
                .Padding = New Padding(15, 0, 0, 6)
            })
            ' The case barcode box is the second percent cell in row 3.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.BarCodeCaseNoTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 4 - Allow Split Case Transfer
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' In the split case transfer row, the check box takes a percent cell, just as the text
            ' boxes do.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AllowSplitCaseTransferCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The check box cell gets the same 420 pixels as the boxes in rows 0 and 1.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AllowSplitCaseTransferCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 5 - Can Be Bottled
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The can-be-bottled row is index 5, the last row in column 0.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.CanBeBottledCheckBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This is the last cell of column 0. The column has six rows of 29 pixels, 174 in all.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.CanBeBottledCheckBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '             Column 1 - Right Side
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 200,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - 30 Days
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The ageing column is 200 wide. After 20 pixels of padding and the 100-pixel label,
            ' each ageing text box gets 80 pixels.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age30DaysTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 30-day box is the only percent cell in its row, which is how it gets the 80
            ' pixels.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age30DaysTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 1 - 60 Days
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The 60-day row uses the same cell sizes as the 30-day row.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age60DaysTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 60-day box gets the same 80-pixel share.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age60DaysTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 2 - 90 Days
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The 90-day row is index 2.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age90DaysTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 90-day box gets the same 80-pixel share.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age90DaysTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 3 - 120 Days
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The 120-day row is index 3.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age120DaysTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 120-day box gets the same 80-pixel share.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age120DaysTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 4 - 365 Days
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The 365-day row is index 4.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age365DaysTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 365-day box gets the same 80-pixel share.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Age365DaysTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '                      Row 5 - Age Older
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
            ' The older-days row is index 5, the last of the ageing rows.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AgeOlderDaysTextBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' This box ends the six ageing rows. Column 1 has as many 29-pixel rows as column 0.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AgeOlderDaysTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Section 1
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            'Column 0
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            'Row 0
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            'Section 2 - Additional Details Buttons
            '**************************************
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 35
            })
            ' The index is 2, not 1, because section 1 was already added, empty, next to section
            ' 0.
            sections(2).AddViewColumn(New Layout.Views.ViewColumn)
            ' This is the same 30-pixel row in a 35-pixel section as the other button strips.
            sections(2).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            'Row 0
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell())
            ' The Cancel cell is 100 pixels wide with a 10-pixel right gap, as on the other tabs.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AdditionalDetailsCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' Save is added last, so it ends the row.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.AdditionalDetailsSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })

            ' This uses the same 1150 x 447 minimum as the main and notes tabs. Section 1 takes
            ' any height beyond the fixed 184 + 35 = 219 pixels.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Lays out the movement tab as a single grid that fills the whole tab.
        ''' </summary>
        Private Function GetMovement_LocationStockPanel() As Layout.Panels.Panel

            ' There is only one section here. With no button section, the grid's percent row takes
            ' the whole tab height.
            Dim sections As New List(Of Layout.Views.ViewSection)

            '*** Movement ***
            '****************
            'Section 0 - Main
            sections.Add(New Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            '             Column 0 - Left Side
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - Product Details
            'Movement
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' The movement grid is the only cell, percent-sized in both directions inside 10
            ' pixels of column padding, so it fills the tab and grows with it.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.Movement_LocationStockGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' This tab holds only the grid and has no save or cancel section, so its minimum
            ' scroll height is 200 rather than the 447 used by the tabs that have forms.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

        End Function


        ''' <summary>
        ''' Lays out the item cost tab as a single grid that fills the whole tab.
        ''' </summary>
        Private Function GetProductItemCostPanel() As Layout.Panels.Panel

            ' This tab is built the same way as the movement tab; only the grid is different.
            Dim sections As New List(Of Layout.Views.ViewSection)

            '*** ProductItemCost ***
            '***********************
            'Section 0 - Main
            sections.Add(New Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            '             Column 0 - Left Side
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            '                      Row 0 - Product Details
            'ProductItemCost
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })
            ' The item cost grid fills the only row and column. Its 6-pixel bottom padding matches
            ' the other grid cells.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.ProductItemCostGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' Like the movement tab, this is a single full-size grid with no button section. It
            ' uses the same 1150 x 200 minimum scroll size.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

        End Function

#End Region

    End Class
End Namespace
