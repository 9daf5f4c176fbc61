' Builds the screen layout from nested sections, columns, rows and cells, placing controls that
' already exist in the configuration's Fields. CreateScreen produces the outer panel: a coloured
' header holding title and subtitle labels sits above a content area. GetMainPanel supplies the
' single control inside that content area. The main panel stacks a search label and text box over
' a grid, then a separator and a pair of clear and cancel buttons. The configuration must have its
' Fields populated before CreateScreen runs, since every control is read from it while the layout
' tree is built.
Imports QUAVIRA.Common.Models
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Constants.View
Imports QUAVIRA.Common.Constants.SharedConstants

Namespace Product.Selector
    ''' <summary>
    ''' Holds no controls of its own apart from a separator; every other control comes from the
    ''' configuration.
    ''' </summary>
    Public Class View

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Keeps the configuration for use when the layout is built; nothing is read from it until
        ''' CreateScreen.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The three Ids set here (screen, header column, content column) are the only ones in the
        ''' tree; the main panel's sections carry none.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Header arithmetic: 10 padding above plus two 32-high rows plus 10 below is 84,
            ' leaving 4 of the section's fixed 88. The content section sets no height, so its size
            ' is left to the layout's default.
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
        ''' Builds the body: a fixed 299-high section for search and grid, then a 55-high section
        ''' for a separator and the two buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' The sizes fit exactly. The search row (29) plus the grid row (250) plus 10 padding
            ' top and bottom equals 299, and the separator row (5) plus the button row (40) plus
            ' 10 bottom padding equals 55, so changing a row height without adjusting its section
            ' breaks that fit. The search label gets a fixed 50 width and the text box a
            ' percentage width. The button row opens with an empty cell before two fixed 100-wide
            ' cells, with Clear padded 10 on its right to separate it from Cancel.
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
                        ).AddViewCellRange(
                            New List(Of ViewCell) From {
                                New ViewCell With {
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 100,
                                    .Padding = New Padding(0, 10, 10, 0)
                                }.SetControl(_cfg.Fields.MainClearButton),
                                New ViewCell With {
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 100,
                                    .Padding = New Padding(0, 10, 0, 0)
                                }.SetControl(_cfg.Fields.MainCancelButton)
                            }
                        )
                    )
                )
            })
        End Function

    End Class

End Namespace
