Imports QUAVIRA.Main.Screens.DBUser_CurrentLocation
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Views

Namespace DBUser_CurrentLocation.Editor

    ''' <summary>
    ''' Builds the editor's layout tree out of the controls held in the configuration's Fields.
    ''' Apart from the separator in GetMainPanel, it creates no controls of its own, so the
    ''' Configuration passed in must already hold every label, text box, combo box and button placed
    ''' here.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once in the constructor. Every cell built in CreateScreen and GetMainPanel reads its
        ''' control from it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Create Screen (First level of the hierarchy)"
        ''' <summary>
        ''' Stacks two sections: a fixed-height header with title and subtitle rows, and a content
        ''' section holding the main panel. The ids on each part mark header, content and whole
        ''' screen.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            ' The header is fixed at 88 high. Its two 32-high rows plus the column's 10 top and 10
            ' bottom padding account for 84 of that.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From
                {
                    New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
                }
            ' The Id tags this column as the header panel. Its back and fore colors are taken from
            ' MAINFORMSV rather than set per screen.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are indexed by the order they were added. ViewRows(0) and ViewRows(1) below
            ' depend on these AddViewRow calls staying in this order.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title label fills the whole width of the first 32-high row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle goes into row 1, which exists only because the AddViewRow just above
            ' ran after the first one.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' This section is given no height settings, unlike the header, so its size comes from
            ' the ViewSection defaults.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection)
            sections(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel runs on each CreateScreen call, so every call builds a new panel tree
            ' around the same configured controls. Its cell is inset 5 on the left and right.
            sections(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
            ' The sections are passed in list order, index 0 for the header and index 1 for the
            ' content.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function
#End Region

#Region "Create Individual Panels (Highest level of the hierarchy)"

        ''' <summary>
        ''' Builds two fixed-height sections: a 78-high input area with the user name and location
        ''' fields, then a 55-high area holding the separator and the buttons.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim ip As CloudStreet.WinForms.Layout.Panels.Panel
            ' 78 comes from two 29-high rows (58) plus the column's 10 top and 10 bottom padding.
            Dim MainContentPanel As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From
                                       {
                                 New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 78}
                                       }

            ' A fixed 500-wide column. Each row pairs a 125-wide label with an input sized in
            ' percent.
            MainContentPanel(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            ' Each input row is 29 high. The 6 bottom padding on its cells leaves 23 for the label
            ' and the input.
            MainContentPanel(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            MainContentPanel(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UserNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
            MainContentPanel(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UserNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            MainContentPanel(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The location combo box and its label go into row 1, which depends on this AddViewRow
            ' following the user name row.
            MainContentPanel(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CurrentLocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
            MainContentPanel(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CurrentLocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 55 = a 5-high separator row, a 40-high button row and 10 bottom padding.
            MainContentPanel.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' This column has no top padding, so the separator row begins right at the top of this
            ' section.
            MainContentPanel(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            MainContentPanel(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' Unlike every other control here, the separator is created new on each call instead
            ' of coming from the configuration.
            MainContentPanel(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})
            ' In this 40-high row, each button's 10 top padding leaves 30 for the button itself.
            MainContentPanel(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty first cell, placed ahead of the two fixed 100-wide buttons in this row.
            MainContentPanel(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell)
            ' Close has a right padding of 10, which is the gap between it and Save.
            MainContentPanel(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save is added last, so it comes after Cancel in the row and has no right padding of
            ' its own.
            MainContentPanel(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Wraps both sections, in list order, into the panel that CreateScreen places in the
            ' content section.
            ip = New CloudStreet.WinForms.Layout.Panels.Panel(MainContentPanel)
            Return ip

        End Function

#End Region

    End Class

End Namespace
