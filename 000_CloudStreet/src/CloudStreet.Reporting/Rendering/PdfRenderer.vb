Imports System.Drawing
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.Sections
Imports MigraDocCore.DocumentObjectModel
Imports MigraDocCore.DocumentObjectModel.MigraDoc.DocumentObjectModel.Shapes
Imports MigraDocCore.DocumentObjectModel.Shapes
Imports MigraDocCore.DocumentObjectModel.Shapes.Charts
Imports MigraDocCore.DocumentObjectModel.Tables
Imports MigraDocCore.Rendering
Imports MDColor = MigraDocCore.DocumentObjectModel.Color

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>Renders a CloudStreetReport to PDF with MigraDocCore (A4, portrait or landscape).</summary>
    Friend Module PdfRenderer

        ''' <summary>
        ''' Left and right page margins in points; the body width is the page width less twice this,
        ''' e.g. portrait 595.28 - 72 = 523.28 pt.
        ''' </summary>
        Private Const MARGIN_SIDE As Double = 36
        ''' <summary>
        ''' Distance of the header and footer from the page edge, also the base of the top and
        ''' bottom margins.
        ''' </summary>
        Private Const MARGIN_EDGE As Double = 28
        ''' <summary>
        ''' Chosen once by Prepare and kept for later renders; Nothing until the first render.
        ''' </summary>
        Private _fontName As String

        ''' <summary>
        ''' Builds one MigraDoc section, measures and adds the header and footer, adds every report
        ''' item in order, then lays out and saves the PDF into a byte array.
        ''' </summary>
        Friend Function Render(report As CloudStreetReport) As Byte()
            ' Has to run before the Normal style is set, since that reads _fontName, and before
            ' any logo image is added.
            Prepare()
            Dim doc As New Document()
            doc.Info.Title = If(report.Header?.TitleText, "")
            Dim normal = doc.Styles(StyleNames.Normal)
            normal.Font.Name = _fontName
            normal.Font.Size = 9

            Dim landscape = report.PageType = PageTypes.A4_Landscape
            ' A4 in points: 595.28 wide portrait, 841.89 wide landscape.
            Dim pageWidth = If(landscape, 841.89, 595.28)
            Dim bodyWidth = pageWidth - 2 * MARGIN_SIDE

            Dim sec = doc.AddSection()
            With sec.PageSetup
                .PageFormat = PageFormat.A4
                .Orientation = If(landscape, Orientation.Landscape, Orientation.Portrait)
                .LeftMargin = Unit.FromPoint(MARGIN_SIDE)
                .RightMargin = Unit.FromPoint(MARGIN_SIDE)
                .HeaderDistance = Unit.FromPoint(MARGIN_EDGE)
                .FooterDistance = Unit.FromPoint(MARGIN_EDGE)
                ' AddHeader both builds the header and returns its height, so the body starts
                ' below it; e.g. a header of 60 pt gives a top margin of 28 + 60 + 12 = 100 pt.
                .TopMargin = Unit.FromPoint(MARGIN_EDGE + AddHeader(sec, report.Header, bodyWidth) + 12)
                ' With a one-line footer AddFooter returns 1 * 9 + 6 = 15, so the bottom margin is
                ' 28 + 15 + 12 = 55 pt; with no footer it is 40 pt.
                .BottomMargin = Unit.FromPoint(MARGIN_EDGE + AddFooter(sec, report.Footer, bodyWidth) + 12)
            End With

            ' The section type picks the drawing routine; a section of any other type adds
            ' nothing, but its spacer is still added below.
            For Each item In report.Items
                Dim s = item.Section
                If TypeOf s Is GridSection Then
                    AddGrid(sec, DirectCast(s, GridSection), bodyWidth)
                ElseIf TypeOf s Is ListSection Then
                    AddList(sec, DirectCast(s, ListSection), bodyWidth)
                ElseIf TypeOf s Is TextSection Then
                    AddText(sec, DirectCast(s, TextSection))
                ElseIf TypeOf s Is VerticalSpacerSection Then
                    Dim p = sec.AddParagraph()
                    ' A spacer section is an empty paragraph whose space-after equals the
                    ' requested height.
                    p.Format.SpaceAfter = Unit.FromPoint(DirectCast(s, VerticalSpacerSection).Height)
                ElseIf TypeOf s Is FilterListSection Then
                    AddFilters(sec, DirectCast(s, FilterListSection), bodyWidth)
                ElseIf TypeOf s Is LinearChartSection Then
                    AddChart(sec, DirectCast(s, LinearChartSection), bodyWidth)
                End If
                ' The space named for the item follows its section; zero or less adds no
                ' paragraph.
                Dim space = ReportValues.SpacerPoints(item.SpacerName)
                If space > 0 Then sec.AddParagraph().Format.SpaceAfter = Unit.FromPoint(space)
            Next

            ' WinAnsi text (Western European, £ and €): the text stays readable in the file.
            Dim renderer As New PdfDocumentRenderer(False) With {.Document = doc}
            ' Lays out the pages; PdfDocument holds the result only after this call.
            renderer.RenderDocument()
            Using ms As New System.IO.MemoryStream()
                ' The False argument leaves the stream open; its bytes are then copied out.
                renderer.PdfDocument.Save(ms, False)
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>Image support for logos and a font family that the machine has.</summary>
        Private Sub Prepare()
            ' The image implementation is shared by the library, so it is set only when no
            ' implementation is present yet.
            If ImageSource.ImageSourceImpl Is Nothing Then
                ImageSource.ImageSourceImpl = New PdfSharpCore.Utils.ImageSharpImageSource(Of SixLabors.ImageSharp.PixelFormats.Rgba32)()
            End If
            If _fontName Is Nothing Then
                ' With NullIfFontNotFound the probe returns Nothing instead of a substitute, so
                ' the families are tried in order and the first one installed wins; if none is,
                ' the resolver's default name is used.
                Dim probe As New PdfSharpCore.Utils.FontResolver() With {.NullIfFontNotFound = True}
                _fontName = {"Arial", "Liberation Sans", "DejaVu Sans"}.FirstOrDefault(Function(f) probe.ResolveTypeface(f, False, False) IsNot Nothing)
                If _fontName Is Nothing Then _fontName = probe.DefaultFontName
            End If
        End Sub

        Private Function ToColour(c As System.Drawing.Color) As MDColor
            ' The alpha channel is kept, so a transparent System.Drawing colour stays transparent.
            Return New MDColor(c.A, c.R, c.G, c.B)
        End Function

        ''' <summary>
        ''' No alignment gives the fallback; Centre equals Center and maps to Center, anything else
        ''' not Right or Center to Left.
        ''' </summary>
        Private Function ToAlign(a As AlignmentH?, Optional fallback As ParagraphAlignment = ParagraphAlignment.Left) As ParagraphAlignment
            If Not a.HasValue Then Return fallback
            Select Case a.Value
                Case AlignmentH.Right : Return ParagraphAlignment.Right
                Case AlignmentH.Center : Return ParagraphAlignment.Center
                Case Else : Return ParagraphAlignment.Left
            End Select
        End Function

        ''' <summary>Adds text with its line breaks kept.</summary>
        Private Sub AddLines(p As Paragraph, text As String)
            ' CRLF and lone CR become LF before splitting, so "a" CRLF CRLF "b" gives "a", "",
            ' "b": text a, two line breaks, text b; Nothing gives no text.
            Dim lines = If(text, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
            For i = 0 To lines.Length - 1
                If i > 0 Then p.AddLineBreak()
                If lines(i) <> "" Then p.AddText(lines(i))
            Next
        End Sub

        Private Function LineCount(text As String) As Integer
            ' Used only for height estimates: empty or Nothing counts 0 lines, "a" CRLF "b" counts
            ' 2.
            If String.IsNullOrEmpty(text) Then Return 0
            Return text.Replace(vbCrLf, vbLf).Split(ControlChars.Lf).Length
        End Function

        ''' <summary>Logo, title and subtitle, "Page x of y"; address (left) and contact (right) below; a separator line.
        ''' Returns the height it takes.</summary>
        Private Function AddHeader(sec As Section, h As HeaderProperties, width As Double) As Double
            If h Is Nothing Then Return 0
            ' The smaller of 40% of the body and LeftColumnWidth pixels at 0.75 pt plus 40; the
            ' default 200 px gives 190 pt, and in portrait 40% is 209.3, so 190 is used.
            Dim leftWidth = Math.Min(width * 0.4, If(h.LeftColumnWidth, 200) * 0.75 + 40)
            ' In portrait 30% of 523.28 is 156.98 pt, below 170, so the middle (title) column gets
            ' 523.28 - 190 - 156.98 = 176.3 pt.
            Dim rightWidth = Math.Min(width * 0.3, 170.0)
            Dim t = sec.Headers.Primary.AddTable()
            t.AddColumn(Unit.FromPoint(leftWidth))
            t.AddColumn(Unit.FromPoint(width - leftWidth - rightWidth))
            t.AddColumn(Unit.FromPoint(rightWidth))

            ' First row: logo left, title and subtitle centred, page numbers right.
            Dim top = t.AddRow()
            Dim logoHeight As Double = 0
            If h.Logo IsNot Nothing Then
                Dim bytes As Byte()
                Using ms As New System.IO.MemoryStream()
                    ' The image is re-encoded as PNG bytes, which the lambda below hands to
                    ' MigraDoc.
                    h.Logo.Save(ms, Imaging.ImageFormat.Png)
                    bytes = ms.ToArray()
                End Using
                ' A scale factor of zero or less counts as 1.
                Dim scale = If(h.LogoScaleFactor > 0, CDbl(h.LogoScaleFactor), 1.0)
                ' Pixels times scale at 0.75 pt each, no wider than the left column less 6 pt.
                Dim w = Math.Min(h.Logo.Width * scale * 0.75, leftWidth - 6)
                ' Height follows the aspect ratio; Math.Max avoids dividing by a zero width.
                logoHeight = w * h.Logo.Height / Math.Max(1, h.Logo.Width)
                ' A logo taller than 70 pt is shrunk to 70 keeping its ratio: a 400 x 200 px logo
                ' gives w = min(300, 184) = 184, height 92, so w becomes 140 and height 70.
                If logoHeight > 70 Then
                    w = w * 70 / logoHeight
                    logoHeight = 70
                End If
                Dim img = top.Cells(0).AddImage(ImageSource.FromBinary("logo.png", Function() bytes, 100))
                ' Only the width is set, so the height follows the aspect ratio.
                img.LockAspectRatio = True
                img.Width = Unit.FromPoint(w)
            End If

            ' Default title 13 pt and subtitle 10 pt, also used in the height estimate below.
            Dim titleSize = If(h.TitleFontSize, 13)
            Dim subSize = If(h.SubTitleFontSize, 10)
            Dim title = top.Cells(1).AddParagraph()
            title.Format.Alignment = ParagraphAlignment.Center
            title.Format.Font.Bold = True
            title.Format.Font.Size = Unit.FromPoint(titleSize)
            AddLines(title, h.TitleText)
            If Not String.IsNullOrEmpty(h.SubTitleText) Then
                Dim subTitle = top.Cells(1).AddParagraph()
                subTitle.Format.Alignment = ParagraphAlignment.Center
                subTitle.Format.Font.Size = Unit.FromPoint(subSize)
                AddLines(subTitle, h.SubTitleText)
            End If
            Dim page = top.Cells(2).AddParagraph()
            page.Format.Alignment = ParagraphAlignment.Right
            page.Format.Font.Size = 8
            page.AddText("Page ")
            ' These fields are filled in per page when the document is rendered.
            page.AddPageField()
            page.AddText(" of ")
            page.AddNumPagesField()

            Dim textHeight = titleSize * 1.3 * Math.Max(1, LineCount(h.TitleText)) + If(String.IsNullOrEmpty(h.SubTitleText), 0, subSize * 1.3 * LineCount(h.SubTitleText))
            ' The first row is as tall as the taller of logo and text.
            Dim height = Math.Max(logoHeight, textHeight)

            ' A second row is added only when either block has text; the middle column stays
            ' empty.
            If Not String.IsNullOrEmpty(h.LeftText) OrElse Not String.IsNullOrEmpty(h.RightText) Then
                Dim blocks = t.AddRow()
                blocks.TopPadding = Unit.FromPoint(4)
                Dim leftSize = If(h.LeftFontSize, 9)
                Dim rightSize = If(h.RightFontSize, 9)
                Dim left = blocks.Cells(0).AddParagraph()
                left.Format.Font.Size = Unit.FromPoint(leftSize)
                AddLines(left, h.LeftText)
                Dim right = blocks.Cells(2).AddParagraph()
                right.Format.Font.Size = Unit.FromPoint(rightSize)
                right.Format.Alignment = ParagraphAlignment.Right
                AddLines(right, h.RightText)
                ' 4 pt padding plus the taller block at 1.25 times its font size per line; four 9
                ' pt lines give 4 + 45 = 49 pt.
                height += 4 + Math.Max(leftSize * 1.25 * LineCount(h.LeftText), rightSize * 1.25 * LineCount(h.RightText))
            End If

            ' The separator goes under whichever row is last, the blocks row if present, otherwise
            ' the first row.
            If Not h.HideSeparatorLine Then
                Dim lastRow = t.Rows(t.Rows.Count - 1)
                lastRow.Borders.Bottom.Width = 0.75
                lastRow.BottomPadding = Unit.FromPoint(4)
                height += 6
            End If
            ' The extra 8 pt keeps the estimate from cutting the header short.
            Return height + 8
        End Function

        ''' <summary>Company footer text and the run date/time. Returns the height it takes.</summary>
        Private Function AddFooter(sec As Section, f As FooterProperties, width As Double) As Double
            ' No footer means a height of 0, so no footer table is built.
            If f Is Nothing Then Return 0
            Dim t = sec.Footers.Primary.AddTable()
            ' The right 150 pt column holds the printed date; the footer text takes the rest.
            t.AddColumn(Unit.FromPoint(width - 150))
            t.AddColumn(Unit.FromPoint(150))
            Dim row = t.AddRow()
            row.Borders.Top.Width = 0.5
            row.TopPadding = Unit.FromPoint(3)
            Dim text = row.Cells(0).AddParagraph()
            text.Format.Font.Size = 7
            AddLines(text, f.FooterText)
            Dim run = row.Cells(1).AddParagraph()
            run.Format.Font.Size = 7
            run.Format.Alignment = ParagraphAlignment.Right
            run.AddText("Printed " & f.RunDateTime.ToString("dd MMM yyyy HH:mm"))
            ' 9 pt per footer text line, at least one for the date row, plus 6 for the border and
            ' padding.
            Return Math.Max(1, LineCount(f.FooterText)) * 9 + 6
        End Function

        ''' <summary>Which lines a border type draws.</summary>
        Private Sub BorderKind(name As String, ByRef rowLines As Boolean, ByRef colLines As Boolean, ByRef outline As Boolean)
            ' Names are tested by substring in this order, so outline words win:
            ' OuterBorderWithVerticalLines gives outline and column lines,
            ' BoxWithDoubleHorizontalSpacers outline and row lines, Inner_Vertical column lines,
            ' BottomLine row lines, and Grid or an unmatched name all three.
            rowLines = False : colLines = False : outline = False
            ' No border name draws row lines only; "None" draws nothing.
            If String.IsNullOrEmpty(name) Then rowLines = True : Return
            If name = "None" Then Return
            If name.Contains("Outer") OrElse name.Contains("Box") OrElse name.Contains("Rounded") Then
                outline = True
                colLines = name.Contains("Vertical")
                rowLines = name.Contains("Horizontal")
            ElseIf name.Contains("Vertical") OrElse name.Contains("Columns") Then
                colLines = True
            ElseIf name.Contains("Bottom") OrElse name.Contains("Line") OrElse name.Contains("Top") OrElse
                   name.Contains("Separators") OrElse name.Contains("Mini") OrElse name.Contains("Strip") OrElse name.Contains("Light") Then
                rowLines = True
            Else
                rowLines = True : colLines = True : outline = True
            End If
        End Sub

        Private Sub AddGrid(sec As Section, grid As GridSection, width As Double)
            ' A grid with no columns draws nothing; this also keeps the column indexes below from
            ' going negative.
            If grid.Columns.Count = 0 Then Return
            Dim rowLines, colLines, outline As Boolean
            BorderKind(grid.BorderName, rowLines, colLines, outline)

            Dim t = sec.AddTable()
            t.Format.Font.Size = Unit.FromPoint(grid.FontSize)
            t.LeftPadding = Unit.FromPoint(2)
            t.RightPadding = Unit.FromPoint(2)
            ' GridRows.Widths scales the widths to sum to the body width.
            For Each w In GridRows.Widths(grid, width)
                t.AddColumn(Unit.FromPoint(w))
            Next
            ' Left and right borders set on the table apply to its cells, giving lines between
            ' columns.
            If colLines Then t.Borders.Left.Width = 0.5 : t.Borders.Right.Width = 0.5

            ' Heading row, repeated on every page.
            Dim head = t.AddRow()
            ' Heading rows are repeated at the top of each page the table runs onto.
            head.HeadingFormat = True
            head.Format.Font.Bold = True
            head.Format.Font.Size = Unit.FromPoint(grid.HeaderFontSize)
            ' Heading colours come from the shared REPORTSV settings.
            head.Shading.Color = ToColour(REPORTSV.ReportBackColour)
            head.Format.Font.Color = ToColour(REPORTSV.ReportForeColour)
            For i = 0 To grid.Columns.Count - 1
                Dim col = grid.Columns(i)
                Dim p = head.Cells(i).AddParagraph()
                p.Format.Alignment = ToAlign(col.Alignment, DefaultAlign(grid, col))
                AddLines(p, col.Header)
            Next

            ' Toggled only on data rows, so group titles do not shift the striping; the first data
            ' row is unshaded, the second shaded, and so on across groups.
            Dim odd = False
            For Each gr In GridRows.Layout(grid)
                Dim row = t.AddRow()
                If rowLines Then row.Borders.Bottom.Width = 0.25
                If gr.Row Is Nothing Then
                    ' A group title spans all columns in one merged cell.
                    row.Cells(0).MergeRight = grid.Columns.Count - 1
                    row.Format.Font.Bold = True
                    ' Title rows come from Layout only when a group column is set, so GroupColumn
                    ' is not Nothing here.
                    If grid.GroupColumn.ForeColour.HasValue Then row.Format.Font.Color = ToColour(grid.GroupColumn.ForeColour.Value)
                    row.Cells(0).AddParagraph(gr.GroupText)
                    Continue For
                End If
                odd = Not odd
                If grid.ShadeAlternateRows AndAlso Not odd Then row.Shading.Color = Colors.WhiteSmoke
                For i = 0 To grid.Columns.Count - 1
                    Dim col = grid.Columns(i)
                    Dim p = row.Cells(i).AddParagraph()
                    p.Format.Alignment = ToAlign(col.Alignment, DefaultAlign(grid, col))
                    If col.Bold Then p.Format.Font.Bold = True
                    If col.Kind = GridColumn.Kinds.BlankCheckbox Then
                        ' A blank check box is an empty cell with a box drawn round it.
                        row.Cells(i).Borders.Width = 0.5
                    Else
                        AddLines(p, GridRows.CellText(col, gr.Row))
                    End If
                Next
            Next

            ' The totals row is added only when at least one column has a summary.
            If GridRows.HasTotals(grid) Then
                Dim row = t.AddRow()
                row.Format.Font.Bold = True
                row.Borders.Top.Width = 0.75
                For i = 0 To grid.Columns.Count - 1
                    Dim col = grid.Columns(i)
                    Dim p = row.Cells(i).AddParagraph()
                    p.Format.Alignment = ToAlign(col.Alignment, DefaultAlign(grid, col))
                    If col.Summary <> SummaryKind.None Then
                        ' A count is formatted without the column's format, so it is not shown as
                        ' money or a date.
                        p.AddText(ReportValues.FormatValue(GridRows.Total(grid, col), If(col.Summary = SummaryKind.Count, Nothing, col.Format)))
                    ElseIf i = 0 AndAlso grid.TotalsText IsNot Nothing Then
                        p.Format.Alignment = ParagraphAlignment.Left
                        p.AddText(grid.TotalsText)
                    End If
                Next
            End If

            ' The outline is drawn on edge cells: top of the heading row, bottom of the last row
            ' (the totals if present), and the outer side of the first and last cell of every row.
            If outline Then
                t.Rows(0).Borders.Top.Width = 0.5
                t.Rows(t.Rows.Count - 1).Borders.Bottom.Width = 0.5
                For r = 0 To t.Rows.Count - 1
                    t.Rows(r).Cells(0).Borders.Left.Width = 0.5
                    t.Rows(r).Cells(grid.Columns.Count - 1).Borders.Right.Width = 0.5
                Next
            End If
        End Sub

        ''' <summary>Numbers to the right, everything else to the left, when the caller gives no alignment.</summary>
        Private Function DefaultAlign(grid As GridSection, col As GridColumn) As ParagraphAlignment
            ' Right alignment only for Field columns with an existing numeric data column that is
            ' not yes/no; fixed text, missing fields, strings and dates are left-aligned.
            If col.Kind = GridColumn.Kinds.Field AndAlso grid.Data IsNot Nothing AndAlso col.FieldName IsNot Nothing AndAlso
               grid.Data.Columns.Contains(col.FieldName) AndAlso Not col.IsYesNo Then
                Dim t = grid.Data.Columns(col.FieldName).DataType
                If t Is GetType(Decimal) OrElse t Is GetType(Integer) OrElse t Is GetType(Double) OrElse t Is GetType(Long) OrElse
                   t Is GetType(Short) OrElse t Is GetType(Single) Then Return ParagraphAlignment.Right
            End If
            Return ParagraphAlignment.Left
        End Function

        ''' <summary>Label/value columns side by side; shaded items (back colour) are headings across their column.</summary>
        Private Sub AddList(sec As Section, list As ListSection, width As Double)
            If list.Columns.Count = 0 Then Return
            ' Each list column gets an equal share of the width, split into a label and a value
            ' table column.
            Dim share = width / list.Columns.Count
            Dim t = sec.AddTable()
            t.Format.Font.Size = Unit.FromPoint(list.FontSize)
            t.LeftPadding = Unit.FromPoint(2)
            t.RightPadding = Unit.FromPoint(2)
            For Each c In list.Columns
                ' Label width is LabelWidth pixels at 0.75 pt, capped at 45% of the share but
                ' never under 40 pt; with two columns in portrait (share 261.64) a 150 px label
                ' gives 112.5 pt and the value 149.14 pt.
                Dim labelWidth = Math.Max(40, Math.Min(c.LabelWidth * 0.75, share * 0.45))
                t.AddColumn(Unit.FromPoint(labelWidth))
                t.AddColumn(Unit.FromPoint(share - labelWidth))
            Next
            ' Rows per block come from the longest column; shorter columns leave their cells
            ' empty.
            Dim rows = list.Columns.Max(Function(c) c.Items.Count)
            ' Blocks equals the most values any item has (1 when there are no items); block b
            ' shows value b of each item, repeating an item's last value if it has fewer, e.g.
            ' with 3 rows, row 4 shows item 1, value 1.
            Dim blocks = list.Columns.SelectMany(Function(c) c.Items).Select(Function(i) i.Values.Count).DefaultIfEmpty(1).Max()
            For r = 0 To rows * blocks - 1
                Dim row = t.AddRow()
                For ci = 0 To list.Columns.Count - 1
                    Dim items = list.Columns(ci).Items
                    If r Mod rows >= items.Count Then Continue For
                    Dim item = items(r Mod rows)
                    Dim text = item.Values(Math.Min(r \ rows, item.Values.Count - 1))
                    Dim labelCell = row.Cells(ci * 2)
                    Dim valueCell = row.Cells(ci * 2 + 1)
                    ' The blank line is top padding of one font size on the whole row.
                    If item.BlankLineBefore Then row.TopPadding = Unit.FromPoint(list.FontSize)
                    Dim label = labelCell.AddParagraph()
                    label.Format.Font.Bold = True
                    label.Format.Alignment = ToAlign(item.LabelAlignment)
                    AddLines(label, item.Label)
                    If item.BackColour.HasValue Then
                        labelCell.Shading.Color = ToColour(item.BackColour.Value)
                        valueCell.Shading.Color = ToColour(item.BackColour.Value)
                    End If
                    If item.ForeColour.HasValue Then label.Format.Font.Color = ToColour(item.ForeColour.Value)
                    ' A shaded item with no value becomes a heading: its label spans both cells
                    ' and no value paragraph is added.
                    If String.IsNullOrEmpty(text) AndAlso item.BackColour.HasValue Then
                        labelCell.MergeRight = 1
                        Continue For
                    End If
                    Dim value = valueCell.AddParagraph()
                    value.Format.Alignment = ToAlign(item.ValueAlignment)
                    If item.Bold Then value.Format.Font.Bold = True
                    If item.ForeColour.HasValue Then value.Format.Font.Color = ToColour(item.ForeColour.Value)
                    AddLines(value, text)
                Next
            Next
        End Sub

        Private Sub AddText(sec As Section, s As TextSection)
            Dim p = sec.AddParagraph()
            p.Format.Alignment = ToAlign(s.Alignment)
            ' PaddingTop is space in points above the paragraph.
            p.Format.SpaceBefore = Unit.FromPoint(s.PaddingTop)
            If s.FontSize.HasValue Then p.Format.Font.Size = Unit.FromPoint(s.FontSize.Value)
            If s.Bold Then p.Format.Font.Bold = True
            If s.Italic Then p.Format.Font.Italic = True
            If s.Underline Then p.Format.Font.Underline = Underline.Single
            If s.FontColour.HasValue Then p.Format.Font.Color = ToColour(s.FontColour.Value)
            ' A LineHeight above 1 sets multiple line spacing; 1 or less keeps normal spacing.
            If s.LineHeight.HasValue AndAlso s.LineHeight.Value > 1 Then
                p.Format.LineSpacingRule = LineSpacingRule.Multiple
                p.Format.LineSpacing = s.LineHeight.Value
            End If
            If Not String.IsNullOrEmpty(s.BorderName) AndAlso s.BorderName <> "None" Then
                p.Format.Borders.Bottom.Width = 0.5
                ' The line sits 2 pt under the text.
                p.Format.Borders.DistanceFromBottom = Unit.FromPoint(2)
            End If
            AddLines(p, s.Text)
        End Sub

        Private Sub AddFilters(sec As Section, f As FilterListSection, width As Double)
            Dim t = sec.AddTable()
            t.Format.Font.Size = 8
            ' A fixed 130 pt label column; values take the rest of the body width.
            t.AddColumn(Unit.FromPoint(130))
            t.AddColumn(Unit.FromPoint(width - 130))
            For Each kv In f.Items
                Dim row = t.AddRow()
                ' A Nothing label or value is shown as empty.
                row.Cells(0).AddParagraph(If(kv.Key, "")).Format.Font.Bold = True
                row.Cells(1).AddParagraph(If(kv.Value, ""))
            Next
        End Sub

        ''' <summary>A column (vertical bar) chart: one series per DataSeries, categories from the first series.</summary>
        Private Sub AddChart(sec As Section, c As LinearChartSection, width As Double)
            ' No data or no series draws no chart.
            If c.Data Is Nothing OrElse c.Series Is Nothing OrElse c.Series.Length = 0 Then Return
            Dim rows = c.Data.Rows.Cast(Of DataRow)().ToList()
            If c.SortField IsNot Nothing AndAlso c.Data.Columns.Contains(c.SortField) Then
                ' Rows are sorted by the sort field when it exists; DBNull becomes Nothing, which
                ' sorts first.
                rows = rows.OrderBy(Function(r) If(IsDBNull(r(c.SortField)), Nothing, r(c.SortField))).ToList()
            End If

            Dim chart As New Chart(ChartType.Column2D)
            ' Pixels at 0.75 pt; the width is capped at the body width, the height is not.
            chart.Width = Unit.FromPoint(Math.Min(width, c.Width * 0.75))
            chart.Height = Unit.FromPoint(c.Height * 0.75)
            chart.Format.Font.Size = 7
            For Each ds In c.Series
                Dim series = chart.SeriesCollection.AddSeries()
                series.ChartType = ChartType.Column2D
                series.Name = ds.ValueField
                ' A DBNull value is plotted as 0.
                series.Add(rows.Select(Function(r) If(IsDBNull(r(ds.ValueField)), 0.0, Convert.ToDouble(r(ds.ValueField)))).ToArray())
            Next
            ' Category labels come from the first series' category field and apply to every
            ' series.
            Dim categoryField = c.Series(0).CategoryField
            chart.XValues.AddXSeries().Add(rows.Select(Function(r) ReportValues.FormatValue(r(categoryField), Nothing)).ToArray())
            chart.XAxis.MajorTickMark = TickMarkType.Outside
            chart.YAxis.MajorTickMark = TickMarkType.Outside
            chart.YAxis.HasMajorGridlines = True
            If c.CategoryAxis IsNot Nothing AndAlso c.CategoryAxis.Label IsNot Nothing Then chart.XAxis.Title.Caption = c.CategoryAxis.Label
            If c.ValueAxis IsNot Nothing AndAlso c.ValueAxis.Label IsNot Nothing Then
                chart.YAxis.Title.Caption = c.ValueAxis.Label
                ' The value axis title is turned 90 degrees to run along the axis.
                chart.YAxis.Title.Orientation = 90
            End If
            ' A legend is shown only for Bottom; any other position shows none.
            If c.LegendPosition = GraphItemPosition.Bottom Then chart.BottomArea.AddLegend()
            sec.Add(chart)
        End Sub
    End Module
End Namespace
