Imports CloudStreet.WinForms.Layout.Views

Namespace CloudStreet.WinForms.Layout.Panels

  ''' <summary>Turns ViewSections, ViewColumns, ViewRows and ViewCells into nested tables.</summary>
  Friend Module LayoutBuilder

    Friend Sub Build(target As LayoutPanel, sections As List(Of ViewSection))
      target.SuspendLayout()
      target.ColumnCount = 1
      target.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
      target.RowCount = sections.Count
      For s = 0 To sections.Count - 1
        Dim section = sections(s)
        target.RowStyles.Add(New RowStyle(section.HeightSizeType, section.Height))
        Dim sectionPanel As New LayoutPanel With {.Padding = section.Padding, .RowCount = 1, .ColumnCount = section.ViewColumns.Count}
        sectionPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        For c = 0 To section.ViewColumns.Count - 1
          Dim column = section.ViewColumns(c)
          sectionPanel.ColumnStyles.Add(New ColumnStyle(column.WidthSizeType, column.Width))
          Dim columnPanel = BuildColumn(column)
          column.SectionPanel = sectionPanel
          column.ColumnIndex = c
          column.LaidOutWidth = column.Width
          columnPanel.Visible = (column.Width > 0)
          sectionPanel.Controls.Add(columnPanel, c, 0)
        Next
        FillColumns(sectionPanel)
        target.Controls.Add(sectionPanel, 0, s)
      Next
      FillRows(target)
      target.ResumeLayout()
    End Sub

    Private Function BuildColumn(column As ViewColumn) As LayoutPanel
      Dim columnPanel As New LayoutPanel With {.Id = column.Id, .ViewColumn = column, .Padding = column.Padding,
                                               .ColumnCount = 1, .RowCount = column.ViewRows.Count}
      If Not column.BackColor.IsEmpty Then columnPanel.BackColor = column.BackColor
      If Not column.ForeColor.IsEmpty Then columnPanel.ForeColor = column.ForeColor
      columnPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
      For r = 0 To column.ViewRows.Count - 1
        Dim row = column.ViewRows(r)
        columnPanel.RowStyles.Add(New RowStyle(row.HeightSizeType, row.Height))
        Dim rowPanel As New LayoutPanel With {.Id = row.Id, .Padding = row.Padding, .RowCount = 1, .ColumnCount = Math.Max(1, row.ViewCells.Count)}
        rowPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        For i = 0 To row.ViewCells.Count - 1
          Dim cell = row.ViewCells(i)
          rowPanel.ColumnStyles.Add(New ColumnStyle(cell.WidthSizeType, cell.Width))
          Dim control = If(cell.Control, If(TryCast(cell.Report, Control), ReportViewer.ForReport(cell.Report)))
          If control Is Nothing Then Continue For
          control.Margin = cell.Padding
          control.Dock = DockStyle.Fill
          rowPanel.Controls.Add(control, i, 0)
          ApplyNested(control)
        Next
        FillColumns(rowPanel)
        columnPanel.Controls.Add(rowPanel, 0, r)
      Next
      FillRows(columnPanel)
      Return columnPanel
    End Function

    ''' <summary>
    ''' A table whose rows all have fixed heights would stretch its last row over the room left; an empty
    ''' row that takes that room keeps the fixed rows as they were laid out.
    ''' </summary>
    Private Sub FillRows(table As TableLayoutPanel)
      If table.RowStyles.Count = 0 OrElse table.RowStyles.Cast(Of RowStyle).Any(Function(r) r.SizeType = SizeType.Percent) Then Exit Sub
      table.RowCount += 1
      table.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
    End Sub

    ''' <summary>The same for a table whose columns all have fixed widths.</summary>
    Private Sub FillColumns(table As TableLayoutPanel)
      If table.ColumnStyles.Count = 0 OrElse table.ColumnStyles.Cast(Of ColumnStyle).Any(Function(c) c.SizeType = SizeType.Percent) Then Exit Sub
      table.ColumnCount += 1
      table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    End Sub

    ''' <summary>
    ''' The height the fixed parts of a layout need: fixed sections at their height, other sections as tall as
    ''' their tallest column's fixed rows, with the paddings.
    ''' </summary>
    Friend Function FixedHeight(sections As List(Of ViewSection)) As Single
      Dim total As Single = 0
      For Each section In sections
        If section.HeightSizeType = SizeType.Absolute Then
          total += section.Height
        Else
          Dim tallest As Single = 0
          For Each column In section.ViewColumns
            Dim rows = column.ViewRows.Where(Function(r) r.HeightSizeType = SizeType.Absolute).Sum(Function(r) r.Height)
            tallest = Math.Max(tallest, rows + column.Padding.Vertical)
          Next
          total += tallest + section.Padding.Vertical
        End If
      Next
      Return total
    End Function

    ''' <summary>Lays out the panels a cell holds, also those inside a control such as a tab dock.</summary>
    Friend Sub ApplyNested(control As Control)
      If TypeOf control Is Panel Then
        DirectCast(control, Panel).ApplySectionColumnsRowsCells()
      ElseIf TypeOf control Is LayoutPanel Then
        DirectCast(control, LayoutPanel).ApplySectionColumnsRowsCells()
      End If
      For Each child As Control In control.Controls
        ApplyNested(child)
      Next
    End Sub

  End Module

End Namespace
