' Builds the editor screen as a tree of layout sections, columns, rows and cells, placing controls
' that the supplied configuration already holds in its Fields. CreateScreen is the entry point: it
' lays out a fixed-height header with a title and a subtitle, then a content section whose single
' cell is filled by GetMainPanel. GetMainPanel builds a fixed-width form of label and input rows,
' followed by a separator and a row of three buttons. The configuration is the only state the two
' methods share, so its Fields must be populated before CreateScreen runs.
Option Explicit On
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace BrokingBondedStock.Editor
Public Class View

    ''' <summary>
    ''' Source of every placed control except the separator; it is read on each CreateScreen call.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Sections are appended in order and then addressed by index, so columns(0) is the header and
    ''' columns(1) the content; adding a section between them would shift those indexes.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        'SCREEN PANEL

        Dim columns = New List(Of ViewSection)

        ' The header height of 88 fits its contents: two 32-high rows plus 10 top and 10 bottom
        ' padding give 84, leaving 4 spare.
        columns.Add(New ViewSection() With
                    {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 88
                    })
        ' The header column carries the shared header id and takes its colours from MAINFORMSV
        ' rather than from fixed values.
        columns(0).AddViewColumn(New ViewColumn() With
                    {
                        .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                    })

        'HEADER PANEL TITLE
        columns(0).ViewColumns(0).AddViewRow(New ViewRow() With
                    {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                    })

        ' ViewRows(0) refers to the row added just above, because row indexes follow the order of
        ' AddViewRow calls; the title row must therefore be added before the subtitle row.
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                    {
                        .Control = _cfg.Fields.HeaderPanelTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    })

        'HEADER PANEL SUB TITLE
        columns(0).ViewColumns(0).AddViewRow(New ViewRow() With
                     {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 32
                     })


        ' ViewRows(1) is the subtitle row, and each header label is the only cell in its row, at
        ' 100 percent width.
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                    {
                        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    })

        columns.Add(New ViewSection())
        columns(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel runs once per CreateScreen call, so the form panel is rebuilt for each
        ' screen; the 5-pixel side padding insets it within the content column.
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}}})

        ' The outer panel carries the screen id, while the header and content columns carry the
        ' ids set above.
        Return New LayoutPanel(columns) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ' MAIN PAGE

    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

        ' The same indexing rule applies here: columns(0) is the form section and columns(1) the
        ' buttons section, and ViewRows(0) to ViewRows(8) follow the order of the AddViewRow
        ' calls, so inserting a row means renumbering every later ViewRows index.
        Dim columns = New List(Of ViewSection)
        'SELECTION PANEL
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 372})
        ' The form section is 372 high because its rows add up exactly: eight 29-high rows give
        ' 232, the notes row adds 120 for 352, and 10 top plus 10 bottom padding make 372. Any new
        ' row needs this height raised by the new row's height.
        columns(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

        'Getting Client ID Label and Client ID Combo Box Next to It
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each input row follows one pattern: a 150-wide label, then an input at 100 percent
        ' width, with 6 pixels of bottom padding on every cell spacing the 29-high rows apart.
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})
        ' The 37-wide button uses 6 pixels of left padding to keep a gap between itself and the
        ' selector.
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Button, .Padding = New Padding(6, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 37})

        'GETTING PRODUCT ID LABEL AND PRODUCT ID COMBO BOX NEXT TO IT
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductIDComboBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductIDComboBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

        'GETTING LOCATION  LABEL AND LOCATION COMBO BOX NEXT TO IT
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        columns(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

        'GETTING SALES ORDER LINE TEXT AND SALES ORDER LINE TEXTBOX 
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Row 3 is the only row with two inputs. It holds the label, the first text box at 100
        ' percent, an empty 6-wide spacer cell, a second text box also at 100 percent, and a
        ' 37-wide button that repeats the button pattern of row 0.
        columns(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLineNoTextTextBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLineNoTextTextBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})


        'GETTING ROTATION NO TEXTBOX AND GET ROTATION BUTTON
        columns(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 6})
        columns(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RotationNoTextBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})
        columns(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditSalesOrderLine_RotationNoButton, .Padding = New Padding(6, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 37})


        'GETTING ITEM QTY  LABEL AND ITEM QTY TEXTBOX NEXT TO IT
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        columns(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemQtyTextBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemQtyTextBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

        'GETTING ITEM PRICE EXC VAT  LABEL AND ITEM PRICE EXC VAT  TEXTBOX NEXT TO IT
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        columns(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemPriceExcVATTextBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemPriceExcVATTextBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

        'GETTING COMMISION EXC VAT  LABEL AND COMMISION EXC VAT  TEXTBOX NEXT TO IT
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        columns(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CommissionExcVATTextBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CommissionExcVATTextBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

        'GETTING BATCH SIZE  LABEL AND BATCH SIZE  TEXTBOX NEXT TO IT
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        columns(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BatchSizeTextBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BatchSizeTextBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

        'GETTING NOTES LABEL AND NOTES TEXTBOX NEXT TO IT
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 120})
        ' The notes row is the only row taller than 29, and the 372 section height already
        ' accounts for its 120.
        columns(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 150})
        columns(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Percent, .Width = 100})

        'BUTTONS PANEL
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        ' The buttons section is 55 high: the 5-high separator row and the 40-high button row give
        ' 45, plus 10 bottom padding.
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

        'SEPARATOR
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5}) 'MAIN ROW 0
        ' The separator is created here on each call rather than taken from the configuration,
        ' which makes it the only control this view constructs.
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})

        'ADD DETAILS ROW
        columns(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40}) ' MAIN ROW 1       
        ' This cell has no control and no size set, and it takes the first position in the row,
        ' ahead of the three 100-wide buttons.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())


        'ADD MAIN CANCEL, DELETE AND SAVE BUTTON
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .Padding = New Padding(0, 10, 10, 0), .WidthSizeType = SizeType.Absolute, .Width = 100})
        ' Cell order sets the button order of Delete, Cancel, Save; the last button drops the
        ' 10-pixel right padding the other two use as a gap.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .Padding = New Padding(0, 10, 10, 0), .WidthSizeType = SizeType.Absolute, .Width = 100})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .Padding = New Padding(0, 10, 0, 0), .WidthSizeType = SizeType.Absolute, .Width = 100})

        ' The panel is returned without an id, unlike the screen panel, and CreateScreen places it
        ' into the content cell.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(columns)

    End Function

End Class
End Namespace
