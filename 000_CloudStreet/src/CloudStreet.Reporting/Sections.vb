' The sections a report is built from. Each member takes the positional slots its callers use, then
' every other parameter name the callers pass; enum-ish slots are Object because callers hand the same
' slot different enums, and are read by name (ReportValues).
Imports System.Drawing
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.Rendering

Namespace CloudStreet.Reporting.Sections

    ''' <summary>Base of every section that CloudStreetReport.AddSection takes.</summary>
    Public MustInherit Class ReportSection
        ''' <summary>
        ''' Defines the sections a report is built from and the objects they hold: grids with their
        ''' columns, label/value list blocks, chart series, text, spacers and filter lists. Each
        ''' constructor and Add method accepts many optional aliases for the same setting and
        ''' resolves them in a fixed order of precedence, usually by taking the first one that is
        ''' not Nothing, and parses loosely typed values through ReportValues. The resulting fields
        ''' are Friend state that the renderers read, so settings take effect only through these
        ''' members. A ListSectionColumn reads its owner's Data at the moment each item is added, so
        ''' the section's data must already be in place by then.
        ''' </summary>
        Public Property PageType As PageTypes
        Public Property Data As DataTable
    End Class

    ''' <summary>One column of a grid: a data field, a fixed text or a blank tick box.</summary>
    Friend Class GridColumn
        ''' <summary>
        ''' Field reads FieldName from each row, StaticText repeats StaticText on every row, and
        ''' BlankCheckbox has no value.
        ''' </summary>
        Friend Enum Kinds
            Field
            StaticText
            BlankCheckbox
        End Enum
        Friend Kind As Kinds = Kinds.Field
        Friend FieldName As String
        ''' <summary>
        ''' When set, SetCell writes the column's text instead of a typed value.
        ''' </summary>
        Friend IsYesNo As Boolean
        Friend Summary As SummaryKind
        ''' <summary>
        ''' Nothing means no explicit alignment, which the xlsx output renders as General.
        ''' </summary>
        Friend Alignment As AlignmentH?
        Friend Header As String
        ''' <summary>
        ''' Only a value above zero is applied; such a column is also kept out of auto-fit in the
        ''' workbook.
        ''' </summary>
        Friend Width As Integer?
        ''' <summary>
        ''' A .NET composite format such as "{0:n2}", also turned into an Excel number format by
        ''' ExcelFormat.
        ''' </summary>
        Friend Format As String
        Friend Bold As Boolean
        ''' <summary>
        ''' Wraps cells; without a width, the xlsx output gives the column a width of 40.
        ''' </summary>
        Friend WordWrap As Boolean
        Friend StaticText As String
        Friend ForeColour As Color?
    End Class

    ''' <summary>
    ''' In the workbook totals row, Sum becomes a SUM formula with the column's format and Count
    ''' becomes COUNTA; None leaves the cell empty.
    ''' </summary>
    Friend Enum SummaryKind
        None
        Sum
        Count
    End Enum

    ''' <summary>A table of rows from a DataTable, with a heading row, optional group title rows and a totals row.</summary>
    Public Class GridSection
        Inherits ReportSection

        ''' <summary>
        ''' Columns appear in the order they were added; with none, the grid writes nothing.
        ''' </summary>
        Friend ReadOnly Columns As New List(Of GridColumn)
        ''' <summary>
        ''' Holds only one grouping field: a later AddGroupColumn or AddTitleGroupColumn call
        ''' replaces an earlier one.
        ''' </summary>
        Friend GroupColumn As GridColumn
        Friend BorderName As String
        Friend FontSize As Single = 8
        Friend HeaderFontSize As Single
        ''' <summary>
        ''' Written into the first cell of the totals row when the first column has no summary.
        ''' </summary>
        Friend TotalsText As String
        Friend UseFilter As Boolean
        Friend ShadeAlternateRows As Boolean
        Friend ShowRowNumbers As Boolean

        Public Sub New(Optional reportType As PageTypes = PageTypes.A4_Portrait, Optional data As DataTable = Nothing,
                       Optional borderType As Object = Nothing, Optional useFilter As Boolean? = Nothing,
                       Optional fontSize As Single? = Nothing, Optional showRowNumbers As Boolean? = Nothing,
                       Optional p7 As Object = Nothing, Optional p8 As Boolean? = Nothing, Optional p9 As Boolean? = Nothing,
                       Optional totalsText As String = Nothing, Optional p11 As Object = Nothing,
                       Optional p12 As Object = Nothing, Optional p13 As Object = Nothing, Optional p14 As Boolean? = Nothing,
                       Optional p15 As Object = Nothing, Optional p16 As Boolean? = Nothing, Optional p17 As Boolean? = Nothing,
                       Optional borderStyle As Object = Nothing, Optional shadeAlternateRows As Boolean? = Nothing,
                       Optional footer_font_size As Single? = Nothing, Optional autoResizeDimension As Single? = Nothing,
                       Optional headerFontSize As Single? = Nothing,
                       Optional totalLabel As String = Nothing, Optional totalText As String = Nothing,
                       Optional totalTitle As String = Nothing, Optional GrandTotals As String = Nothing,
                       Optional groupFooterText As String = Nothing)
            Me.PageType = reportType
            Me.Data = data
            ' borderType takes precedence over borderStyle; the enum's name is stored, not the
            ' value itself.
            Me.BorderName = ReportValues.EnumName(If(borderType, borderStyle))
            ' A Nothing flag means False here, and likewise for the row-number and shading flags
            ' below.
            Me.UseFilter = If(useFilter, False)
            ' The first size given wins, in the order fontSize, autoResizeDimension,
            ' footer_font_size, falling back to 8: passing only footer_font_size:=7 gives 7, and
            ' adding fontSize:=10 gives 10.
            Me.FontSize = If(fontSize, If(autoResizeDimension, If(footer_font_size, 8.0F)))
            ' Without its own size, the heading uses the body font size resolved on the line
            ' above.
            Me.HeaderFontSize = If(headerFontSize, Me.FontSize)
            Me.ShowRowNumbers = If(showRowNumbers, False)
            Me.ShadeAlternateRows = If(shadeAlternateRows, False)
            ' The first of these six label aliases that is not Nothing becomes the totals text.
            Me.TotalsText = ReportValues.FirstText(totalsText, totalLabel, totalText, totalTitle, GrandTotals, groupFooterText)
        End Sub

        ''' <summary>The section itself, for "With New GridSection(...)" blocks.</summary>
        Public ReadOnly Property Self As GridSection
            Get
                ' Lets a "With New GridSection(...)" block pass the section on, for example to
                ' AddSection.
                Return Me
            End Get
        End Property

        Public Sub AddColumn(Optional fieldName As String = Nothing, Optional columnType As Object = Nothing,
                             Optional summaryType As Object = Nothing, Optional alignment As Object = Nothing,
                             Optional header As String = Nothing, Optional p6 As String = Nothing,
                             Optional p7 As Object = Nothing, Optional width As Integer? = Nothing,
                             Optional p9 As Object = Nothing, Optional p10 As Object = Nothing,
                             Optional format As String = Nothing, Optional p12 As Object = Nothing,
                             Optional p13 As Boolean? = Nothing, Optional p14 As Boolean? = Nothing,
                             Optional p15 As Object = Nothing, Optional p16 As Object = Nothing, Optional p17 As Object = Nothing,
                             Optional p18 As Object = Nothing, Optional p19 As Object = Nothing,
                             Optional p20 As Boolean? = Nothing, Optional p21 As Boolean? = Nothing, Optional p22 As Boolean? = Nothing,
                             Optional column As String = Nothing, Optional dataColumnName As String = Nothing,
                             Optional type As Object = Nothing, Optional totalsType As Object = Nothing,
                             Optional horizontalAlignment As Object = Nothing, Optional alignmentH As Object = Nothing,
                             Optional itemAlignH As Object = Nothing, Optional headertextAllignement As Object = Nothing,
                             Optional heading As String = Nothing, Optional headerText As String = Nothing,
                             Optional headingText As String = Nothing, Optional title As String = Nothing,
                             Optional titleLine1 As String = Nothing, Optional caption As String = Nothing,
                             Optional name As String = Nothing,
                             Optional displayWidth As Integer? = Nothing, Optional itemWidth As Integer? = Nothing,
                             Optional autoSizeWidth As Integer? = Nothing, Optional ColumnWidth As Integer? = Nothing,
                             Optional dataFormat As String = Nothing, Optional DataDisplayFormat As String = Nothing,
                             Optional formatString As String = Nothing, Optional formatN As String = Nothing,
                             Optional numberFormat As String = Nothing, Optional valueFormat As String = Nothing,
                             Optional FieldFormatString As String = Nothing, Optional options As String = Nothing,
                             Optional ignoreRowLevel As Boolean? = Nothing, Optional allowTextWrap As Boolean? = Nothing,
                             Optional wordWrap As Boolean? = Nothing, Optional isWordWrap As Boolean? = Nothing,
                             Optional ShowSubTotal As Boolean? = Nothing)

            ' Each setting takes the first alias that is not Nothing; for alignment, only that
            ' first value is parsed, so a value ToAlignment does not recognise gives no alignment
            ' even if a later alias holds a valid one.
            Dim col As New GridColumn With {
                .FieldName = ReportValues.FirstText(fieldName, column, dataColumnName),
                .Header = ReportValues.FirstText(header, heading, headerText, headingText, title, titleLine1, caption, name),
                .Width = If(width, If(displayWidth, If(itemWidth, If(autoSizeWidth, ColumnWidth)))),
                .Format = ReportValues.FirstText(format, dataFormat, DataDisplayFormat, formatString, formatN, numberFormat, valueFormat, FieldFormatString),
                .Alignment = ReportValues.ToAlignment(If(alignment, If(alignmentH, If(horizontalAlignment, If(itemAlignH, headertextAllignement))))),
                .WordWrap = If(p14, If(allowTextWrap, If(wordWrap, If(isWordWrap, False))))
            }

            ' The type slot sometimes carries a summary type (a ColumnSummaryType passed positionally).
            Dim typeValue = If(columnType, type)
            ' A summary enum passed in the type slot is moved to the summary, unless a summary was
            ' also passed explicitly, and the type is then cleared so it cannot also be read as a
            ' Yes/No type.
            Dim summaryValue = If(summaryType, totalsType)
            If ReportValues.IsSummaryEnum(typeValue) Then
                If summaryValue Is Nothing Then summaryValue = typeValue
                typeValue = Nothing
            End If
            col.IsYesNo = ReportValues.IsYesNoType(typeValue)
            col.Summary = ReportValues.ToSummary(summaryValue)
            ' ShowSubTotal turns on a Sum only when no summary was recognised from the arguments.
            If col.Summary = SummaryKind.None AndAlso If(ShowSubTotal, False) Then col.Summary = SummaryKind.Sum

            ' Slot 12 is a Boolean (bold) for most callers and a format string for a few.
            If TypeOf p12 Is String AndAlso Not ReportValues.IsBooleanText(CStr(p12)) Then
                ' A string that does not parse as "True" or "False" is used as the format, but
                ' only when no format alias was given.
                If col.Format Is Nothing Then col.Format = CStr(p12)
            ElseIf p12 IsNot Nothing Then
                ' Any other non-Nothing value is converted with CBool, so "True" or a non-zero
                ' number makes the column bold.
                col.Bold = CBool(p12)
            End If

            Columns.Add(col)
        End Sub

        ''' <summary>Groups the rows by a field: a title row with the field's value heads each run of equal values.</summary>
        Public Sub AddGroupColumn(Optional fieldName As String = Nothing, Optional columnType As Object = Nothing,
                                  Optional alignment As Object = Nothing, Optional header As String = Nothing,
                                  Optional p5 As Object = Nothing, Optional foreColour As Color? = Nothing,
                                  Optional p7 As Object = Nothing, Optional format As String = Nothing,
                                  Optional p9 As Boolean? = Nothing, Optional p10 As Object = Nothing)
            ' The group column is always bold; its field's value heads each run of equal values.
            GroupColumn = New GridColumn With {.FieldName = fieldName, .Alignment = ReportValues.ToAlignment(alignment),
                                               .Header = header, .ForeColour = foreColour, .Format = format, .Bold = True}
        End Sub

        ''' <summary>Groups the rows by a field shown as a title row (no heading of its own).</summary>
        Public Sub AddTitleGroupColumn(fieldName As String)
            ' Replaces any group column set earlier, with no alignment, heading or format of its
            ' own.
            GroupColumn = New GridColumn With {.FieldName = fieldName, .Bold = True}
        End Sub

        ''' <summary>An empty, boxed column to tick by hand.</summary>
        Public Sub AddBlankCheckboxColumn(Optional width As Integer? = Nothing, Optional headerText As String = Nothing)
            ' The column has no field, so it shows an empty, centred cell on every row.
            Columns.Add(New GridColumn With {.Kind = GridColumn.Kinds.BlankCheckbox, .Width = width, .Header = headerText,
                                             .Alignment = AlignmentH.Center})
        End Sub

        ''' <summary>A column that shows the same fixed text on every row.</summary>
        Public Sub AddStaticTextColumn(Optional caption As String = Nothing, Optional text As String = Nothing,
                                       Optional isBold As Boolean? = Nothing, Optional HeaderText As String = Nothing,
                                       Optional Group As String = Nothing, Optional _bold As Boolean? = Nothing,
                                       Optional ColumnWidth As Integer? = Nothing, Optional AlignH As Object = Nothing)
            ' caption (or HeaderText) becomes the text repeated on every row, and text (or Group)
            ' becomes the column heading; either bold flag turns on Bold.
            Columns.Add(New GridColumn With {.Kind = GridColumn.Kinds.StaticText,
                                             .StaticText = ReportValues.FirstText(caption, HeaderText),
                                             .Header = ReportValues.FirstText(text, Group),
                                             .Bold = If(isBold, If(_bold, False)), .Width = ColumnWidth,
                                             .Alignment = ReportValues.ToAlignment(AlignH)})
        End Sub
    End Class

    ''' <summary>Key/value blocks ("Invoice To:", "Order No:" ...) side by side, one block for each row of Data.</summary>
    Public Class ListSection
        Inherits ReportSection

        ''' <summary>
        ''' Blocks are written in column order, with each column's items in the order they were
        ''' added.
        ''' </summary>
        Friend ReadOnly Columns As New List(Of ListSectionColumn)
        Friend FontSize As Single = 9
        Friend BorderName As String

        Public Sub New(Optional pageType As PageTypes = PageTypes.A4_Portrait, Optional data As DataTable = Nothing,
                       Optional p3 As Object = Nothing, Optional indentMultiplyer As Integer? = Nothing,
                       Optional lightSection As Boolean? = Nothing, Optional uniformNamesAndValues As Boolean? = Nothing,
                       Optional fontSize As Single? = Nothing, Optional borderType As Object = Nothing,
                       Optional borderTypeHeader As Object = Nothing,
                       Optional spaceBefore As Integer? = Nothing, Optional autoResizeDimension As Integer? = Nothing,
                       Optional topPadding As Integer? = Nothing, Optional borderWidth As Integer? = Nothing,
                       Optional paddingBottom As Integer? = Nothing, Optional setInvisibleGroupHeight As Boolean? = Nothing,
                       Optional columnCount As Integer? = Nothing, Optional RowHeadingBorder As Object = Nothing,
                       Optional RowBorder As Object = Nothing, Optional Row_Gap As Integer? = Nothing,
                       Optional _Pad_Top_Bottom As Boolean? = Nothing, Optional _paddingBottom As Integer? = Nothing)
            Me.PageType = pageType
            Me.Data = data
            ' The default size is 9 when no fontSize is given.
            Me.FontSize = If(fontSize, 9.0F)
            ' borderType takes precedence over RowBorder; the name is stored as text.
            Me.BorderName = ReportValues.EnumName(If(borderType, RowBorder))
        End Sub

        ''' <summary>Adds a column of label/value items; width is the label width.</summary>
        Public Function NewColumn(Optional width As Integer? = Nothing, Optional p2 As Integer? = Nothing,
                                  Optional p3 As Integer? = Nothing, Optional p4 As Integer? = Nothing,
                                  Optional p5 As Object = Nothing, Optional p6 As Object = Nothing, Optional p7 As Object = Nothing,
                                  Optional PageWidthPercent As Integer? = Nothing,
                                  Optional labelCellWidthTwips As Integer? = Nothing, Optional labelWidthTwips As Integer? = Nothing,
                                  Optional startX As Integer? = Nothing, Optional startY As Integer? = Nothing,
                                  Optional paddingBottom As Integer? = Nothing, Optional rowHeight As Integer? = Nothing,
                                  Optional startPosV As Integer? = Nothing, Optional labelsIndent As Integer? = Nothing,
                                  Optional _pad_Left As Integer? = Nothing, Optional _padding_Bottom As Integer? = Nothing) As ListSectionColumn
            ' The label width comes from width, then PageWidthPercent, then labelsIndent, and
            ' defaults to 100.
            Dim col As New ListSectionColumn(Me) With {.LabelWidth = If(width, If(PageWidthPercent, If(labelsIndent, 100)))}
            ' The column is returned so the caller can add items to it; it has already been added
            ' to the section.
            Columns.Add(col)
            Return col
        End Function
    End Class

    ''' <summary>One label/value item of a list column.</summary>
    Friend Class ListItem
        Friend Label As String
        Friend Values As List(Of String)
        Friend LabelAlignment As AlignmentH?
        Friend ValueAlignment As AlignmentH?
        Friend Bold As Boolean
        Friend BackColour As Color?
        Friend ForeColour As Color?
        Friend BlankLineBefore As Boolean
    End Class

    Public Class ListSectionColumn
        ''' <summary>
        ''' Gives AddItem access to the section's Data.
        ''' </summary>
        Private ReadOnly _owner As ListSection
        Friend LabelWidth As Integer
        Friend ReadOnly Items As New List(Of ListItem)

        ''' <summary>
        ''' Only ListSection.NewColumn creates columns, so every column is tied to a section.
        ''' </summary>
        Friend Sub New(owner As ListSection)
            _owner = owner
        End Sub

        ''' <summary>Adds a label with the value of fieldName in each row of the section's data, or the literal value.</summary>
        Public Sub AddItem(Optional label As String = Nothing, Optional fieldName As String = Nothing,
                           Optional value As String = Nothing, Optional p4 As Object = Nothing,
                           Optional formatString As String = Nothing, Optional p6 As Object = Nothing,
                           Optional p7 As Integer? = Nothing, Optional labelAlignH As Object = Nothing,
                           Optional valueAlignH As Object = Nothing, Optional isBold As Boolean? = Nothing,
                           Optional p11 As Boolean? = Nothing, Optional p12 As Boolean? = Nothing, Optional p13 As Boolean? = Nothing,
                           Optional backColour As Color? = Nothing, Optional foreColour As Color? = Nothing,
                           Optional underLineBackColour As Color? = Nothing, Optional underLineForeColour As Color? = Nothing,
                           Optional additionalLineSpacers As Boolean? = Nothing, Optional p19 As Boolean? = Nothing,
                           Optional p20 As Object = Nothing, Optional p21 As Object = Nothing,
                           Optional format As String = Nothing, Optional FieldFormatString As String = Nothing,
                           Optional addBlankLineBefore As Boolean? = Nothing, Optional IsMultiLine As Boolean? = Nothing,
                           Optional Wrap As Boolean? = Nothing)
            ' Starts with the literal value, which may be Nothing, as the single value.
            Dim texts As New List(Of String) From {value}
            If fieldName IsNot Nothing Then
                Dim data = _owner.Data
                ' The field is read only when the owner's data has rows and the column exists;
                ' otherwise the item shows one blank value.
                If data IsNot Nothing AndAlso data.Rows.Count > 0 AndAlso data.Columns.Contains(fieldName) Then
                    ' One formatted value per data row, read now, so later changes to Data do not
                    ' show up. With two rows, the item gets two values and the workbook writes two
                    ' blocks.
                    texts = data.Rows.Cast(Of DataRow).Select(Function(row) ReportValues.FormatValue(row(fieldName), ReportValues.FirstText(formatString, format, FieldFormatString))).ToList()
                Else
                    texts(0) = ""
                End If
            End If
            ' The first of the colour aliases that is not Nothing is used, and the same holds for
            ' the foreground colour; Nothing flags mean False.
            Items.Add(New ListItem With {.Label = label, .Values = texts,
                                         .LabelAlignment = ReportValues.ToAlignment(labelAlignH),
                                         .ValueAlignment = ReportValues.ToAlignment(valueAlignH),
                                         .Bold = If(isBold, False),
                                         .BackColour = If(backColour, underLineBackColour),
                                         .ForeColour = If(foreColour, underLineForeColour),
                                         .BlankLineBefore = If(addBlankLineBefore, False)})
        End Sub
    End Class

    ''' <summary>One series of a chart: values and category labels taken from two fields of the chart's data.</summary>
    Public Class DataSeries
        Friend ReadOnly SeriesType As SeriesType
        Friend ReadOnly ValueField As String
        Friend ReadOnly CategoryField As String

        ''' <summary>
        ''' Stores the series type and the names of the value and category fields read from the
        ''' chart's data.
        ''' </summary>
        Public Sub New(seriesType As SeriesType, valueField As String, categoryField As String, Optional p4 As Object = Nothing)
            Me.SeriesType = seriesType
            Me.ValueField = valueField
            Me.CategoryField = categoryField
        End Sub
    End Class

    ''' <summary>A bar chart of one or more series over the rows of a DataTable.</summary>
    Public Class LinearChartSection
        Inherits ReportSection

        Friend ReadOnly Width As Integer
        Friend ReadOnly Height As Integer
        Friend ReadOnly Series As DataSeries()
        Friend ReadOnly ValueAxis As NumericalAxisDef
        Friend ReadOnly CategoryAxis As CategoricalAxisDef
        Friend ReadOnly SortField As String
        Friend ReadOnly LegendPosition As GraphItemPosition

        Public Sub New(pageType As PageTypes, width As Integer, height As Integer, data As DataTable, series As DataSeries(),
                       valueAxis As NumericalAxisDef, categoryAxis As CategoricalAxisDef, Optional sortField As String = Nothing,
                       Optional arrangeMode As GraphSeriesArrangeMode = GraphSeriesArrangeMode.Cluster,
                       Optional p10 As Object = Nothing, Optional p11 As Object = Nothing,
                       Optional p12 As Boolean = False, Optional p13 As Boolean = False,
                       Optional legendPosition As GraphItemPosition = GraphItemPosition.None, Optional p15 As Object = Nothing,
                       Optional p16 As GraphItemPosition = GraphItemPosition.None)
            ' Stores the chart's size, series, axes, sort field and legend position for a renderer
            ' to read; the workbook output writes no rows for charts.
            Me.PageType = pageType
            Me.Data = data
            Me.Width = width
            Me.Height = height
            Me.Series = series
            Me.ValueAxis = valueAxis
            Me.CategoryAxis = categoryAxis
            Me.SortField = sortField
            Me.LegendPosition = legendPosition
        End Sub
    End Class

    ''' <summary>A paragraph of text (AddTextSection).</summary>
    Friend Class TextSection
        Inherits ReportSection
        ''' <summary>
        ''' Only Text is written to the workbook, in one cell followed by a blank row.
        ''' </summary>
        Friend Text As String
        Friend Alignment As AlignmentH?
        Friend BorderName As String
        Friend Bold As Boolean
        Friend Italic As Boolean
        Friend Underline As Boolean
        Friend FontSize As Single?
        Friend FontColour As Color?
        Friend PaddingTop As Integer
        Friend LineHeight As Integer?
    End Class

    ''' <summary>Blank vertical space (AddVerticalSpacerSection).</summary>
    Friend Class VerticalSpacerSection
        Inherits ReportSection
        ''' <summary>
        ''' The workbook output writes no rows for spacer sections.
        ''' </summary>
        Friend Height As Integer
    End Class

    ''' <summary>Consecutive AddFilterListSection calls: the filters a report was run with, as label/value lines.</summary>
    Friend Class FilterListSection
        Inherits ReportSection
        ''' <summary>
        ''' A list rather than a dictionary, so keys may repeat and the items keep the order they
        ''' were added.
        ''' </summary>
        Friend ReadOnly Items As New List(Of KeyValuePair(Of String, String))
    End Class
End Namespace
