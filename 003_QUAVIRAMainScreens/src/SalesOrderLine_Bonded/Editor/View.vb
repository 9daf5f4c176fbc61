' Builds an editor screen with product, location, price, quantity and notes fields as a tree of
' layout objects: sections hold columns, columns hold rows, and rows hold cells that each wrap at
' most one control. CreateScreen makes a fixed-height header section for the title and subtitle
' labels, then a content section whose only cell holds the inner panel returned by GetMainPanel.
' GetMainPanel stacks label/field pairs in a 600-pixel-wide column and adds a second section for
' the Delete, Cancel and Save buttons. Nearly every control placed comes from the Configuration
' given to the constructor; the view only arranges those controls and adds its own separators and
' empty spacer cells.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Separators

Namespace SalesOrderLine_Bonded.Editor

''' <summary>
''' Holds no layout state between calls: each call to CreateScreen builds a new section tree, and
''' only the configuration is kept on the instance.
''' </summary>
Public Class View

    ''' <summary>
    ''' Supplies, through its Fields member, every label, text box, combo box and button that the
    ''' layout places; it is read only while the layout is being built.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The configuration is stored without a check, so passing Nothing only fails later, with a
    ''' NullReferenceException, when CreateScreen first reads _cfg.Fields.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the whole screen as one LayoutPanel made of two sections, header first and content
    ''' second. The inner panel is built by GetMainPanel during this call, so calling CreateScreen
    ''' again builds a fresh tree around whatever controls _cfg.Fields returns at that time.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' The sections are read back by position further down, so the order of the Add calls fixes
        ' the index each later step uses: the header is 0 and the content is 1.
        Dim layoutSections As New List(Of ViewSection)

        ''' ********************* HEADER *********************
        ''' *** Header Panel *** Header Panel *** Header Panel *** Header Panel *** 
        Dim header As New ViewSection With {.HeightSizeType=SizeType.Absolute, .Height=88}

        ' Adding the header before configuring it works because the code then reaches it again as
        ' layoutSections(0) rather than through the local variable.
        layoutSections.Add(header)
        ' The constant's name is written in full because, inside a class named View, the short
        ' name View refers to this class and not to the constants type; the same applies to
        ' CONTENT_PANEL and SCREEN_PANEL below.
        layoutSections(0).AddViewColumn(New ViewColumn With { _
                                                            .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, _
                                                            .BackColor = MainFormSv.ApplicationColor , _
                                                            .ForeColor = MainFormSv.ForeColor, _
                                                            .Padding = New Padding(10, 10, 10, 10) _
                                                          })
        ''' Row 1
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title label fills row 0 across the full column width. The two 32-pixel header rows
        ' use 64 of the section's 88 pixels, and the column padding adds 10 above and 10 below.
        layoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                .WidthSizeType = SizeType.Percent,
                                                .Width = 100
                                              })
        ''' Row2 
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 32})

        ' Row index 1 exists only because the second AddViewRow call has just run; the rows must
        ' be added before any cells are put into them by index.
        layoutSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                               .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                               .WidthSizeType = SizeType.Percent,
                                               .Width = 100
                                             })

        ''' ********************* Main PANEL *********************
        ''' Content panel, add in the user control from the configuration page
        ''' ********************* Main PANEL *********************
        ''' *** Content Panel *** Content Panel *** Content Panel *** Content Panel *** 
        layoutSections.Add(New ViewSection())
        ' The content section is created without a height setting, unlike the header's fixed 88,
        ' so its height is whatever the layout library gives a section that has no size set.
        layoutSections(1).AddViewColumn(New ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                }) 
        ' Unlike the other rows, this one receives its cell list directly in the initializer. It
        ' has one cell, the inner panel from GetMainPanel, with 5 pixels of padding on the left
        ' and right.
        layoutSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                 .ViewCells = New List(Of ViewCell)(New ViewCell() {New ViewCell With {
                     .Control = GetMainPanel(),
                     .Padding = New Padding(5, 0, 5, 0)
                   }})
               })

        ' The outer panel is tagged with SCREEN_PANEL, while its columns carry the HEADER_PANEL
        ' and CONTENT_PANEL ids set above.
        Return New LayoutPanel(layoutSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function


    ''' <summary>
    ''' Builds the form body as two sections: a 513-pixel details section of fourteen rows and a
    ''' 55-pixel button section. Rows and sections are reached by index in the order they are added,
    ''' so inserting a row means renumbering every ViewRows index after it.
    ''' </summary>
    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

        ' The details section is built first as index 0 and the button strip second as index 1.
        Dim sections As New List(Of ViewSection)
        ' The 513 pixels match the contents exactly: thirteen rows of 29 give 377, the notes row
        ' adds 116 for 493, and the column's 10-pixel top and bottom padding bring it to 513. Any
        ' row added or resized must be balanced here.
        sections.Add(New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 513
                    })

        ' A fixed 600-pixel width sets how much room the full-width field cells share after each
        ' 150-pixel label cell is placed.
        sections(0).AddViewColumn(New ViewColumn With {
                                  .WidthSizeType = SizeType.Absolute,
                                  .Width = 600,
                                  .Padding = New Padding(10, 10, 10, 10)
                                })

        'start row 1
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })

        ' Every single-pair row follows the same pattern: a 150-pixel label cell, then a field
        ' cell at 100 percent. The 6-pixel bottom padding leaves 23 of the row's 29 pixels for the
        ' control.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ProductIDComboBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })
    
        ' The percent width lets the combo box take the space that the label leaves in the
        ' 600-pixel column.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ProductIDComboBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })


        'start row 2
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })
        ' Row index 1 is the second row added in this method; each row's cells go in by the index
        ' its AddViewRow call gave it.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.SaleByUserDisplayNameTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' Same field pattern as the product row: the control stretches across the width left after
        ' the label.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.SaleByUserDisplayNameTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })


        'start row 3
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })
        ' Row 2 pairs the dispatch location label with its text box.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DispatchLocationNameTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' Field cell for row 2, with the same percent width and bottom padding as the other
        ' fields.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With { _
                             .Control = _cfg.Fields.DispatchLocationNameTextBox, _
                             .WidthSizeType = SizeType.Percent, _
                             .Width = 100, _
                             .Padding = New Padding(0, 0, 0, 6) _
                           })


        'start row 4
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })
        ' Row 3 is the only row in the details section that holds a button. It has four cells:
        ' label, text box, an empty spacer, and a fixed-width button.
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DispatchRotationNoTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' This field keeps the 100 percent width even though two fixed cells follow it, so in this
        ' row it gets the width left after 150 + 4 + 37 pixels.
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DispatchRotationNoTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' The spacer cell has no control. Its only job is to put 4 pixels between the text box and
        ' the button beside it.
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With { _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 4 _
                                   })

        ' The button cell is 37 pixels wide, and its left padding of 6 adds to the 4-pixel spacer,
        ' so the button stands 10 pixels clear of the text box.
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.Main_EditPurchaseOrderLine_RotationNoButton, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 37, _
                                     .Padding = New Padding(6, 0, 0, 6) _
                                   })
        '\\\end row 4

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })
        ' Row 4 has no field. A new Separator fills the full width to split the dispatch rows
        ' above from the delivery rows below, and it still takes a full 29-pixel row in the 513
        ' total.
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With { _
                                     .Control = New Separator(), _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })


        ' Row 5 is added in the same way as the other 29-pixel rows.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                       .HeightSizeType = SizeType.Absolute,
                                       .Height = 29
                                     })

        ' Delivery location label, placed in row 5 just after the separator row.
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DeliveryLocationNameTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' Delivery location field, using the standard percent width.
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DeliveryLocationNameTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })


        ' Row 6 holds the delivery rotation pair.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })

        ' Label cell for row 6, following the same 150-pixel pattern as the dispatch rotation
        ' label but without a button.
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DeliveryRotationNoTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' Delivery rotation field; unlike the dispatch row, no spacer or button follows it.
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DeliveryRotationNoTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' Row 7 holds the batch size pair.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })

        ' Batch size label, at the same fixed width as every other first-column label.
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.BatchSizeTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' Batch size field, stretched across the rest of the row.
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With { _
                                   .Control = _cfg.Fields.BatchSizeTextBox, _
                                   .WidthSizeType = SizeType.Percent, _
                                   .Width = 100, _
                                   .Padding = New Padding(0, 0, 0, 6) _
                                 })


        '  ====


        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })

        'list price
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ItemListPriceTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' The list price field sits alone in row 8, next to the label added just above.
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ItemListPriceTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })
        '-------

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 29 _
                                             })

        'item price

        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With { _
                           .Control = _cfg.Fields.ItemPriceTextBox_Label, _
                           .WidthSizeType = SizeType.Absolute, _
                           .Width = 150, _
                           .Padding = New Padding(0, 0, 0, 6) _
                         })

        ' Rows 9 to 11 each hold two label/field pairs. Both field cells are marked 100 percent,
        ' so they share the width left after the two 150-pixel labels.
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ItemPriceTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        'disc%
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With { _
                                       .Control = _cfg.Fields.DiscPercentTextBox_Label, _
                                       .WidthSizeType = SizeType.Absolute, _
                                       .Width = 150, _
                                       .Padding = New Padding(15, 0, 0, 6) _
                                     })

        ' The discount field closes row 9. Its label just above has 15 pixels of left padding to
        ' separate the second pair from the item price field.
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.DiscPercentTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })
        '------

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                       .HeightSizeType = SizeType.Absolute, _
                                       .Height = 29 _
                                     })
        ' Row 10 pairs batch quantity with extra quantity, using the same two-pair layout as row
        ' 9.
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.BatchQtyTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })

        ' First field of row 10, sharing the leftover width with the extra quantity field.
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.BatchQtyTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })
   
        ' The 15-pixel left padding, as in row 9, moves the second label away from the preceding
        ' field.
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ExtraQtyTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(15, 0, 0, 6) _
                                   })

        ' Second field of row 10.
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ExtraQtyTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                 })

       'Item Quantity
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                               .HeightSizeType = SizeType.Absolute, _
                               .Height = 29 _
                             })


        ' Row 11 pairs item quantity with requested quantity, using the same two-pair layout.
        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With { _
                                   .Control = _cfg.Fields.ItemQtyTextBox_Label, _
                                   .WidthSizeType = SizeType.Absolute, _
                                   .Width = 150, _
                                   .Padding = New Padding(0, 0, 0, 6) _
                                 })
 
        ' First field of row 11.
        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.ItemQtyTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })


        ' Second label of row 11, indented 15 pixels like the other second-pair labels.
        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With { _
                                        .Control = _cfg.Fields.RequestedQtyTextBox_Label, _
                                        .WidthSizeType = SizeType.Absolute, _
                                        .Width = 150, _
                                        .Padding = New Padding(15, 0, 0, 6) _
                                      })
    
        ' Last cell of row 11, sharing the leftover width with the item quantity field.
        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With { _
                             .Control = _cfg.Fields.RequestedQtyTextBox, _
                             .WidthSizeType = SizeType.Percent, _
                             .Width = 100, _
                             .Padding = New Padding(0, 0, 0, 6) _
                           })


        ' Row 12 is the last 29-pixel row; it and the twelve before it make up the 377 pixels
        ' counted in the section height.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                                   .HeightSizeType = SizeType.Absolute, _
                                                   .Height = 29 _
                                                 })

        ' Line price label, back to a single pair per row.
        sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With { _
                                   .Control = _cfg.Fields.LinePriceTextBox_Label, _
                                   .WidthSizeType = SizeType.Absolute, _
                                   .Width = 150, _
                                   .Padding = New Padding(0, 0, 0, 6) _
                                 })
   
        ' Line price field in row 12.
        sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.LinePriceTextBox, _
                                     .WidthSizeType = SizeType.Percent, _
                                     .Width = 100, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })


        '========

        'start a new row

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                               .HeightSizeType = SizeType.Absolute, _
                                               .Height = 116 _
                                             })

        'batch notes
        sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With { _
                                     .Control = _cfg.Fields.NotesTextBox_Label, _
                                     .WidthSizeType = SizeType.Absolute, _
                                     .Width = 150, _
                                     .Padding = New Padding(0, 0, 0, 6) _
                                   })
       
        ' The notes field sits in the one 116-pixel row, index 13, so it is four times the
        ' 29-pixel row height; changing this height changes the 513 total the section needs.
        sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With { _
                                          .Control = _cfg.Fields.NotesTextBox, _
                                          .WidthSizeType = SizeType.Percent, _
                                          .Width = 100, _
                                          .Padding = New Padding(0, 0, 0, 6) _
                                        })

        '================ end details ================

        sections.Add(New ViewSection() With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 55
                         })


        ' The button section has a fixed height of 55: a 5-pixel separator row plus a 40-pixel
        ' button row gives 45, and the column's bottom padding of 10 brings it to 55.
        sections(1).AddViewColumn(New ViewColumn With {
                                         .Padding = New Padding(5, 0, 5, 10)
                                 })
        'for button panel will need another section

        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                                 .HeightSizeType = SizeType.Absolute, _
                                                 .Height = 5 _
                                               })

        ' The separator cell sets no size, so its width and its height within the 5-pixel row come
        ' from the layout library's defaults.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})


        ' \\\\ end of the extra line

        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With { _
                                   .HeightSizeType = SizeType.Absolute, _
                                   .Height = 40 _
                                 })

        ' This empty cell is added before the buttons and has no control and no width settings; it
        ' stands ahead of the three 100-pixel button cells in the row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

        ' Delete comes first of the three buttons. Each button cell is 100 pixels wide and starts
        ' 10 pixels below the row top because of its top padding.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                       .Control = _cfg.Fields.MainDeleteButton,
                                       .WidthSizeType = SizeType.Absolute,
                                       .Width = 100,
                                       .Padding = New Padding(0, 10, 10, 0)
                              })
        ' Cancel sits between Delete and Save; like Delete, it has 10 pixels of right padding that
        ' spaces it from the next button.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                               .Control = _cfg.Fields.MainCancelButton,
                               .WidthSizeType = SizeType.Absolute,
                               .Width = 100,
                               .Padding = New Padding(0, 10, 10, 0)
                      })

        'save button
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                       .Control = _cfg.Fields.MainSaveButton,
                                       .WidthSizeType = SizeType.Absolute,
                                       .Width = 100,
                                       .Padding = New Padding(0, 10, 0, 0)
                              })

        ' The full name picks the layout library's Panel type. The caller wraps this panel in a
        ' content cell, so it is never shown on its own.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(sections)
    End Function
End Class

End Namespace
