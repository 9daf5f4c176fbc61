' Builds the delivery-details tab of the sales order view as a two-section layout, using controls
' that already exist on _cfg.Fields. The first section holds two columns. The left one is
' fixed-width and has label/editor rows for contact, name, address, delivery method, costs, dates
' and account manager. The right one holds three stacked message boxes. The second section is a
' thin strip with the cancel and save buttons. The whole tree of sections, columns, rows and cells
' is assembled in order and then passed once to a scrollable Panel.
Imports System.Collections.Generic
Imports System.Drawing
Imports CloudStreet.WinForms.Forms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.UI.Theming
Imports Telerik.WinControls.UI
Imports System.Drawing.Printing
Imports CloudStreet.WinForms
Imports CloudStreet.SalesOrders.Reports
Imports CloudStreet.Reporting


Namespace SalesOrder.Details

    Partial Public Class View

        ''' <summary>
        ''' Each call builds a new layout tree and returns a new Panel. The field controls inside it
        ''' are not created here; they are the existing instances from _cfg.Fields, and only the two
        ''' separators are new objects.
        ''' </summary>
        Private Function GetDeliveryDetailsPanel() As Panel
            ' Section 0 is given a Percent height of 100 while section 1, added at the end, is
            ' fixed at 35 pixels, so the form area is the part sized relative to the panel.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }
            ' The left column is fixed at 600 pixels with 10 pixels of padding on every side.
            ' Every row below is reached as sections(0).ViewColumns(0).ViewRows(n), so n must
            ' match the order of the AddViewRow calls. Inserting a row means renumbering every
            ' later index.
            sections(0).AddViewColumn(New ViewColumn() With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })
            'Row 0'
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Label cells in this column are fixed at 160 pixels so the editors in every row start
            ' at the same offset. Padding is (left, top, right, bottom), so the bottom 6 leaves a
            ' gap beneath each 29-pixel row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryContactIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The combo is the only Percent-width cell in this row. The fixed cells total 160 + 50
            ' + 120 = 330 of the column's 600 pixels, and the combo is sized as a percentage
            ' rather than given a fixed width.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryContactIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The edit-contact button gets a 6-pixel left pad to keep it off the combo box. It is
            ' added before the add-contact button.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.DeliveryDetails_EditContactButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 50,
                .Padding = New Padding(6, 0, 0, 6)
            })

            ' The add-contact button is 120 pixels wide, more than the 50 used for the other row
            ' buttons.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.DeliveryDetails_AddContactButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 120,
                .Padding = New Padding(6, 0, 0, 6)
            })

            'Row 1'
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 1 puts two label/editor pairs side by side. The first label keeps the shared
            ' 160-pixel width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryFirstNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Both text boxes in this row carry a Percent width of 100, so neither is weighted
            ' above the other.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryFirstNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The second label in the row is narrower, at 90 pixels. It has a 15-pixel left pad to
            ' separate it from the first-name box before it.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryLastNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 90,
                .Padding = New Padding(15, 0, 0, 6)
            })
            ' The last-name box is the second Percent-width cell of row 1.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryLastNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 2'
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 2 follows the same pattern as row 0: a fixed label, a percent-width combo, then
            ' fixed-width buttons.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryAddressIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The address combo takes the percent-sized part of row 2, between the 160-pixel label
            ' and two 50-pixel buttons.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryAddressIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' In this row the add-address button is added before the edit-address button, the
            ' reverse of the contact buttons' order in row 0.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.DeliveryDetails_AddAddressButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 50,
                                                                 .Padding = New Padding(6, 0, 0, 6)
                                                                })
            ' This is the last cell of row 2. Both address buttons share the 6-pixel left pad used
            ' by the contact buttons.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                 .Control = _cfg.Fields.DeliveryDetails_EditAddressButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 50,
                                                                 .Padding = New Padding(6, 0, 0, 6)
                             })

            'Row 3'
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 3 holds one full-width Separator created on the spot rather than taken from
            ' _cfg.Fields. It divides the contact and address rows from the delivery rows.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                .Control = New Separator(),
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 4'
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 4 has only a label and one editor, so the delivery-method combo's percent width
            ' is all that follows the 160-pixel label.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryMethodIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The combo fills the rest of row 4 after the label.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryMethodIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 5 '
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 5 pairs the calculated and override cost fields in one row, following the same
            ' side-by-side scheme as row 1.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.CalcDeliveryCostTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The calculated-cost box shares the row's percent-sized space with the override box.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.CalcDeliveryCostTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The override label is 80 pixels wide, narrower than row 1's 90-pixel second label.
            ' It has the same 15-pixel left pad.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.OverrideDeliveryCostTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 80,
                .Padding = New Padding(15, 0, 0, 6)
            })
            ' The override box is the second Percent-width cell of row 5.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.OverrideDeliveryCostTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 6 '
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Rows 6 to 8 are single label/editor pairs with the standard 160-pixel label.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.PreferredDeliveryDayTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The preferred-day box takes the rest of row 6.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.PreferredDeliveryDayTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 7 '
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 7 holds the scheduled-dispatch date picker.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.ScheduledDispatchDateDatePicker_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The date picker gets a percent width like the text boxes, not a fixed width.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.ScheduledDispatchDateDatePicker,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 8 '
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 8 shows the last dispatch date and time.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.LastDispatchDateTimeTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The last-dispatch box is sized the same way as the other single editors.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.LastDispatchDateTimeTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 9'
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 9 is a second, separate Separator instance, since one control object cannot be
            ' placed in two cells.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                .Control = New Separator(),
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 10'
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' Row 10 is the last row of the left column. With 11 rows of 29 pixels, the column's
            ' rows need 319 pixels plus 20 of vertical padding, for 339 in all.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AccountManagerUserDisplayNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The account-manager box fills the rest of row 10.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.AccountManagerUserDisplayNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            '-----'

            sections(0).AddViewColumn(New ViewColumn() With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            'Row 0'
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' The right column alternates a fixed 29-pixel label row with a Percent-height message
            ' row. Its cells are indexed through ViewColumns(1), which exists only after the
            ' second AddViewColumn call above.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.PersonalMsgTextBox_Label,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 1'
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100}) 'percent'
            ' The personal-message row is the first of three rows with a Percent height of 100.
            ' Because the three weights are equal, no message box is given more height than the
            ' others.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.PersonalMsgTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 2'
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' The gift-message label sits in its own full-width row, like the personal-message
            ' label.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.GiftMsgTextBox_Label,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 3'
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100}) 'percent'
            ' The gift-message box is the second equal-weight percent row.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.GiftMsgTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 4'
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29})
            ' The pick-list label row follows the same fixed-height label pattern.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.PickListMsgTextBox_Label,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Row 5'
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100}) 'percent'
            ' The pick-list box is the third equal-weight percent row, and it ends the right
            ' column.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.PickListMsgTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            ' Section 1 is the button strip. Its fixed 35-pixel height keeps it the same size
            ' whatever height the panel has.
            sections.Add(New ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 35
            })
            ' The button strip's column is created with default settings, with no width or padding
            ' set.
            sections(1).AddViewColumn(New ViewColumn())
            ' The single row is 30 pixels high inside the 35-pixel section.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30})
            ' The first cell has no control and no explicit size. It is added before the two
            ' 100-pixel buttons, so the buttons come after it in the row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Cancel and Save are each 100 pixels wide with a 10-pixel right pad, which spaces
            ' them from each other and from the edge.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryDetailsCancelButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' Save is added last, so it is the final cell in the button row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.DeliveryDetailsSaveButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })


            ' AutoScroll is switched on with a minimum scroll size of 1150 by 447. The 600-pixel
            ' left column takes part of that 1150 width, which leaves 550 for the message column
            ' at the minimum size.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function

    End Class

End Namespace
