Imports CloudStreet.Reporting.Sections

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>A row of a grid as both renderers lay it out: a group title or a data row.</summary>
    Friend Class GridRow
        Friend GroupText As String
        Friend Row As DataRow
    End Class

    Friend Module GridRows

        ''' <summary>The rows in data order; with a group column a title row ("Header: value") heads each run of equal group values.</summary>
        Friend Function Layout(grid As GridSection) As List(Of GridRow)
            Dim rows As New List(Of GridRow)
            If grid.Data Is Nothing Then Return rows
            Dim group = grid.GroupColumn
            Dim hasGroup = group IsNot Nothing AndAlso grid.Data.Columns.Contains(group.FieldName)
            Dim last As String = Nothing
            For Each r As DataRow In grid.Data.Rows
                If r.RowState = DataRowState.Deleted Then Continue For
                If hasGroup Then
                    Dim text = ReportValues.FormatValue(r(group.FieldName), group.Format)
                    If Not String.IsNullOrEmpty(group.Header) Then text = group.Header & ": " & text
                    If rows.Count = 0 OrElse text <> last Then rows.Add(New GridRow With {.GroupText = text})
                    last = text
                End If
                rows.Add(New GridRow With {.Row = r})
            Next
            Return rows
        End Function

        Friend Function HasTotals(grid As GridSection) As Boolean
            Return grid.Columns.Any(Function(c) c.Summary <> SummaryKind.None)
        End Function

        ''' <summary>The raw value of a cell: the field's value, the fixed text, or Nothing.</summary>
        Friend Function CellValue(col As GridColumn, row As DataRow) As Object
            Select Case col.Kind
                Case GridColumn.Kinds.StaticText : Return col.StaticText
                Case GridColumn.Kinds.BlankCheckbox : Return Nothing
            End Select
            If col.FieldName Is Nothing OrElse Not row.Table.Columns.Contains(col.FieldName) Then Return Nothing
            Dim v = row(col.FieldName)
            If IsDBNull(v) Then Return Nothing
            Return v
        End Function

        Friend Function CellText(col As GridColumn, row As DataRow) As String
            Dim v = CellValue(col, row)
            If col.IsYesNo AndAlso v IsNot Nothing AndAlso Not TypeOf v Is Boolean AndAlso IsNumeric(v) Then v = (CDec(v) <> 0)
            Return ReportValues.FormatValue(v, col.Format)
        End Function

        ''' <summary>The total of a column over the data rows: the sum of its numbers, or the count of its non-blank values.</summary>
        Friend Function Total(grid As GridSection, col As GridColumn) As Object
            If grid.Data Is Nothing Then Return Nothing
            Dim sum As Decimal = 0
            Dim count As Integer = 0
            For Each r As DataRow In grid.Data.Rows
                If r.RowState = DataRowState.Deleted Then Continue For
                Dim v = CellValue(col, r)
                If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then Continue For
                count += 1
                If ReportValues.IsNumber(v) Then sum += Convert.ToDecimal(v)
            Next
            Return If(col.Summary = SummaryKind.Count, CObj(count), CObj(sum))
        End Function

        ''' <summary>
        ''' Column widths in points across the page width: given widths are pixels (0.75 pt); columns without one
        ''' share what is left; the whole is then scaled to the page width.
        ''' </summary>
        Friend Function Widths(grid As GridSection, pageWidth As Double) As Double()
            Dim sized = grid.Columns.Where(Function(c) c.Width.HasValue AndAlso c.Width.Value > 0).ToList()
            Dim fixedWidth = sized.Sum(Function(c) c.Width.Value * 0.75)
            Dim free = grid.Columns.Count - sized.Count
            Dim share = If(free > 0, Math.Max(40.0, (pageWidth - fixedWidth) / free), 0.0)
            Dim points = grid.Columns.Select(Function(c) If(c.Width.HasValue AndAlso c.Width.Value > 0, c.Width.Value * 0.75, share)).ToArray()
            Dim scale = pageWidth / points.Sum()
            Return points.Select(Function(w) w * scale).ToArray()
        End Function
    End Module
End Namespace
