Imports System.Drawing
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.Sections

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>A section of the report and the space that follows it.</summary>
    Friend Class ReportItem
        Friend Section As ReportSection
        Friend SpacerName As String
    End Class

    ''' <summary>
    ''' The layout of one report: page type, header, footer and its sections in the order added.
    ''' Rendered to PDF by PdfRenderer and to .xlsx by XlsxRenderer.
    ''' </summary>
    Public Class CloudStreetReport

        Friend ReadOnly Items As New List(Of ReportItem)
        Friend Header As HeaderProperties
        Friend Footer As FooterProperties

        Public Sub New(pageType As PageTypes, Optional data As DataTable = Nothing)
            Me.PageType = pageType
            Me.Data = data
        End Sub

        ''' <summary>The page type, handed on to every section.</summary>
        Public ReadOnly Property PageType As PageTypes
        Public ReadOnly Property Data As DataTable

        Public Sub AddSection(section As ReportSection, Optional spacerType As Object = Nothing)
            Items.Add(New ReportItem With {.Section = section, .SpacerName = ReportValues.SpacerName(spacerType)})
        End Sub

        Public Sub AddHeaderSection(header As HeaderProperties)
            Me.Header = header
        End Sub

        Public Sub AddFooterSection(footer As FooterProperties)
            Me.Footer = footer
        End Sub

        ''' <summary>A paragraph of text; a border type other than None draws a line under it (signature lines).</summary>
        Public Sub AddTextSection(Optional text As String = Nothing, Optional p2 As Object = Nothing,
                                  Optional alignmentH As Object = Nothing, Optional borderType As Object = Nothing,
                                  Optional bold As Boolean? = Nothing, Optional italic As Boolean? = Nothing,
                                  Optional fontSize As Single? = Nothing, Optional fontColour As Color? = Nothing,
                                  Optional p9 As Object = Nothing, Optional underline As Boolean? = Nothing,
                                  Optional p11 As Boolean? = Nothing, Optional p12 As Boolean? = Nothing,
                                  Optional paddingTop As Integer? = Nothing, Optional p14 As Object = Nothing,
                                  Optional spacerType As Object = Nothing,
                                  Optional alignH As Object = Nothing, Optional allowTextWrap As Boolean? = Nothing,
                                  Optional addLine As Boolean? = Nothing, Optional lineHeight As Integer? = Nothing)
            Dim section As New TextSection With {
                .PageType = PageType, .Text = If(text, ""),
                .Alignment = ReportValues.ToAlignment(If(alignmentH, alignH)),
                .BorderName = If(If(addLine, False), "Line", ReportValues.EnumName(borderType)),
                .Bold = If(bold, False), .Italic = If(italic, False), .Underline = If(underline, False),
                .FontSize = fontSize, .FontColour = fontColour, .PaddingTop = If(paddingTop, 0), .LineHeight = lineHeight}
            Items.Add(New ReportItem With {.Section = section, .SpacerName = ReportValues.SpacerName(spacerType)})
        End Sub

        ''' <summary>Blank space of the given height (points).</summary>
        Public Sub AddVerticalSpacerSection(p1 As Integer, height As Integer, p3 As Boolean)
            Items.Add(New ReportItem With {.Section = New VerticalSpacerSection With {.PageType = PageType, .Height = height}})
        End Sub

        ''' <summary>
        ''' One line of the filters the report ran with. value is the chosen value (an ID, a date, a flag);
        ''' valueText, when it is a String, is the readable name of that value. Consecutive lines form one block.
        ''' </summary>
        Public Sub AddFilterListSection(label As String, value As Object, Optional valueText As Object = Nothing, Optional p4 As Boolean? = Nothing)
            Dim shown As String
            If value Is Nothing OrElse IsDBNull(value) Then
                shown = "All"
            ElseIf TypeOf valueText Is String Then
                shown = CStr(valueText)
            ElseIf TypeOf value Is Date Then
                shown = CDate(value).ToString("dd MMM yyyy")
            Else
                shown = ReportValues.FormatValue(value, Nothing)
            End If

            Dim block = If(Items.Count > 0, TryCast(Items(Items.Count - 1).Section, FilterListSection), Nothing)
            If block Is Nothing Then
                block = New FilterListSection With {.PageType = PageType}
                Items.Add(New ReportItem With {.Section = block, .SpacerName = "Standard"})
            End If
            block.Items.Add(New KeyValuePair(Of String, String)(label, shown))
        End Sub

    End Class
End Namespace
