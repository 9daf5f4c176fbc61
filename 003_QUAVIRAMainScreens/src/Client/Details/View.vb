' Builds the layout for a client details screen and returns it as a LayoutPanel: a fixed-height
' header band with titles, user info and three action buttons, above a content area holding a tab
' dock. CreateScreen assembles the header first, then calls five private builders, each returning
' a scrollable Panel for one tab, and registers them with the tab collection under string keys
' before placing the tab dock in the content section. Every layout is a list of ViewSections
' containing ViewColumns, ViewRows and ViewCells, addressed by position, so each element must be
' added before it is indexed. All controls come from the shared configuration's Fields, and this
' class only arranges them. Initialise later selects the tab registered as "Main".
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Namespace Client.Details
Public Class View

#Region " - Constructor - "

  ''' <summary>
  ''' Configuration whose Fields object supplies every control and the tab collection placed by this
  ''' view; it is read-only, so one View always lays out the same set of control instances.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Only stores the configuration; no layout is built here, so the Fields controls can still be
  ''' changed by the caller until CreateScreen is called.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " - Initialise - "

  ''' <summary>
  ''' Puts the tab collection on its starting page; the key "Main" matches the key CreateScreen uses
  ''' when it registers the panel from GetMainPanel.
  ''' </summary>
  Public Sub Initialise()

    ' A string key must match character for character; renaming the tab in CreateScreen without
    ' changing this line would leave the two out of step.
    _cfg.Fields.Tabs.SelectTab("Main")
  End Sub


#End Region

#Region " - CreateScreen - "

  ''' <summary>
  ''' Builds the whole screen in two sections, a header and a content area, and returns them wrapped
  ''' in a LayoutPanel tagged with the screen panel id. As a side effect it adds five pages to
  ''' _cfg.Fields.Tabs, so each call registers the tabs again with newly built panels that reuse the
  ''' same control instances.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel

    ' Section 0 becomes the header band and section 1 the content area; later lines reach both by
    ' index, so this list's add order fixes their meaning.
    Dim screenPanelViewSections As New List(Of ViewSection)
    ' The header has a fixed 118 pixel height; its three rows below are 32, 32 and 29 pixels (93
    ' in all), and the column adds 10 pixels of padding above and below, giving 113 inside the
    ' band.
    screenPanelViewSections.Add(New ViewSection With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 118
    })

    ' The single header column carries the header panel id and takes its colours from MAINFORMSV,
    ' so the band follows the application colour rather than the default control colours.
    screenPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
      .BackColor = MAINFORMSV.ApplicationColor,
      .ForeColor = MAINFORMSV.ForeColor,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' First header row, 32 pixels high, holds the title on the left and the user info on the
    ' right.
    screenPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 32
    })
    ' The title cell takes 100 percent, meaning all width left after the fixed cells in this row,
    ' so the 300 pixel user info cell stays pinned at the right edge.
    screenPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelTitleLabel,
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    screenPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
      .WidthSizeType = SizeType.Absolute,
      .Width = 300
    })

    ' Second header row; it is reached as ViewRows(1), so rows must keep being appended in this
    ' order.
    screenPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 32
    })

    ' The subtitle is the only cell in its row and so spans the full header width.
    screenPanelViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    ' Third header row, 29 pixels high, holds the action buttons; 29 matches the row height used
    ' for the field rows on the tab panels.
    screenPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' Each button cell is 160 pixels wide with 10 pixels of right padding, which spaces it from
    ' the next button; three buttons take 480 pixels in all.
    screenPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AddClientButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })
    screenPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DeleteButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })
    screenPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ViewSalesOrderLine_SalesAnalysisButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })
    ' A trailing cell with no control or size settings sits after the three buttons and occupies
    ' what is left of the row.
    screenPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

    ' The content section is added without size settings, after the header, so it is index 1 and
    ' follows the fixed 118 pixel band.
    screenPanelViewSections.Add(New ViewSection())

    ' The column carries the content panel id; its single row is added only after the tabs are
    ' registered.
    screenPanelViewSections(1).AddViewColumn(New ViewColumn With {
      .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
    })

    ' Each builder runs here, in this order, and its Panel is handed straight to the tab dock; the
    ' keys given are the names Initialise and any other code must use to select a page.
    _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
    _cfg.Fields.Tabs.AddTabToTabDock("AccountDetails", GetAccountDetailsPanel())
    _cfg.Fields.Tabs.AddTabToTabDock("Address", GetAddressPanel())
    _cfg.Fields.Tabs.AddTabToTabDock("Contact", GetContactPanel())
    _cfg.Fields.Tabs.AddTabToTabDock("ContactLog", GetContactLogPanel())

    ' The tab dock is wrapped in a one-cell row built inline through an initialised ViewCells list
    ' instead of repeated Add calls; it is placed after the five tabs have been added to it.
    screenPanelViewSections(1).ViewColumns(0).AddViewRow(
      New ViewRow With {.ViewCells = New List(Of ViewCell)(
        {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}})
    })
    ' The two-section list is handed to LayoutPanel, which receives both the header and the
    ' content description in one step.
    Return New LayoutPanel(screenPanelViewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
  End Function

#End Region

#Region " - Get Screen Sub Panels - "

  ''' <summary>
  ''' Builds the Main tab: three columns side by side (client fields, contact fields, then a spacer)
  ''' above a 35 pixel button bar with Cancel and Save.
  ''' </summary>
  Private Function GetMainPanel() As Panel
    Dim subPanelViewSections As New List(Of ViewSection)
    ' The field area takes 100 percent of the height, so the 35 pixel button section added later
    ' keeps its size while this section takes the rest.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
    ' The first column is fixed at 480 pixels; with label cells of 160 pixels each input gets at
    ' most 480 - 20 padding - 160 = 300 pixels.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 480,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' Every field row is 29 pixels; each cell's 6 pixels of bottom padding leaves a visible gap
    ' between stacked inputs.
    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' Label cells are fixed width and input cells take 100 percent, so every input in this column
    ' starts at the same left offset and they line up.
    subPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientTypeIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })
    ' The input fills whatever the 160 pixel label leaves in the row.
    subPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientTypeIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientNameTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientNameTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientShortNameTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientShortNameTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientBalanceTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientBalanceTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientPriceGroupIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ClientPriceGroupIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsWWAgencyCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsWWAgencyCheckBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsWooCommerceCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsWooCommerceCheckBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsWooCommerceGuestCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsWooCommerceGuestCheckBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsActiveCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsActiveCheckBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Second column, fixed at 450 pixels, holds the phone and key contact fields; it is
    ' ViewColumns(1) because it is the second column added to section 0.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 450,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' Rows in this column are counted from 0 again, since each column keeps its own row list.
    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' Labels in this column are 120 pixels, narrower than the 160 used in the first column,
    ' leaving 450 - 20 - 120 = 310 pixels for each input.
    subPanelViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MainPhoneTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 120,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MainPhoneTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.KeyContactNameTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 120,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.KeyContactNameTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.KeyContactPhoneTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 120,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.KeyContactPhoneTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.KeyContactEmailTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 120,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.KeyContactEmailTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Third column takes 100 percent of what the two fixed columns (480 + 450 = 930 pixels) leave;
    ' at the 1150 pixel scroll minimum that is at most 220 pixels.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' One full-height row with a single empty cell; the column holds no controls and only absorbs
    ' the remaining width.
    subPanelViewSections(0).ViewColumns(2).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    subPanelViewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    ' The button bar is appended after the fields so it is section 1, laid out below them, and its
    ' fixed 35 pixel height leaves room for the 30 pixel row.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

    ' A column with default settings; its only role is to hold the single button row.
    subPanelViewSections(1).AddViewColumn(New ViewColumn)

    subPanelViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 30
    })
    ' An empty leading cell placed ahead of the fixed-width buttons, so Cancel and Save follow it
    ' in that order rather than starting at the left edge.
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
    ' Cancel comes before Save in the row; each is 100 pixels with 10 pixels of right padding.
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MainCancelButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.MainSaveButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })

    ' AutoScroll with a 1150 by 447 minimum makes the panel show scroll bars rather than squeeze
    ' the fixed 480 and 450 pixel columns when the tab area is smaller.
    Return New Panel(subPanelViewSections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

  End Function

  ''' <summary>
  ''' Builds the Account details tab: a fourteen-row column of account fields beside a column with
  ''' two tall notes boxes, above a Cancel and Save bar.
  ''' </summary>
  Private Function GetAccountDetailsPanel() As Panel
    Dim subPanelViewSections As New List(Of ViewSection)
    ' The field area takes the full height left after the 35 pixel button section appended near
    ' the end.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
    ' Unlike the Main tab, the field column here is sized by percent, so its width changes with
    ' the tab's width.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' Rows 0 to 13 are each 29 pixels; a new row must be appended after the last one used and
    ' indexed with the next number.
    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' Labels on this tab are 150 pixels wide, so every input begins 150 pixels from the column's
    ' padded edge.
    subPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.VATNoTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    ' The input takes 100 percent, the width left after the fixed 150 pixel label.
    subPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.VATNoTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AccountManagerUIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AccountManagerUIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DefaultDeliveryMethodIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DefaultDeliveryMethodIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DeliveryDayOfWeekIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DeliveryDayOfWeekIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DirectDebitScheduleTypeIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DirectDebitScheduleTypeIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DiscPercentTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DiscPercentTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditFromTypeIDComboBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditFromTypeIDComboBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditLimitTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditLimitTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditDaysTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditDaysTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditLimitGraceTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditLimitGraceTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditDaysGraceTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.CreditDaysGraceTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsAllowedSalesCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    ' Row 11 packs two checkbox pairs into one row; the fixed cells total 150 + 40 + 150 + 40 =
    ' 380 pixels, with a filler cell after them.
    subPanelViewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsAllowedSalesCheckBox,
      .WidthSizeType = SizeType.Absolute,
      .Width = 40,
      .Padding = New Padding(0, 0, 0, 6)
    })
    ' The second label adds 15 pixels of left padding to separate it from the first 40 pixel
    ' checkbox cell.
    subPanelViewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsSentStatementsCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(15, 0, 0, 6)
    })
    ' Same 40 pixel width as the first checkbox, so both pairs have identical proportions.
    subPanelViewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.IsSentStatementsCheckBox,
      .WidthSizeType = SizeType.Absolute,
      .Width = 40,
      .Padding = New Padding(0, 0, 0, 6)
    })
    ' A control-less 100 percent cell takes the rest of the row, keeping the four fixed cells
    ' together at the left instead of stretching any of them.
    subPanelViewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DefaultMarginTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.DefaultMarginTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SageRefTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.SageRefTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The notes column is also 100 percent, the same weight as the field column, so neither of the
    ' two columns is fixed in width.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' Notes rows are 135 pixels high, over four times a field row, to give the notes boxes room
    ' for several lines.
    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 135
    })

    ' Labels here are 170 pixels, 20 wider than in the field column; the notes box takes the
    ' remaining width.
    subPanelViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.NotesTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 170,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.NotesTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Second 135 pixel row, ViewRows(1) of the notes column.
    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 135
    })

    subPanelViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.PickListAndDispatchNotesTextBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 170,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.PickListAndDispatchNotesTextBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Button bar appended as section 1, the same 35 pixel height with a 30 pixel row as on the
    ' Main tab.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

    subPanelViewSections(1).AddViewColumn(New ViewColumn)

    subPanelViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 30
    })
    ' Empty spacer cell ahead of the two 100 pixel buttons, in the same arrangement as the Main
    ' tab's bar.
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AccountDetailsCancelButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AccountDetailsSaveButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })


    ' Uses the same 1150 by 447 scroll minimum as the Main tab, so both data entry tabs start
    ' scrolling at the same size.
    Return New Panel(subPanelViewSections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}


  End Function

  ''' <summary>
  ''' Builds the Address tab: a 39 pixel toolbar with an add button and an empty spacer, above a
  ''' grid that fills the rest of the page.
  ''' </summary>
  Private Function GetAddressPanel() As Panel

    Dim subPanelViewSections As New List(Of ViewSection)
    ' Both sections are created up front, before any column is added, so section 1 can be indexed
    ' later without depending on the order of the toolbar code.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39})
    ' Percent 100 gives the grid section all height left after the fixed 39 pixel toolbar.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
    ' The toolbar's first column is fixed at 200 pixels, enough for the 160 pixel add button plus
    ' 20 pixels of padding.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 200,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.Address_AddAddress_ClientButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The second toolbar column takes the remaining width; its single empty cell only fills space.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    ' The grid column and row are both 100 percent, so the grid resizes with the page in both
    ' directions.
    subPanelViewSections(1).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    ' The grid is the only control in the content section; its 6 pixel bottom padding keeps it off
    ' the panel's lower edge.
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.AddressGrid,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })


    ' The minimum height here is 229, lower than the 447 of the form tabs, since only the toolbar
    ' and grid need to stay visible.
    Return New Panel(subPanelViewSections) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}

  End Function

  ''' <summary>
  ''' Builds the Contact tab: a toolbar with an add button, a spacer and an active filter checkbox,
  ''' a grid, and a Cancel and Save bar at the bottom.
  ''' </summary>
  Private Function GetContactPanel() As Panel

    Dim subPanelViewSections As New List(Of ViewSection)
    ' Sections 0 and 1 are added here; the button bar is appended later as section 2, so these two
    ' indexes stay fixed.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39})
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 200,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })
    subPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.Contact_AddContactButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The middle column takes 100 percent and holds only an empty cell, pushing the filter column
    ' to the right edge.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    subPanelViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    ' Third toolbar column fixed at 150 pixels; with 20 pixels of padding and a 90 pixel label, 40
    ' pixels remain for the checkbox.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 150,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(0).ViewColumns(2).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' The filter label and checkbox share one row in the toolbar.
    subPanelViewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.Contact_IsActiveFilterCheckBox_Label,
      .WidthSizeType = SizeType.Absolute,
      .Width = 90,
      .Padding = New Padding(0, 0, 0, 6)
    })
    subPanelViewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.Contact_IsActiveFilterCheckBox,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Single full-size column for the grid, the same layout as on the Address tab.
    subPanelViewSections(1).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    ' The grid takes all width and the full height of section 1.
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ContactGrid,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Third section, index 2, added after the first two are filled; because the grid section is
    ' 100 percent, this 35 pixel bar stays at the bottom.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

    ' Default column holding the single button row.
    subPanelViewSections(2).AddViewColumn(New ViewColumn)

    subPanelViewSections(2).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 30
    })
    ' Empty spacer cell before Cancel and Save, the same layout as the bars on the other tabs.
    subPanelViewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
    subPanelViewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ContactCancelButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })
    subPanelViewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ContactSaveButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 0, 10, 0)
    })


    ' The minimum height is 269, 40 more than the Address and Contact Log tabs, which covers the
    ' extra 35 pixel button section.
    Return New Panel(subPanelViewSections) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}

  End Function


  ''' <summary>
  ''' Builds the Contact Log tab with the same toolbar-plus-grid layout as the Address tab and no
  ''' button bar.
  ''' </summary>
  Private Function GetContactLogPanel() As Panel

    Dim subPanelViewSections As New List(Of ViewSection)
    ' A fixed 39 pixel toolbar section, then a grid section taking all remaining height.
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39})
    subPanelViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Absolute,
      .Width = 200,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })
    ' The toolbar's only control, a 160 pixel add button in a 200 pixel column.
    subPanelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ContactLog_AddContactLog_ClientButton,
      .WidthSizeType = SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' The remaining toolbar width is filled by a 100 percent column with one empty cell.
    subPanelViewSections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })

    ' An empty cell whose only role is to take up the rest of the toolbar row.
    subPanelViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })

    ' Full-width, full-height column for the log grid.
    subPanelViewSections(1).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })

    subPanelViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })

    ' The grid fills section 1; its cell uses the same 6 pixel bottom padding as the other grids.
    subPanelViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ContactLogGrid,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })


    ' Same 1150 by 229 scroll minimum as the Address tab, matching its identical two-section
    ' layout.
    Return New Panel(subPanelViewSections) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}

  End Function

#End Region

End Class
End Namespace
