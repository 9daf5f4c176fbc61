' Builds the product price editor screen as a nested layout of sections, columns, rows and cells,
' with each cell holding a control from the configuration's Fields. CreateScreen lays out a
' fixed-height header section with a title and a subtitle. Below it sits a content section whose
' single cell hosts the panel that GetMainPanel builds. That inner panel stacks three
' label-and-textbox rows above a separator and a row of buttons. Cells are placed into rows by
' index right after each AddViewRow call, so the order of those calls decides where each control
' lands.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace ProductPrice.Editor
Public Class View

#Region "Vars"
    ''' <summary>
    ''' Configuration that supplies every control placed in the layout; it is set once by the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Public Interface"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel
        ' The header section is fixed at 88 pixels, which holds two 32-pixel rows plus 10 pixels
        ' of top and bottom column padding: 32 + 32 + 20 = 84, leaving 4 spare.
        Dim sections = New List (Of ViewSection) _
        From { _
         New ViewSection With _
         { _
          .HeightSizeType = SizeType.Absolute, _
          .Height = 88 _
         } _
        }
        ' The header column is tagged with the header panel Id and takes its colours from
        ' MAINFORMSV.
        sections (0).AddViewColumn (New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding (10, 10, 10, 10)})
        sections (0).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' ViewRows(0) exists only after the AddViewRow call above, so each row must be added
        ' before its cell is placed by index.
        sections (0).ViewColumns (0).ViewRows (0).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections (0).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections (0).ViewColumns (0).ViewRows (1).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' No height is set for the content section, unlike the header, so it takes ViewSection's
        ' default sizing.
        sections.Add (New ViewSection)
        sections (1).AddViewColumn (New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' The cell list is assigned directly here instead of through ViewCells.Add. GetMainPanel
        ' runs inside this initializer, so every CreateScreen call builds a fresh inner panel.
        sections (1).ViewColumns (0).AddViewRow (New ViewRow With {.ViewCells = New List (Of ViewCell) _
            From {New ViewCell With { _
                   .Control = GetMainPanel (), _
                   .Padding = New Padding (5, 0, 5, 0) _
                  } _
        } _
       })
        ' The assembled sections become the screen panel, tagged with the screen panel Id.
        Return New LayoutPanel (sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panel
        ' The form section is 107 pixels: three 29-pixel rows (87) plus 10 pixels of top and 10 of
        ' bottom column padding.
        Dim sections = New List (Of ViewSection) _
       From { _
        New ViewSection With _
        { _
          .HeightSizeType = SizeType.Absolute, _
          .Height = 107 _
        } _
       }
        ' The column is fixed at 500 pixels. Each label cell takes a fixed 100 of that, and the
        ' percent-width textbox beside it shares the rest of the padded width.
        sections (0).AddViewColumn (New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding (10, 10, 10, 10)})
        sections (0).ViewColumns (0).AddViewRow (New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' A bottom padding of 6 on every cell in these rows keeps the stacked fields apart.
        sections (0).ViewColumns (0).ViewRows (0).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.ClientTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding (0, 0, 0, 6)})
        sections (0).ViewColumns (0).ViewRows (0).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.ClientTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding (0, 0, 0, 6)})
        sections (0).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections (0).ViewColumns (0).ViewRows (1).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.StockTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding (0, 0, 0, 6)})
        sections (0).ViewColumns (0).ViewRows (1).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.StockTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding (0, 0, 0, 6)})
        sections (0).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections (0).ViewColumns (0).ViewRows (2).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.ItemPriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding (0, 0, 0, 6)})
        sections (0).ViewColumns (0).ViewRows (2).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.ItemPriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding (0, 0, 0, 6)})
        ' The button section is 55 pixels: a 5-pixel separator row, a 40-pixel button row, and 10
        ' pixels of bottom column padding.
        sections.Add (New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        sections (1).AddViewColumn (New ViewColumn With {.Padding = New Padding (5, 0, 5, 10)})
        sections (1).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        sections (1).ViewColumns (0).ViewRows (0).ViewCells.Add (New ViewCell With {.Control = New Separator})
        sections (1).ViewColumns (0).AddViewRow (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This leading cell holds no control and has no width set; the three 100-pixel buttons
        ' follow it in the order Delete, Cancel, Save.
        sections (1).ViewColumns (0).ViewRows (1).ViewCells.Add (New ViewCell)
        sections (1).ViewColumns (0).ViewRows (1).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding (0, 10, 10, 0)})
        sections (1).ViewColumns (0).ViewRows (1).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding (0, 10, 10, 0)})
        ' Save has no right padding, while Delete and Cancel each keep 10 pixels on their right.
        sections (1).ViewColumns (0).ViewRows (1).ViewCells.Add (New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding (0, 10, 0, 0)})
        Return New Panel (sections, Nothing, Nothing)
    End Function

#End Region

End Class
End Namespace
