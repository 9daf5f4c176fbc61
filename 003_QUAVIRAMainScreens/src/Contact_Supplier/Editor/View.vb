Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace Contact_Supplier.Editor
''' <summary>
''' Builds the contact editor layout from the controls in Configuration.Fields; the footer Separator
''' is the only control it creates.
''' </summary>
Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' An 88-high header with title and subtitle, then the content section holding the main panel.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' Each ViewSection added here is a band with its own height, header first and content
        ' second, and the indexes 0 and 1 below rely on that add order.
        Dim columns = New List(Of ViewSection)
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        columns(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Two 32-high rows plus 10 top and 10 bottom padding use 84 of the header's 88.
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        columns.Add(New ViewSection)
        columns(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel is called inside this initializer, so every CreateScreen call builds a new
        ' main panel around the same Fields controls.
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                                   New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                                                               })

        Return New LayoutPanel(columns) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panel
        Dim columns = New List(Of ViewSection)
        ' 405 matches the rows below: eleven default rows of 29 (319), Notes at 66 (385), plus 20
        ' of padding; adding or resizing a row means changing this figure too.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 405})
        ' The column is fixed at 500 wide, leaving 480 inside the padding, of which each label
        ' takes 150.
        columns(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.EmailAddressTextBox_Label, _cfg.Fields.EmailAddressTextBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.FirstNameTextBox_Label, _cfg.Fields.FirstNameTextBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.HomePhoneTextBox_Label, _cfg.Fields.HomePhoneTextBox)
        ' The three check boxes use the same 29-high, two-cell row as the text boxes.
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.IsActiveCheckBox_Label, _cfg.Fields.IsActiveCheckBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.IsKeyContactCheckBox_Label, _cfg.Fields.IsKeyContactCheckBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.IsPOContactCheckBox_Label, _cfg.Fields.IsPOContactCheckBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.LastNameTextBox_Label, _cfg.Fields.LastNameTextBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.MobilePhoneTextBox_Label, _cfg.Fields.MobilePhoneTextBox)
        ' Only Notes gets its own height, 66 instead of the default 29.
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.NotesTextBox_Label, _cfg.Fields.NotesTextBox, height:=66)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.OfficePhoneTextBox_Label, _cfg.Fields.OfficePhoneTextBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.PositionTextBox_Label, _cfg.Fields.PositionTextBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.TitleIDComboBox_Label, _cfg.Fields.TitleIDComboBox)

        ' 5 for the separator, 40 for the buttons and 10 bottom padding add up to the 55 given
        ' here.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' Delete sits alone left of the empty cell, with Cancel and Save right of it; there is no
        ' complete button on this screen.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'Push button to right
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        ' Save is the last cell, so it has no right padding, while the other buttons keep a 10 gap
        ' on their right.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(columns)
    End Function

    ''' <summary>A 29-high row: a 150-wide label, the control, and its 37-wide look-up button if it has one.</summary>
    Private Sub AddRow(column As ViewColumn, label As Control, ctl As Control, Optional button As Control = Nothing, Optional height As Integer = 29)
        ' With the default height of 29 and 6 bottom padding in both cells, the label and control
        ' get 23.
        Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = height}
        row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        row.ViewCells.Add(New ViewCell With {.Control = ctl, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' None of the calls above passes a button, so each row here keeps just its label and
        ' control cells.
        If button IsNot Nothing Then row.ViewCells.Add(New ViewCell With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
        ' Rows are added in call order, which is why the fields appear in the order GetMainPanel
        ' lists them.
        column.AddViewRow(row)
    End Sub

End Class
End Namespace
