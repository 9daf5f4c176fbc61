Imports QUAVIRA.Common.Models
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Constants.View
Imports QUAVIRA.Common.Constants.SharedConstants

Namespace SalesOrderLine_RotationNo.Selector
    ''' <summary>
    ''' Builds the selector's layout tree. Apart from the Separator it creates, every control it
    ''' places is read from the configuration's Fields at build time.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Kept so that CreateScreen and GetMainPanel can reach the control instances held in
        ''' _cfg.Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The configuration's Fields must already be populated before CreateScreen runs, because
        ''' no control is stored here.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each call builds a new tree around the same control instances taken from _cfg.Fields.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Builds two sections: an 88-pixel header and a content section. In the header, two
            ' 32-pixel rows plus 10 pixels of padding top and bottom take 84 of the 88 pixels. The
            ' content section's single cell holds the panel from GetMainPanel, padded 5 pixels
            ' left and right. The ids HEADER_PANEL, CONTENT_PANEL and SCREEN_PANEL let other code
            ' look these panels up by id.
            Return New LayoutPanel(New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute, .Height = 88
                }.AddViewColumn(
                    New ViewColumn With {
                        .Id = HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                    }.AddViewRow(
                         New ViewRow With {
                            .HeightSizeType = SizeType.Absolute, .Height = 32
                        }.AddViewCell(
                             New ViewCell With {
                                .WidthSizeType = SizeType.Percent, .Width = 100
                            }.SetControl(
                                _cfg.Fields.HeaderPanelTitleLabel
                            )
                        )
                    ).AddViewRow(
                            New ViewRow With {
                            .HeightSizeType = SizeType.Absolute, .Height = 32
                        }.AddViewCell(
                             New ViewCell With {
                                .WidthSizeType = SizeType.Percent, .Width = 100
                            }.SetControl(
                                _cfg.Fields.HeaderPanelSubTitleLabel
                            )
                        )
                    )
                ),
                New ViewSection().AddViewColumn(
                    New ViewColumn With {
                        .Id = CONTENT_PANEL
                    }.AddViewRow(
                            New ViewRow With {
                            .ViewCells = New List(Of ViewCell) From {
                                New ViewCell With {
                                    .Padding = New Padding(5, 0, 5, 0)
                                }.SetControl(GetMainPanel())
                            }
                        }
                    )
                )
            }) With {
                .Id = SCREEN_PANEL
            }

        End Function

        ''' <summary>
        ''' Lays out the search row, the grid and the button bar inside a column fixed at 900 pixels
        ''' wide.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' The first section is 299 pixels high: a 29-pixel search row plus a 250-pixel grid
            ' row plus 10 pixels of padding top and bottom add up to exactly 299. The second
            ' section is 55 pixels: a 5-pixel separator row plus a 40-pixel button row plus 10
            ' pixels of bottom padding. In the search row, the label cell is fixed at 50 pixels
            ' and the text box cell is sized by percent. In the button row, the first cell holds
            ' no control, and the Clear and Cancel buttons sit in the two fixed 100-pixel cells
            ' after it.
            Return New Panel(New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute, .Height = 299
                }.AddViewColumn(
                    New ViewColumn With {
                        .WidthSizeType = SizeType.Absolute, .Width = 900,
                        .Padding = New Padding(10, 10, 10, 10)
                    }.AddViewRow(
                        New ViewRow With {
                            .HeightSizeType = SizeType.Absolute, .Height = 29
                            }.AddViewCell(
                                New ViewCell With {
                                    .WidthSizeType = SizeType.Absolute, .Width = 50,
                                    .Padding = New Padding(0, 0, 0, 6)
                                }.SetControl(
                                    _cfg.Fields.SearchTextBox_Label
                                )
                            ).AddViewCell(
                                New ViewCell With {
                                    .WidthSizeType = SizeType.Percent, .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                }.SetControl(
                                    _cfg.Fields.SearchTextBox
                                )
                            )
                        ).AddViewRow(
                            New ViewRow With {
                                .HeightSizeType = SizeType.Absolute, .Height = 250
                            }.AddViewCell(
                                New ViewCell With {
                                    .WidthSizeType = SizeType.Percent, .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                }.SetControl(
                                    _cfg.Fields.Grid
                                )
                            )
                        )
                    ),
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute, .Height = 55
                }.AddViewColumn(
                    New ViewColumn With {
                        .Padding = New Padding(5, 0, 5, 10)
                    }.AddViewRow(
                        New ViewRow With {
                            .HeightSizeType = SizeType.Absolute, .Height = 5
                        }.AddViewCell(
                            New ViewCell().SetControl(New CloudStreet.WinForms.Controls.Separators.Separator)
                        )
                    ).AddViewRow(
                        New ViewRow With {
                            .HeightSizeType = SizeType.Absolute, .Height = 40
                        }.AddViewCell(
                            New ViewCell()
                        ).AddViewCell(New ViewCell With {
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 100,
                                    .Padding = New Padding(0, 10, 10, 0)
                                }.SetControl(_cfg.Fields.MainClearButton)).AddViewCell(New ViewCell With {
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 100,
                                    .Padding = New Padding(0, 10, 0, 0)
                                }.SetControl(_cfg.Fields.MainCancelButton))
                    )
                )
            })
        End Function

    End Class

End Namespace
