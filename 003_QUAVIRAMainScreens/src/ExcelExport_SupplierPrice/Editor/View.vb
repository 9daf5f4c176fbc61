' Builds the layout for the supplier price export screen from nested ViewSection, ViewColumn,
' ViewRow and ViewCell descriptions, placing controls taken from the shared Configuration's
' Fields. CreateScreen produces the outer LayoutPanel, with a fixed-height coloured header holding
' the title and subtitle labels above a content section. It calls GetMainPanel to fill that
' content section with the progress label and text box, a separator, and the Cancel and Save
' buttons. The separator is the only control created here. The labels, text box and buttons are
' the instances held by the configuration when the layout is built.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Namespace ExcelExport_SupplierPrice.Editor
Public Class View

    ''' <summary>
    ''' Both layout methods take every field control they place from this object, and it is set once
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel
        ' The header section is fixed at 88 pixels. Its two 32-pixel rows plus 10 pixels of column
        ' padding above and below use 84 of them.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88
            }
        }
        '
        ' Header Panel
        '
        viewSections(0).AddViewColumn(New ViewColumn With {
                                        .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                        .BackColor = MAINFORMSV.ApplicationColor,
                                        .ForeColor = MAINFORMSV.ForeColor,
                                        .Padding = New Padding(10, 10, 10, 10)
                                        })
        ' Rows and cells are reached by index right after they are added, so each AddViewRow must
        ' run before the ViewRows(n) access that follows it. ViewRows(1) for the subtitle exists
        ' only once the second row has been added.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 32
                                        })
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                            })
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 32
                                        })
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                            })

        '
        ' Content Panel
        '
        viewSections.Add(New ViewSection)
        ' Unlike the header, the content section is added with no height setting, and its single
        ' column carries the content panel id.
        viewSections(1).AddViewColumn(New ViewColumn With {
                                 .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
            })
        ' GetMainPanel is invoked here, so every CreateScreen call builds a new inner panel around
        ' the same configuration controls.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                    .ViewCells = New List(Of ViewCell) From {
                                        New ViewCell With {
                                            .Control = GetMainPanel,
                                            .Padding = New Padding(5, 0, 5, 0)
                                        }
                                    }
              })

        Return New LayoutPanel(viewSections) With {
            .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
        }

    End Function

    Private Function GetMainPanel() As Panel
        ' The top section of the inner panel is 49 pixels, which is the 29-pixel row plus 10
        ' pixels of padding above and below.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 49
            }
        }
        ' A 300-pixel column with 10 pixels of padding on each side leaves 280 pixels of row width
        ' for the label and the text box.
        viewSections(0).AddViewColumn(New ViewColumn With {
                                        .WidthSizeType = SizeType.Absolute,
                                        .Width = 300,
                                        .Padding = New Padding(10, 10, 10, 10)
                                        })
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                        })
        ' The label takes a fixed 150 pixels and the text box after it is sized by percent. Both
        ' keep 6 pixels of bottom padding inside the 29-pixel row.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                            .Control = _cfg.Fields.ExportProgressTextBox_Label,
                                            .WidthSizeType = SizeType.Absolute,
                                            .Width = 150,
                                            .Padding = New Padding(0, 0, 0, 6)
                                        })
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                            .Control = _cfg.Fields.ExportProgressTextBox,
                                            .WidthSizeType = SizeType.Percent,
                                            .Width = 100,
                                            .Padding = New Padding(0, 0, 0, 6)
                                        })

        ' The button section height of 55 matches its contents: 5 pixels for the separator row, 40
        ' for the button row, and the column's 10-pixel bottom padding.
        viewSections.Add(New ViewSection With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 55
            })
        viewSections(1).AddViewColumn(New ViewColumn With {
                                        .Padding = New Padding(5, 0, 5, 10)
                                        })
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 5
                                        })
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                            .Control = New CloudStreet.WinForms.Controls.Separators.Separator
                            })
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 40
                                        })
        ' An empty cell with no control is placed first in the row, ahead of the two 100-pixel
        ' buttons.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        ' Cancel carries 10 pixels of right padding and Save carries none, which spaces the two
        ' buttons apart. Save is the last cell in the row.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                .Control = _cfg.Fields.MainCancelButton,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 100,
                                .Padding = New Padding(0, 10, 10, 0)
                                })
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                .Control = _cfg.Fields.MainSaveButton,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 100,
                                .Padding = New Padding(0, 10, 0, 0)
                                })
        Return New Panel(viewSections)
    End Function

End Class
End Namespace
