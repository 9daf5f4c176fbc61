' Builds the client statement details screen by arranging controls and a report, all read from a
' shared configuration object, into nested layout sections, columns, rows and cells. CreateScreen
' produces the outer layout. At the top is a fixed-height header with titles and action buttons.
' Below it is a content area holding the tab dock, into which CreateScreen first registers the
' Main and Orders tabs built by GetMainPanel and GetOrdersPanel. Initialise then selects the Main
' tab by the same key, and DisplayClientStatementReportReportPanel adds a report tab only when
' called. Every control comes from the configuration's Fields, so this class arranges controls but
' creates none of its own.
Option Explicit On
Option Strict On
Option Infer Off

Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views


Namespace ClientStatement.Details
    ''' <summary>
    ''' The view class.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Configuration passed in at construction and never replaced. Every control, the tab dock
        ''' and the report placed by this class are read through its Fields, so this view and
        ''' whatever built the configuration work on the same control instances. Nothing here checks
        ''' it for Nothing, so a missing configuration shows up as a NullReferenceException in the
        ''' first method that reads Fields, not in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Constructor "

        ''' <summary>
        ''' Instantiates the class.
        ''' </summary>
        Sub New(ByVal config As Configuration)

            ' set the reference to the configuration class
            ' *********************************************
            _cfg = config

        End Sub

#End Region

        ''' <summary>
        ''' Initialises the screen.
        ''' </summary>
        Public Sub Initialise()

            ' Selects the tab by the key "Main", which must match the key CreateScreen used when
            ' it added the main panel to the tab dock. Renaming one without the other breaks this
            ' selection, so CreateScreen is expected to have run before this is called.
            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

        ''' <summary>
        ''' Adds the reportpanel to the tabdock
        ''' </summary>
        Public Sub DisplayClientStatementReportReportPanel()

            ' Builds a new report panel on every call and registers it under the key
            ' "ClientStatementReport". Unlike the Main and Orders tabs, this tab is not added
            ' during CreateScreen, so it exists in the dock only after this method has been
            ' called.
            _cfg.Fields.Tabs.AddTabToTabDock("ClientStatementReport", GetClientStatementReportReportPanel())

        End Sub

        ''' <summary>
        ''' Creates the screen.
        ''' </summary>
        ''' <returns>The layout panel.</returns>
        Public Function CreateScreen() As LayoutPanel

            ' initialise the screen
            ' *********************
            Dim lstViewSections As New List(Of ViewSection)

            ' add the sections
            ' ****************
            lstViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

            ' add the header panel column
            ' ***************************
            lstViewSections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, _
                                                                  .BackColor = MAINFORMSV.ApplicationColor, _
                                                                  .ForeColor = MAINFORMSV.ForeColor, _
                                                                  .Padding = New Padding(10, 10, 10, 10)})

            ' add the header panel rows
            ' *************************
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' Rows and cells are reached by position, here ViewColumns(0).ViewRows(0), so the
            ' order of the AddViewRow calls decides which index each later line refers to. In this
            ' first header row the title cell is sized by percentage while the user information
            ' cell beside it is fixed at 300 pixels.
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, _
                                                                                           .WidthSizeType = SizeType.Percent, _
                                                                                           .Width = 100})

            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, _
                                                                                           .WidthSizeType = SizeType.Absolute, _
                                                                                           .Width = 300})

            ' The second header row must stay the second AddViewRow call on this column, because
            ' the next line fills it as ViewRows(1).
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle has this row to itself at 100 percent, with no fixed-width neighbour
            ' like the user information label in the row above.
            lstViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, _
                                                                                           .WidthSizeType = SizeType.Percent, _
                                                                                           .Width = 100})
            ' The third and last header row is 29 pixels. The three rows add up to 32 + 32 + 29 =
            ' 93 pixels, or 113 with the column's 10 pixels of top and bottom padding, against the
            ' 118-pixel absolute height of the section. Making any row taller than those spare 5
            ' pixels means raising the section height as well.
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Action buttons: four cells, each fixed at 160 pixels with 10 pixels of right padding
            ' as the gap before the next one, so the buttons take 4 × 160 = 640 pixels of the row
            ' before padding.
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditClientReceipt_BalanceButton, _
                                                                                           .WidthSizeType = SizeType.Absolute, _
                                                                                           .Width = 160, _
                                                                                           .Padding = New Padding(0, 0, 10, 0)})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UpdateClientStatementButton, _
                                                                                           .WidthSizeType = SizeType.Absolute, _
                                                                                           .Width = 160, _
                                                                                           .Padding = New Padding(0, 0, 10, 0)})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, _
                                                                                           .WidthSizeType = SizeType.Absolute, _
                                                                                           .Width = 160, _
                                                                                           .Padding = New Padding(0, 0, 10, 0)})
            ' The email button is the last fixed-width cell in the row; the cell added after it
            ' carries no control.
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EmailClientStatementButton, _
                                                                                           .WidthSizeType = SizeType.Absolute, _
                                                                                           .Width = 160, _
                                                                                           .Padding = New Padding(0, 0, 10, 0)})
            ' Blank trailing cell with no control and no size settings. It follows the four
            ' buttons and takes the default sizing the layout library gives a bare cell.
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' add the screen panel section
            ' ****************************
            lstViewSections.Add(New ViewSection)
            ' The content section has no height settings, unlike the 118-pixel header. Its single
            ' column carries the CONTENT_PANEL id, which pairs with HEADER_PANEL above and
            ' SCREEN_PANEL on the returned layout.
            lstViewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel is written without parentheses, but in Visual Basic that still invokes
            ' the function, so the tab receives a freshly built Panel and not a delegate. "Main"
            ' is the key that Initialise later selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            ' The Orders tab is added after Main, so both tabs are already in the dock before the
            ' dock control itself is placed in the layout on the next line.
            _cfg.Fields.Tabs.AddTabToTabDock("Orders", GetOrdersPanel)
            ' Places the tab dock control as the only cell of the content column. The row and cell
            ' are built with a collection initialiser instead of the AddViewRow and ViewCells.Add
            ' pattern used elsewhere, and the row has no size settings.
            lstViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' Wraps the header and content sections in the outer layout panel tagged SCREEN_PANEL.
            ' The controls inside still belong to _cfg.Fields; the returned panel only arranges
            ' them.
            Return New LayoutPanel(lstViewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Create the mainpanel
        ''' </summary>
        Private Function GetMainPanel() As Panel

            'Layout the main grid an focus 
            '*****************************
            Dim lstMainViewSections As New List(Of ViewSection)

            'Initialise Sections.
            '********************
            lstMainViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent,
                                                          .Height = 100})

            ' Left column of a two-column section. Both columns request the same 100 percent
            ' width, so neither is favoured, and each has 10 pixels of padding on every side.
            lstMainViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent,
                                                                      .Width = 100,
                                                                      .Padding = New Padding(10, 10, 10, 10)})

            ' Each field row follows one pattern: an absolute 29-pixel row, a label cell fixed at
            ' 150 pixels, then an input cell at 100 percent, both with 6 pixels of bottom padding.
            ' The nth AddViewRow on this column becomes ViewRows(n-1) in the lines that fill it,
            ' so inserting a row means renumbering every row after it.
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            ' Row 0 pairs the statement number label with its text box, which takes the
            ' percentage-width cell.
            lstMainViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StatementNoTextTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StatementNoTextTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            ' The location row places a combo box in the field cell but keeps the same 150-pixel
            ' label and percentage-width field as the text box rows.
            lstMainViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StatementDateTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StatementDateTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            ' Sale total, receipt total and statement balance follow at indexes 4, 5 and 6. Only
            ' their placement is decided here; nothing in this class sets their values.
            lstMainViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleTotalTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleTotalTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReceiptTotalTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReceiptTotalTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StatementBalanceTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StatementBalanceTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            ' The sent flag row puts a check box in the same 100 percent field cell that the text
            ' boxes use, so it is sized by the same cell rules.
            lstMainViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsSentCheckBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsSentCheckBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            ' Last row of the left column, index 8. Nine rows of 29 pixels come to 261 pixels, or
            ' 281 with the column's 10-pixel top and bottom padding.
            lstMainViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SentDateTimeTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SentDateTimeTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            ' The right column is added to the same section only after the left column is
            ' complete. It is addressed as ViewColumns(1), so adding another column before it
            ' would shift every index used below.
            lstMainViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent,
                                                                      .Width = 100,
                                                                      .Padding = New Padding(10, 10, 10, 10)})
            ' The five Age fields take rows 0 to 4 of this column. They use the same 29-pixel
            ' height, 150-pixel label and percentage field as the left column, so matching row
            ' indexes in the two columns get matching heights.
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AgeCurrentTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AgeCurrentTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})

            ' Row 1 of the right column, filled by the two lines below as ViewRows(1).
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Age30DaysTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Age30DaysTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Age60DaysTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Age60DaysTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Age90DaysTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Age90DaysTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AgeOlderDaysTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AgeOlderDaysTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            ' Row 5 is a spacer: one 29-pixel row whose only cell has no control, separating the
            ' Age fields from the notes.
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100})

            ' The notes row is 145 pixels tall, five times the 29-pixel rows. The right column
            ' adds up to 5 × 29 + 29 + 145 = 319 pixels, or 339 with padding, taller than the left
            ' column's 281.
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 145})

            lstMainViewSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})
            lstMainViewSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})


            ' Second section: a fixed 35-pixel strip beneath both columns for the Cancel and Save
            ' buttons, holding one 30-pixel row. The first section above it is the
            ' percentage-sized one.
            lstMainViewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute,
                                                            .Height = 35})

            ' This column has no width or padding settings, unlike the padded columns in the first
            ' section.
            lstMainViewSections(1).AddViewColumn(New ViewColumn)
            lstMainViewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 30})
            ' Empty leading cell with default sizing, placed before the two fixed-width buttons so
            ' that they are the last cells in the row.
            lstMainViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' Cancel comes before Save in cell order. Both are fixed at 100 pixels with 10 pixels
            ' of right padding.
            lstMainViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 10, 0)})

            lstMainViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 10, 0)})

            ' The panel is built only after every section, column, row and cell has been added to
            ' the list.
            Dim pnl As New Panel(lstMainViewSections)
            ' With AutoScroll turned on, this minimum size of 1150 by 447 pixels asks for scroll
            ' bars when the visible area is smaller, instead of letting the layout shrink further.
            pnl.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            pnl.AutoScroll = True

            Return pnl
        End Function

        ''' <summary>
        ''' Builds the Orders tab: two columns with the same width request, each holding a caption
        ''' row above a grid row sized by percentage. It reuses the list name and scroll settings of
        ''' GetMainPanel but shares no layout objects with it; only the grids and their labels come
        ''' from _cfg.Fields.
        ''' </summary>
        Private Function GetOrdersPanel() As Panel

            'Layout the main grid an focus 
            '*****************************
            Dim lstMainViewSections As New List(Of ViewSection)

            'Initialise Sections.
            '********************
            lstMainViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent,
                                                          .Height = 100})

            lstMainViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent,
                                                                      .Width = 100,
                                                                      .Padding = New Padding(10, 10, 10, 10)})

            ' Fixed 29-pixel caption row for the left grid. It holds only the label, with no field
            ' beside it.
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                               .Height = 29})
            lstMainViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientStatementSalesOrderGrid_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})

            ' The grid row is the only row in this column sized by percentage, not absolute
            ' pixels, so it is the one that follows the section's height while the caption stays
            ' at 29.
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent,
                                                                               .Height = 100})

            ' Index 1 of the left column holds the sales order grid, with the same 6 pixels of
            ' bottom padding as the label cells.
            lstMainViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientStatementSalesOrderGrid,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})


            ' The right column repeats the left one's 100 percent width request and 10-pixel
            ' padding, so the two grids get the same treatment side by side.
            lstMainViewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                                                        .Width = 100,
                                                                        .Padding = New Padding(10, 10, 10, 10)})


            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 29})


            ' Caption for the receipt grid, using the same 150-pixel label cell as the left
            ' column.
            lstMainViewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientStatementReceiptGrid_Label,
                                                                                               .WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 150,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})


            ' Percentage row for the receipt grid, matching the sales order grid's row in the left
            ' column.
            lstMainViewSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent,
                                                                                 .Height = 100})

            ' Index 1 of the right column holds the receipt grid.
            lstMainViewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientStatementReceiptGrid,
                                                                                               .WidthSizeType = SizeType.Percent,
                                                                                               .Width = 100,
                                                                                               .Padding = New Padding(0, 0, 0, 6)})

            ' Uses the same 1150 by 447 scroll minimum as the Main tab, so both tabs start
            ' scrolling at the same size.
            Dim pnl As New Panel(lstMainViewSections)
            pnl.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            pnl.AutoScroll = True

            Return pnl
        End Function

        ''' <summary>
        ''' Create the Panel that will be Added to the TabDock
        ''' </summary>
        Private Function GetClientStatementReportReportPanel() As Panel

            ' Minimal layout: one section, one column, one row and one cell, none of them given
            ' size settings.
            Dim lstMainViewSections As New List(Of ViewSection)

            lstMainViewSections.Add(New ViewSection())
            lstMainViewSections(0).AddViewColumn(New ViewColumn)
            ' The cell's Report property is set instead of Control, placing the report object from
            ' _cfg.Fields. It is the only cell in this class filled that way.
            lstMainViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Report = _cfg.Fields.ClientStatementReport_TabReport}}})

            ' No AutoScroll settings here, unlike the Main and Orders panels. Each call to
            ' DisplayClientStatementReportReportPanel gets a newly built Panel from this method.
            Return New Panel(lstMainViewSections)
        End Function

    End Class

End Namespace
