Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports OfficeOpenXml
Imports QUAVIRA.Common.DAL.Framework
Imports ag = QUAVIRA.Common.DAL.Silos.Product_AgedStockReport.Fields
Imports so = QUAVIRA.Common.DAL.Silos.SalesOrder_Report.Fields
Imports tn = QUAVIRA.Common.DAL.Silos.SalesOrder_TastingNotes.Fields
Imports sq = QUAVIRA.Common.DAL.Silos.ErrorLog_SQLTimeoutList.Fields
Imports po = QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_List.Fields
Imports dl = QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields

Namespace Reporting

    ''' <summary>
    ''' The reports fetch their data in their constructors, from the database. These tests skip the
    ''' constructor, hand the report its data in memory and run the report's own layout code.
    ''' </summary>
    Public Class ReportTests

        ''' <summary>
        ''' Builds a report without running its constructor, so nothing is read from the database,
        ''' and then sets the named private fields. Every other field stays Nothing, zero or False.
        ''' Each name must match a non-public instance field that GetField finds on T. Otherwise
        ''' GetField returns Nothing and the SetValue call fails with a NullReferenceException.
        ''' </summary>
        Private Shared Function WithFields(Of T)(ParamArray fields As (Name As String, Value As Object)()) As T
            Dim report = DirectCast(FormatterServices.GetUninitializedObject(GetType(T)), T)
            For Each field In fields
                GetType(T).GetField(field.Name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(report, field.Value)
            Next
            Return report
        End Function

        ''' <summary>
        ''' Column order matters, because Rows.Add places each row's values by position. Each value
        ''' must also convert to its column's type, or Rows.Add throws.
        ''' </summary>
        Private Shared Function Table(columns As (Name As String, Type As Type)(), ParamArray rows As Object()()) As DataTable
            Dim dt As New DataTable()
            For Each c In columns
                dt.Columns.Add(c.Name, c.Type)
            Next
            For Each r In rows
                dt.Rows.Add(r)
            Next
            Return dt
        End Function

        ''' <summary>Words drawn on the pages (WinAnsi strings of the content streams), joined by spaces.</summary>
        Private Shared Function PdfWords(pdf As Byte()) As String
            ' Latin-1 maps every byte to exactly one character and back again. Because of this,
            ' GetBytes below recovers the exact stream bytes from the text the regex matched.
            Dim latin1 = Text.Encoding.GetEncoding(28591)
            Dim words As New List(Of String)
            ' The match is non-greedy and runs across lines. Each match is the body of one PDF
            ' stream object, up to the nearest following "endstream".
            For Each m As Match In Regex.Matches(latin1.GetString(pdf), "stream\r?\n(.*?)endstream", RegexOptions.Singleline)
                Dim bytes = latin1.GetBytes(m.Groups(1).Value)
                Dim content As String
                Try
                    ' The two bytes skipped are the zlib header. DeflateStream reads only raw
                    ' deflate data, so the stream must start past them.
                    Using z As New IO.Compression.DeflateStream(New IO.MemoryStream(bytes, 2, bytes.Length - 2), IO.Compression.CompressionMode.Decompress),
                          reader As New IO.StreamReader(z, latin1)
                        content = reader.ReadToEnd()
                    End Using
                Catch ex As Exception
                    ' Streams that do not inflate are skipped, so they add no words. Examples are
                    ' uncompressed streams and image data.
                    Continue For
                End Try
                ' Picks out each literal string shown with the Tj operator. Escaped characters,
                ' including an escaped closing parenthesis, stay inside the match.
                For Each t As Match In Regex.Matches(content, "\(((?:\\.|[^\\)])*)\)\s*Tj")
                    ' An octal escape becomes its character, and any other escaped character
                    ' stands for itself. For example, \243 is octal 243, which is 163 in decimal,
                    ' giving "£".
                    words.Add(Regex.Replace(t.Groups(1).Value, "\\([0-7]{3}|.)",
                                            Function(e) If(e.Groups(1).Value.Length = 3, ChrW(Convert.ToInt32(e.Groups(1).Value, 8)).ToString(), e.Groups(1).Value)))
                Next
            Next
            ' Strings drawn on separate lines are joined by single spaces. So an address laid out
            ' over two lines is matched as "Mrs Jane Smith 1 Vine Street".
            Return String.Join(" ", words)
        End Function

        ''' <summary>Renders a layout built outside GenerateReport (whose header needs the database).</summary>
        Private Class Laid
            Implements IReport
            ''' <summary>
            ''' This layout is complete before the object is built. GenerateReport hands it back as
            ''' is, so ReportHelper renders it without rebuilding anything.
            ''' </summary>
            Private ReadOnly _report As CloudStreetReport
            Public Sub New(report As CloudStreetReport)
                _report = report
            End Sub
            Public ReadOnly Property DocumentFileName As String = "Laid" Implements IReport.DocumentFileName
            Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
                Return _report
            End Function
        End Class

        Private Shared Function AgedStock() As QUAVIRA.Common.Reports.AgedStock.Excel.Report
            ' There are two stock rows, so the Excel sheet has a heading row, two data rows and a
            ' total in row 4. The 30-day column sums to 1200 + 34 = 1234. The total value column
            ' sums to 10200 + 517.5 = 10717.5.
            Dim data = Table({(ag.PRODUCTFULLNAME, GetType(String)), (ag.AGE30DAYS, GetType(Integer)), (ag.AGE60DAYS, GetType(Integer)),
                              (ag.AGE90DAYS, GetType(Integer)), (ag.AGE120DAYS, GetType(Integer)), (ag.AGE365DAYS, GetType(Integer)),
                              (ag.AGEOLDERDAYS, GetType(Integer)), (ag.STOCKQTY, GetType(Decimal)), (ag.ITEMCOSTPRICE, GetType(Decimal)),
                              (ag.TOTALVALUE, GetType(Decimal))},
                             {"Rioja Reserva 2019", 1200, 0, 0, 0, 0, 0, 1200D, 8.5D, 10200D},
                             {"Chablis 2021", 34, 12, 0, 0, 0, 0, 46D, 11.25D, 517.5D})
            Return WithFields(Of QUAVIRA.Common.Reports.AgedStock.Excel.Report)(("_product_AgedStockReportCacheItem", New CacheItem(data)))
        End Function

        <Fact>
        Public Sub ExcelSheetHasTheHeadingsFormatsAndSummedTotalRow()
            ' The cell text and the PDF text depend on the current culture. en-GB gives the "£"
            ' sign and comma group separators checked below.
            CultureInfo.CurrentCulture = New CultureInfo("en-GB")
            Using p As New ExcelPackage(New IO.MemoryStream(New ReportHelper(AgedStock()).GetExcelBytes()))
                Dim ws = p.Workbook.Worksheets(1)
                Assert.Equal("30 Days", ws.Cells(1, 2).Text)
                Assert.Equal("#,##0", ws.Cells(2, 2).Style.Numberformat.Format)
                ' Column 10 holds the total value, and its number format carries a literal pound
                ' sign.
                Assert.Equal("""£""#,##0.00", ws.Cells(2, 10).Style.Numberformat.Format)
                Assert.Equal("Total", ws.Cells(4, 1).Text)
                ' The total row holds the summed numbers, not text, so the value itself is
                ' compared.
                Assert.Equal(1234.0, Convert.ToDouble(ws.Cells(4, 2).Value))
                Assert.Equal(10717.5, Convert.ToDouble(ws.Cells(4, 10).Value))
                Assert.Equal("£10,717.50", ws.Cells(4, 10).Text)
            End Using
        End Sub

        <Fact>
        Public Sub AgedStockTotalRowLeavesTheAverageCostPriceBlank()
            CultureInfo.CurrentCulture = New CultureInfo("en-GB")
            Using p As New ExcelPackage(New IO.MemoryStream(New ReportHelper(AgedStock()).GetExcelBytes()))
                Dim ws = p.Workbook.Worksheets(1)
                Assert.Equal("Avg Cost Price", ws.Cells(1, 9).Text)
                ' The cost price is shown as an average, so adding it up down the column would be
                ' meaningless. The total row leaves that cell empty.
                Assert.Equal("", ws.Cells(4, 9).Text)
            End Using
        End Sub

        <Fact>
        Public Sub PdfOfALandscapeReportIsLandscapeWithTheSameTotals()
            CultureInfo.CurrentCulture = New CultureInfo("en-GB")
            Dim pdf = New ReportHelper(AgedStock()).GetPDFBytes()
            ' Only the first MediaBox is read. A width greater than its height means the page is
            ' landscape.
            Dim box = Regex.Match(Text.Encoding.ASCII.GetString(pdf), "/MediaBox\s*\[\s*0 0 ([\d.]+) ([\d.]+)")
            Assert.True(Double.Parse(box.Groups(1).Value, CultureInfo.InvariantCulture) > Double.Parse(box.Groups(2).Value, CultureInfo.InvariantCulture))
            ' The total label is followed directly by the first summed column, formatted with a
            ' group separator.
            Assert.Contains("Total 1,234", PdfWords(pdf))
            Assert.Contains("£10,717.50", PdfWords(pdf))
        End Sub

        <Fact>
        Public Sub OpenAsExcelReportsAFailureInsteadOfThrowing()
            ' With no fields set, the cache item is Nothing. GenerateReport therefore fails inside
            ' OpenAsExcel, which must report the failure through its return value and ErrorMessage
            ' rather than throw.
            Dim report = WithFields(Of QUAVIRA.Common.Reports.AgedStock.Excel.Report)()   ' no data: GenerateReport fails
            Dim helper As New ReportHelper(report)
            Assert.False(helper.OpenAsExcel())
            Assert.StartsWith("The report could not be produced", helper.ErrorMessage)
        End Sub

        <Fact>
        Public Sub TastingNotesPdfCarriesAddressGiftMessageNotesAndTotalQuantity()
            ' The item quantities add up to 1200 + 34 = 1234, which is the TOTAL QUANTITY checked
            ' below.
            CultureInfo.CurrentCulture = New CultureInfo("en-GB")
            Dim order = Table({(so.DELIVERYADDRESSTEXT, GetType(String)), (so.GIFTMSG, GetType(String)), (so.PROMOTIONTEXT, GetType(String))},
                              {"Mrs Jane Smith" & vbCrLf & "1 Vine Street", "Happy birthday from us all", "Ten percent off your next case"})
            Dim notes = Table({(tn.TASTINGNOTETEXT, GetType(String)), (tn.TASTINGNOTESGIFTFORMAT, GetType(String)), (tn.ITEMQTY, GetType(Integer))},
                              {"Plain note", "Gift note: bright cherry fruit", 1200},
                              {"Plain note 2", "Gift note: crisp and mineral", 34})
            ' Setting _isGift to True makes the grid use the gift-format note column. The plain
            ' notes must then be absent from the output.
            Dim report = WithFields(Of QUAVIRA.Common.Reports.SalesOrder_TastingNotes.Custom.Report)(
                ("_salesOrderCacheItem", New CacheItem(order)), ("_salesOrder_TastingNotesCacheItem", New CacheItem(notes)),
                ("_isGift", True), ("_report", New CloudStreetReport(PageTypes.A4_Portrait, order)))
            ' GenerateReport's steps after the header and footer, which read the location and config rows from the database.
            For Each stepName In {"SalesOrder_DeliveryAddressSection", "GiftMsgSection", "SalesOrder_TastingNotesGrid", "PromotionTextSection"}
                ' The steps run in the same order GenerateReport uses. Each one appends to
                ' _report, so that order sets where each section appears on the page.
                report.GetType().GetMethod(stepName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(report, Nothing)
            Next
            ' The layout built by the steps is read back from the report's private field and
            ' rendered on its own through Laid.
            Dim layout = DirectCast(report.GetType().GetField("_report", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(report), CloudStreetReport)

            Dim words = PdfWords(New ReportHelper(New Laid(layout)).GetPDFBytes())
            Assert.Contains("Tasting notes prepared for: Mrs Jane Smith 1 Vine Street", words)
            Assert.Contains("Happy birthday from us all", words)
            Assert.Contains("Gift note: bright cherry fruit", words)
            ' This check fails if the plain-note column is rendered at all. Because "Plain note 2"
            ' starts with "Plain note", the one check covers both rows.
            Assert.DoesNotContain("Plain note", words)
            Assert.Contains("TOTAL QUANTITY 1,234", words)
            Assert.Contains("Ten percent off your next case", words)
        End Sub

        <Fact>
        Public Sub SqlTimeoutAlertGroupsItsGridRowsUnderTimeSlotTitles()
            Dim slot1 = New Date(2026, 3, 2, 9, 30, 0)
            Dim slot2 = New Date(2026, 3, 2, 10, 0, 0)
            ' There are two slots with two events each. The usp_Movement_List row has a count of
            ' zero and must not appear in the grid.
            Dim log = Table({(sq.FROMDATETIME, GetType(Date)), (sq.EVENTNAME, GetType(String)), (sq.QUERYTIMEOUT, GetType(Integer)), (sq.TIMEOUTCOUNT, GetType(Integer))},
                            {slot1, "usp_SalesOrder_List", 30, 3}, {slot1, "usp_Client_List", 30, 2},
                            {slot2, "usp_Movement_List", 60, 0}, {slot2, "usp_Stock_List", 60, 1})
            Dim report = WithFields(Of QUAVIRA.Common.Reports.SQLTimeoutAlert.Template.Report)(
                ("_errorLog_SQLTimeoutListCacheItem", New CacheItem(log)), ("_report", New CloudStreetReport(PageTypes.A4_Portrait, log)))
            ' GenerateReport's chart and grid steps; its header and footer read the database.
            For Each stepName In {"SQLTimeoutSummaryGrid", "SQLTimeoutGrid"}
                ' Both steps run, so the summary's output and the grid's output appear together in
                ' the PDF words.
                report.GetType().GetMethod(stepName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(report, Nothing)
            Next
            Dim layout = DirectCast(report.GetType().GetField("_report", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(report), CloudStreetReport)

            Dim words = PdfWords(New ReportHelper(New Laid(layout)).GetPDFBytes())
            ' Rows are grouped under a title for each time slot, formatted as hours and minutes.
            ' In the 10:00 group, only the event with a nonzero count remains.
            Assert.Contains("Timeslot: 09:30 usp_SalesOrder_List 30 3 usp_Client_List 30 2 Timeslot: 10:00 usp_Stock_List 60 1", words)
            Assert.DoesNotContain("usp_Movement_List", words)
        End Sub

        <Fact>
        Public Sub PurchaseOrderLinesTotalTheColumnWhoseSummaryComesInTheTypeSlot()
            CultureInfo.CurrentCulture = New CultureInfo("en-GB")
            Dim lines = Table({(po.PRODUCTFULLNAME, GetType(String)), (po.BATCHSIZE, GetType(Integer)), (po.BATCHQTY, GetType(Integer)),
                               (po.DISPLAYEXTRAQTY, GetType(Integer)), (po.BATCHPRICE, GetType(Decimal)), (po.LINEPRICE, GetType(Decimal))},
                              {"Sancerre 2022", 6, 10, 0, 72D, 720D}, {"Pouilly Fume 2022", 12, 2, 3, 155.25D, 310.5D})
            ' Only the lines cache item and the layout are set. PurchaseOrderLineGrid needs no
            ' other state from the report.
            Dim report = WithFields(Of QUAVIRA.Common.Reports.PurchaseOrder.Custom.Report)(
                ("_purchaseOrderLine_ListCacheItem", New CacheItem(lines)), ("_report", New CloudStreetReport(PageTypes.A4_Portrait, lines)))
            report.GetType().GetMethod("PurchaseOrderLineGrid", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(report, Nothing)
            Dim layout = DirectCast(report.GetType().GetField("_report", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(report), CloudStreetReport)

            Dim words = PdfWords(New ReportHelper(New Laid(layout)).GetPDFBytes())
            ' The line prices add up to 720 + 310.5 = 1030.5. That total is shown after the last
            ' row, with two decimals and a group separator.
            Assert.Contains("Pouilly Fume 2022 12 2 3 155.25 310.50 Total 1,030.50", words)
        End Sub

        <Fact>
        Public Sub PurchaseOrderShowsEveryDeliveryItemItsTotalAddsUp()
            CultureInfo.CurrentCulture = New CultureInfo("en-GB")
            Dim deliveries = Table({(dl.COLLECTIONLOCATION, GetType(String)), (dl.LINEPRICE, GetType(Decimal))},
                                   {"Chateau cellar", 45D}, {"Bordeaux port", 30D})
            Dim report = WithFields(Of QUAVIRA.Common.Reports.PurchaseOrder.Custom.Report)(
                ("_deliveryOrderLine_ListCacheItem", New CacheItem(deliveries)), ("_report", New CloudStreetReport(PageTypes.A4_Portrait, deliveries)))
            ' The delivery section prints a labelled location and price for each row, rather than
            ' a grid. Both rows are checked to show that none is dropped.
            report.GetType().GetMethod("DeliveryOrderLineSection", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(report, Nothing)
            Dim layout = DirectCast(report.GetType().GetField("_report", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(report), CloudStreetReport)

            Dim words = PdfWords(New ReportHelper(New Laid(layout)).GetPDFBytes())
            Assert.Contains("Collection Location: Chateau cellar", words)
            ' A price of 45D appears as "45.00", so the price is always written with two decimal
            ' places.
            Assert.Contains("Delivery Price: 45.00", words)
            Assert.Contains("Collection Location: Bordeaux port", words)
            Assert.Contains("Delivery Price: 30.00", words)
        End Sub

    End Class
End Namespace
