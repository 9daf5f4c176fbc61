Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views


Namespace TillReconciliation.Details
    ''' <summary>
    ''' Builds the till reconciliation details screen. A 118-high header band holds the title, the
    ''' subtitle and a row of four action buttons. Below it, a tab dock holds a "Main" tab of label
    ''' and input rows and a "Details" tab laid out as a cash, cheques and cards table.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Supplies every control the screen shows. This class only arranges them in view sections
        ''' and creates none.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Constructor "

        Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region

        Public Sub Initialise()

            ' "Main" must match the name passed to AddTabToTabDock in CreateScreen, so renaming
            ' one means renaming the other.
            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

        Public Function CreateScreen() As LayoutPanel

            Dim lstViewSections As New List(Of ViewSection)

            ' The header rows are 32 + 32 + 29 = 93 high. With 10 top and 10 bottom padding that
            ' makes 113, which fits inside this 118-high band.
            lstViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

            lstViewSections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title takes the whole first row. No user info label is placed in this header.
            lstViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            lstViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The third header row holds the action buttons. Its 29 height matches the buttons'
            ' row.
            lstViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The buttons run left to right as Save, Cancel, Confirm, Delete. Each cell is 160
            ' wide with 10 right padding, so together they take 640.
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConfirmTillReconciliationButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' A trailing empty cell follows the fixed-width cells, as AddTableRow and AddInputRow
            ' also do.
            lstViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            lstViewSections.Add(New ViewSection)
            lstViewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel and GetDetailsPanel have no parentheses, but VB still calls them here.
            ' So both panels are built and registered before the TabDock is placed in the content
            ' row.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("Details", GetDetailsPanel)
            ' The tab dock is the only cell in the content section's single row.
            lstViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(lstViewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Main tab layout: a 600-wide left column of label and input rows, next to an empty second
        ''' column.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            Dim lstMainViewSections As New List(Of ViewSection)

            ' The section height is worked out from the rows. Eight rows of 29 plus one of 60 give
            ' 292, and 10 + 10 padding brings that to the 312 set here.
            lstMainViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 312})
            lstMainViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            lstMainViewSections(0).AddViewColumn(New ViewColumn)
            With _cfg.Fields
                ' Location name gets a 250-wide input, and the date and amount inputs get 150. No
                ' call passes the optional button, so no selector cell appears on this tab.
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .LocationNameTextBox_Label, .LocationNameTextBox, 250, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .PrevDateTimeTextBox_Label, .PrevDateTimeTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .AddedDateTimeTextBox_Label, .AddedDateTimeTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .ConfirmedDateTimeTextBox_Label, .ConfirmedDateTimeTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .TotalSalesTextBox_Label, .TotalSalesTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .VouchersSoldTextBox_Label, .VouchersSoldTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .VouchersRedeemedTextBox_Label, .VouchersRedeemedTextBox, 150, 29)
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .TotalReceiptsTextBox_Label, .TotalReceiptsTextBox, 150, 29)
                ' A width of 0 makes AddInputRow stretch Notes across the rest of the column with
                ' no trailing cell. Its row is 60 high instead of 29.
                AddInputRow(lstMainViewSections(0).ViewColumns(0), .NotesTextBox_Label, .NotesTextBox, 0, 60)
            End With

            Dim pnl As New Panel(lstMainViewSections)
            ' Below 935 x 400 the tab scrolls instead of shrinking its contents.
            pnl.AutoScrollMinSize = New System.Drawing.Size(935, 400)
            pnl.AutoScroll = True

            Return pnl
        End Function

        ' The till figures as a table: one row per figure, one column each for cash, cheques and
        ' cards. The column headings are the labels of the first row's cheque, receipt and
        ' expected-balance boxes; a figure that has no cheque or card box leaves that cell empty.
        Private Function GetDetailsPanel() As Panel

            Dim lstMainViewSections As New List(Of ViewSection)

            ' Thirteen rows of 29 make 377. With 20 of padding that is 397, which fits in this
            ' 400-high section.
            lstMainViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 400})
            lstMainViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            lstMainViewSections(0).AddViewColumn(New ViewColumn)
            With _cfg.Fields
                ' The heading row passes Nothing as its label, which leaves the corner cell above
                ' the row labels empty.
                AddTableRow(lstMainViewSections(0).ViewColumns(0), Nothing, .ChequesOpeningBalanceTextBox_Label, .ChequeReceiptsTextBox_Label, .ChequesExpectedBalanceTextBox_Label)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashOpeningBalanceTextBox_Label, .CashOpeningBalanceTextBox, .ChequesOpeningBalanceTextBox, Nothing)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashReceiptsTextBox_Label, .CashReceiptsTextBox, .ChequeReceiptsTextBox, .CardReceiptsTextBox)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashExpectedBalanceTextBox_Label, .CashExpectedBalanceTextBox, .ChequesExpectedBalanceTextBox, .CardExpectedBalanceTextBox)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashActualBalanceTextBox_Label, .CashActualBalanceTextBox, .ChequesActualBalanceTextBox, .CardsActualBalanceTextBox)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashWriteOffTextBox_Label, .CashWriteOffTextBox, .ChequesWriteOffTextBox, .CardsWriteOffTextBox)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashBankedTextBox_Label, .CashBankedTextBox, .ChequesBankedTextBox, Nothing)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashFloatBalanceTextBox_Label, .CashFloatBalanceTextBox, .ChequesFloatBalanceTextBox, Nothing)
                ' The last five rows (cash from safe, cash spent, cash to safe and the two safe
                ' balances) fill only the first value column. So the two safe figures also sit
                ' under the cash heading.
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashFromSafeTextBox_Label, .CashFromSafeTextBox, Nothing, Nothing)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashSpentTextBox_Label, .CashSpentTextBox, Nothing, Nothing)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .CashToSafeTextBox_Label, .CashToSafeTextBox, Nothing, Nothing)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .SafeOpeningBalanceTextBox_Label, .SafeOpeningBalanceTextBox, Nothing, Nothing)
                AddTableRow(lstMainViewSections(0).ViewColumns(0), .SafeFloatBalanceTextBox_Label, .SafeFloatBalanceTextBox, Nothing, Nothing)
            End With

            Dim pnl As New Panel(lstMainViewSections)
            ' Same scroll threshold as the Main tab, so both tabs begin scrolling at the same
            ' size.
            pnl.AutoScrollMinSize = New System.Drawing.Size(935, 400)
            pnl.AutoScroll = True

            Return pnl
        End Function

        ''' <summary>
        ''' Columns line up across rows because every row uses the same fixed widths. A 210 label
        ''' plus three 120 cells makes 570, which fits in the 580 left inside the 600 column after
        ''' its 10 + 10 padding.
        ''' </summary>
        Private Sub AddTableRow(column As ViewColumn, label As Control, cash As Control, cheques As Control, cards As Control)
            Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29}
            ' Every cell gets 6 of bottom padding, which spaces the 29-high rows apart.
            row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            row.ViewCells.Add(New ViewCell With {.Control = cash, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 10, 6)})
            row.ViewCells.Add(New ViewCell With {.Control = cheques, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 10, 6)})
            ' A Nothing control still adds a cell of full width, so an empty card or cheque slot
            ' keeps the columns aligned.
            row.ViewCells.Add(New ViewCell With {.Control = cards, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 10, 6)})
            row.ViewCells.Add(New ViewCell)
            column.AddViewRow(row)
        End Sub

        ' One row: the label in a fixed 180-pixel cell, then the input (fixed width when given, else
        ' the rest of the column), then the input's selector button when it has one.
        Private Sub AddInputRow(column As ViewColumn, label As Control, input As Control, inputWidth As Integer, height As Integer, Optional button As Control = Nothing)
            ' The caller sets the row height, so Notes can be 60 while the other rows use 29.
            Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = height}
            row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            ' Any positive width fixes the input's width. Zero or a negative value stretches it to
            ' 100 percent.
            If inputWidth > 0 Then
                row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Absolute, .Width = inputWidth, .Padding = New Padding(0, 0, 0, 6)})
            Else
                row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            End If
            ' When a selector button is given, it takes a 37-wide cell with 6 left padding, and no
            ' empty cell is added.
            If button IsNot Nothing Then
                row.ViewCells.Add(New ViewCell With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            ElseIf inputWidth > 0 Then
                row.ViewCells.Add(New ViewCell)
            End If
            column.AddViewRow(row)
        End Sub

    End Class

End Namespace
