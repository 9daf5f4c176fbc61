' Builds the layout panels for tabs of the sales order detail view, each as a tree of ViewSection,
' ViewColumn, ViewRow and ViewCell objects. Every panel reads its controls or reports from the
' shared _cfg.Fields, so _cfg must already be set when any of these functions runs. The dispatch
' grid and history panels set explicit percent or absolute sizes and turn on scrolling with a
' minimum size. The six report panels each wrap one report in a single cell with default sizing.
' Each call builds new layout objects around the same field instances, and indexes such as
' ViewColumns(1) or ViewRows(3) depend on the order of the Add calls before them.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports Telerik.WinControls.UI
Imports QUAVIRA.Main.BusinessObjects
Imports QUAVIRA.Main.Reports
Imports QUAVIRA.Main.Reports.Design

Namespace SalesOrder.Details
  Partial Public Class View

    ''' <summary>
    ''' Lays the dispatch grid over the whole panel: one section, column, row and cell, each sized
    ''' to 100 percent, with 10 padding on the column and 6 below the cell.
    ''' </summary>
    Private Function GetSalesOrderLine_DispatchPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      ' A single section holding the full panel height; views(0) below always refers to it.
      views.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent,
                                        .Height = 100.00})

      views(0).AddViewColumn(
        New ViewColumn() With
        {
          .WidthSizeType = SizeType.Percent,
          .Width = 100.00,
          .Padding = New Padding(10, 10, 10, 10)
         })

      views(0).ViewColumns(0).AddViewRow(
        New ViewRow() With {
          .HeightSizeType = SizeType.Percent,
          .Height = 100.00})

      ' Only cell of the panel; it places the dispatch grid control taken from _cfg.Fields rather
      ' than creating a new one.
      views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {
              .Control = _cfg.Fields.SalesOrderLine_DispatchGrid,
              .WidthSizeType = SizeType.Percent,
              .Width = 100.00,
              .Padding = New Padding(0, 0, 0, 6)
            })

      ' Below 1150 by 200 the panel shows scroll bars instead of squeezing the grid further.
      Return New Panels.Panel(views) With {
        .AutoScrollMinSize = New System.Drawing.Size(1150, 200),
        .AutoScroll = True
      }

    End Function

    ''' <summary>
    ''' Two columns side by side: a fixed 600 wide column of four label and text box rows, and a
    ''' percent column holding one cell with no control.
    ''' </summary>
    Private Function GetHistoryPanel() As Panels.Panel
      Dim views As New List(Of ViewSection)
      views.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent,
                                         .Height = 100.00})
      ' Column 0 is absolute, so its 600 width does not change when the panel is resized.
      views(0).AddViewColumn(New ViewColumn() _
               With {.WidthSizeType = SizeType.Absolute,
              .Width = 600,
              .Padding = New Padding(10, 10, 10, 10)})
      ' Each row is 29 high with the label cell fixed at 150 and its text box sized by percent;
      ' rows are indexed 0 to 3 in the order they are added here.
      views(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                              .Height = 29})
      views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddedTextTextBox_Label,
                                                         .WidthSizeType = SizeType.Absolute,
                                                         .Width = 150,
                                                         .Padding = New Padding(0, 0, 0, 6)})
      views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddedTextTextBox,
                                                         .WidthSizeType = SizeType.Percent,
                                                         .Width = 100,
                                                         .Padding = New Padding(0, 0, 0, 6)})
      ' Inserting or removing a row above shifts the ViewRows indexes used by the ViewCells.Add
      ' calls that follow.
      views(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                              .Height = 29})
      views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConfirmedTextTextBox_Label,
                                                         .WidthSizeType = SizeType.Absolute,
                                                         .Width = 150,
                                                         .Padding = New Padding(0, 0, 0, 6)})
      views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConfirmedTextTextBox,
                                                         .WidthSizeType = SizeType.Percent,
                                                         .Width = 100,
                                                         .Padding = New Padding(0, 0, 0, 6)})
      views(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                              .Height = 29})
      views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CancelledTextTextBox_Label,
                                                         .WidthSizeType = SizeType.Absolute,
                                                         .Width = 150,
                                                         .Padding = New Padding(0, 0, 0, 6)})
      views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CancelledTextTextBox,
                                                         .WidthSizeType = SizeType.Percent,
                                                         .Width = 100,
                                                         .Padding = New Padding(0, 0, 0, 6)})
      views(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                              .Height = 29})
      views(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastUpdatedTextTextBox_Label,
                                                         .WidthSizeType = SizeType.Absolute,
                                                         .Width = 150,
                                                         .Padding = New Padding(0, 0, 0, 6)})
      views(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastUpdatedTextTextBox,
                                                         .WidthSizeType = SizeType.Percent,
                                                         .Width = 100,
                                                         .Padding = New Padding(0, 0, 0, 6)})

      ' Added second, so it is ViewColumns(1); its percent width lets it take the space column 0
      ' does not use.
      views(0).AddViewColumn(New ViewColumn() _
              With {.WidthSizeType = SizeType.Percent,
              .Width = 100,
              .Padding = New Padding(10, 10, 10, 10)})
      views(0).ViewColumns(1).AddViewRow(
              New ViewRow() With {.HeightSizeType = SizeType.Percent,
              .Height = 100.00})
      ' No Control is assigned, so this cell only occupies the right side of the panel.
      views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
              New ViewCell() With {.WidthSizeType = SizeType.Percent,
              .Width = 100.00})

      ' Scroll bars appear once the panel is smaller than 1150 by 447.
      Return New Panels.Panel(views) With {
        .AutoScrollMinSize = New System.Drawing.Size(1150, 447),
        .AutoScroll = True
      }
    End Function

    ''' <summary>
    ''' Report panel shape shared by all six report functions: default section and column, one row
    ''' whose ViewCells list is given directly with one cell holding a report through Report instead
    ''' of Control.
    ''' </summary>
    Private Function GetSalesOrder_DispatchReportReportPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      views.Add(New ViewSection())
      views(0).AddViewColumn(New ViewColumn())

      ' Here the row's ViewCells list is set inside the initializer, whereas the earlier panels
      ' add cells with ViewCells.Add after AddViewRow.
      views(0).
        ViewColumns(0).
        AddViewRow(
          New ViewRow() With
          {
            .ViewCells = New List(Of ViewCell) From
            {
              New ViewCell() With
              {
                .Report = _cfg.Fields.SalesOrder_DispatchReport_TabReport
              }
             }
           })

      ' No AutoScroll or minimum size is set, so the layout defaults apply.
      Return New Panels.Panel(views)
    End Function

    ''' <summary>
    ''' Same single cell layout, showing the pick list report field.
    ''' </summary>
    Private Function GetSalesOrder_PickListReportReportPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      views.Add(New ViewSection())
      views(0).AddViewColumn(New ViewColumn())

      views(0).
        ViewColumns(0).
        AddViewRow(
          New ViewRow() With
          {
            .ViewCells = New List(Of ViewCell) From
            {
              New ViewCell() With
              {
                .Report = _cfg.Fields.SalesOrder_PickListReport_TabReport
              }
             }
           })

      Return New Panels.Panel(views)
    End Function

    ''' <summary>
    ''' Same single cell layout, showing the SalesOrder_VCISOrderReport_TabReport field.
    ''' </summary>
    Private Function GetSalesOrder_VCISOrderReportReportPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      views.Add(New ViewSection())
      views(0).AddViewColumn(New ViewColumn())

      views(0).
        ViewColumns(0).
        AddViewRow(
          New ViewRow() With
          {
            .ViewCells = New List(Of ViewCell) From
            {
              New ViewCell() With
              {
                .Report = _cfg.Fields.SalesOrder_VCISOrderReport_TabReport
              }
             }
           })

      Return New Panels.Panel(views)
    End Function

    ''' <summary>
    ''' Same single cell layout, showing the tasting notes gift report field.
    ''' </summary>
    Private Function GetSalesOrder_TastingNotesGiftReportReportPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      views.Add(New ViewSection())
      views(0).AddViewColumn(New ViewColumn())

      views(0).
        ViewColumns(0).
        AddViewRow(
          New ViewRow() With
          {
            .ViewCells = New List(Of ViewCell) From
            {
              New ViewCell() With
              {
                .Report = _cfg.Fields.SalesOrder_TastingNotesGiftReport_TabReport
              }
             }
           })

      Return New Panels.Panel(views)
    End Function

    ''' <summary>
    ''' Same single cell layout, showing the tasting notes report field.
    ''' </summary>
    Private Function GetSalesOrder_TastingNotesReportReportPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      views.Add(New ViewSection())
      views(0).AddViewColumn(New ViewColumn())

      views(0).
        ViewColumns(0).
        AddViewRow(
          New ViewRow() With
          {
            .ViewCells = New List(Of ViewCell) From
            {
              New ViewCell() With
              {
                .Report = _cfg.Fields.SalesOrder_TastingNotesReport_TabReport
              }
             }
           })

      Return New Panels.Panel(views)
    End Function

    ''' <summary>
    ''' Same single cell layout, showing the sales order report field.
    ''' </summary>
    Private Function GetSalesOrderReportReportPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      views.Add(New ViewSection())
      views(0).AddViewColumn(New ViewColumn())

      views(0).
        ViewColumns(0).
        AddViewRow(
          New ViewRow() With
          {
            .ViewCells = New List(Of ViewCell) From
            {
              New ViewCell() With
              {
                .Report = _cfg.Fields.SalesOrderReport_TabReport
              }
             }
           })

      Return New Panels.Panel(views)
    End Function

    ''' <summary>
    ''' Same single cell layout, showing the broking report field.
    ''' </summary>
    Private Function GetSalesOrder_BrokingReportReportPanel() As Panels.Panel

      Dim views As New List(Of ViewSection)

      views.Add(New ViewSection())
      views(0).AddViewColumn(New ViewColumn())

      views(0).
        ViewColumns(0).
        AddViewRow(
          New ViewRow() With
          {
            .ViewCells = New List(Of ViewCell) From
            {
              New ViewCell() With
              {
                .Report = _cfg.Fields.SalesOrder_BrokingReport_TabReport
              }
             }
           })

      Return New Panels.Panel(views)
    End Function

  End Class
End Namespace
