' Builds a client statement as an A4 portrait report from cached data for one statement ID. The
' constructor loads the statement row, its sales orders and its receipts. It throws a
' CacheItemException when any load fails or when the statement is not exactly one row, and it
' fixes the agency flag and the file name. GenerateReport then creates the report object and calls
' the private section builders in a fixed order. Each builder appends to the shared _report field,
' so none of them can run before GenerateReport assigns it. The header, footer and bank details
' also read location and config data, and they do so at generation time rather than at
' construction.
Imports QUAVIRA.Common.DAL
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections

Namespace Reports.ClientStatement.Custom

    ''' <summary>
    ''' One instance serves one statement: the cached tables are captured once in the constructor,
    ''' while the report object is rebuilt from them on every GenerateReport call.
    ''' </summary>
    Public Class Report : Implements IReport

        'CONSTRUCTOR VARIABLES
        Private _report As CloudStreetReport
        Private ReadOnly _reportTitle As String
        ''' <summary>
        ''' Holds the single statement row; every list section binds to this table, and the file
        ''' name, agency flag and location ID are all read from its row 0.
        ''' </summary>
        Private ReadOnly _clientStatementCacheItem As Framework.CacheItem
        ''' <summary>
        ''' Holds the invoice rows for the statement; only Success is checked, so it may hold any
        ''' number of rows, including none.
        ''' </summary>
        Private ReadOnly _clientStatementSalesOrderCacheItem As Framework.CacheItem
        ''' <summary>
        ''' Holds the receipt rows for the statement; as with the sales orders, no row count is
        ''' enforced.
        ''' </summary>
        Private ReadOnly _clientStatementReceiptCacheItem As Framework.CacheItem
        ''' <summary>
        ''' Drives the choice between the two logos, the two footer texts and the two bank detail
        ''' texts, so all three switch together.
        ''' </summary>
        Private ReadOnly _isWWAgency As Boolean


        'PUBLIC PROPERTIES
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName


        'CONSTRUCTOR
        Public Sub New(clientStatementID As Integer?)
            'Get Data from Cache
            _clientStatementCacheItem = Helpers.RENNONOR.DataLayer.ClientStatement.Get(clientStatementID)
            ' Both checks run before any Rows(0) access below, so a missing or duplicated
            ' statement throws here rather than as an index error; the second constructor form is
            ' used for the row-count case.
            If Not _clientStatementCacheItem.Success Then Throw New Structures.CacheItemException(_clientStatementCacheItem)
            If Not _clientStatementCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_clientStatementCacheItem, True)

            ' For the two child tables only Success is checked; an empty result is not treated as
            ' an error here.
            _clientStatementSalesOrderCacheItem = Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.Get(clientStatementID)
            If Not _clientStatementSalesOrderCacheItem.Success Then Throw New Structures.CacheItemException(_clientStatementSalesOrderCacheItem)

            _clientStatementReceiptCacheItem = Helpers.RENNONOR.DataLayer.ClientStatementReceipt.Get(clientStatementID)
            If Not _clientStatementReceiptCacheItem.Success Then Throw New Structures.CacheItemException(_clientStatementReceiptCacheItem)

            ' Field(Of Boolean) needs a non-null value, so a DBNull agency flag throws here
            ' instead of defaulting to False.
            _isWWAgency = _clientStatementCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ClientStatement.Fields.ISWWAGENCY)

            'Set Global Report Elements
            _reportTitle = "STATEMENT"

            ' The property starts as Nothing, so &= yields just the new text; for example,
            ' statement text 101 and client name ClientA give "Client Statement - 101 - ClientA".
            ' A null field interpolates as an empty string.
            DocumentFileName &= $"Client Statement - {_clientStatementCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.ClientStatement.Fields.STATEMENTNOTEXT)} - {_clientStatementCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.ClientStatement.Fields.CLIENTNAME)}"

        End Sub


        'METHODS
        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            'Create the report on the statement data
            _report = New CloudStreetReport(PageTypes.A4_Portrait,
                                            _clientStatementCacheItem.Data)

            ' Each call appends to _report, so this order is the order in which the sections are
            ' added, and moving a line moves that block of the statement.
            HeaderFooterSection()
            ClientStatement_AddressSection()
            ClientStatement_SummarySection()
            ClientStatementSalesOrderGrid()
            ClientStatementReceiptGrid()
            ClientStatement_AgedDebtSection()
            BankDetailsTextSection()

            Return _report

        End Function


        'PRIVATE ROUTINES
        Private Sub HeaderFooterSection()

            ' The location ID comes from the statement row as a nullable Integer, and
            ' LocationHeader throws unless that lookup returns exactly one location row.
            _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle,
                                                                 _clientStatementCacheItem.Data.Rows(0).
                                                                     Field(Of Integer?)(
                                                                     DAL.Silos.ClientStatement.Fields.LOCATIONID),
                                                                 _isWWAgency))
            ' The footer does its own config and system date-time lookups, which can throw
            ' independently of the statement data.
            _report.AddFooterSection(CustomCommon.StandardFooter(_isWWAgency))

        End Sub

        Private Sub ClientStatement_AddressSection()

            ' Binds to the statement table, so the address field below resolves against the single
            ' statement row.
            Dim _
                listSection As _
                    New ListSection(_report.PageType, _clientStatementCacheItem.Data,
                                    borderWidth:=8,
                                    paddingBottom:=20)
            With listSection.NewColumn(width:=140, paddingBottom:=30)
                .AddItem("Statement To:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.ADDRESSTEXT)
            End With
            _report.AddSection(listSection, spacerType:=SpacerTypes.Mini)

        End Sub

        Private Sub ClientStatement_SummarySection()

            Dim _
                listSection As _
                    New ListSection(_report.PageType, _clientStatementCacheItem.Data,
                                    borderWidth:=8,
                                    paddingBottom:=20)
            With listSection.NewColumn(width:=140, paddingBottom:=30)

                ' This is a label-only banner item: it has no fieldName and uses the shared report
                ' colours to head the block.
                .AddItem("STATEMENT SUMMARY",
                         isBold:=True,
                         backColour:=REPORTSV.ReportBackColour,
                         foreColour:=REPORTSV.ReportForeColour,
                         underLineBackColour:=REPORTSV.ReportBackColour,
                         underLineForeColour:=REPORTSV.ReportForeColour)
                ' The date format renders an abbreviated day name, a two-digit day, an abbreviated
                ' month and a four-digit year.
                .AddItem("Statement Date:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.STATEMENTDATE,
                         formatString:="{0:ddd dd MMM yyyy}")
                .AddItem("Statement No:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.STATEMENTNO)
                ' {0:c2} uses the current culture's currency symbol with two decimals, so 1234.5
                ' is shown as 1,234.50 after that culture's symbol.
                .AddItem("Sales:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.SALETOTAL,
                         formatString:="{0:c2}")
                .AddItem("Payments:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.RECEIPTTOTAL,
                         formatString:="{0:c2}")
                .AddItem("Current Balance:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.STATEMENTBALANCE,
                         formatString:="{0:c2}")
                .AddItem("Notes:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.NOTES)
            End With
            _report.AddSection(listSection, spacerType:=SpacerTypes.Mini)

        End Sub

        Private Sub ClientStatementSalesOrderGrid()

            ' Binds to the sales order table, so the grid shows one row per invoice;
            ' groupFooterText labels the summary row that the Sum column produces.
            Dim _
                grid As _
                    New GridSection(_report.PageType, _clientStatementSalesOrderCacheItem.Data,
                                    borderType:=AbstractBorderTypes.Control,
                                    headerFontSize:=8,
                                    groupFooterText:="Total")

            grid.AddColumn(dataColumnName:=DAL.Silos.ClientStatementSalesOrder.Fields.INVOICEDATE,
                           width:=120,
                           type:=ColumnTypes.DateTime_NZ,
                           itemAlignH:=AlignmentH.Left,
                           headingText:="INVOICES",
                           formatString:="{0:ddd dd MMM yyyy}")
            grid.AddColumn(dataColumnName:=DAL.Silos.ClientStatementSalesOrder.Fields.SALESORDERNOTEXT,
                           type:=ColumnTypes.String,
                           headingText:="Invoice No")
            ' The amount columns are typed as String but carry a currency format; only the Unpaid
            ' Amount column has a summary, so Invoice Amount gets no total.
            grid.AddColumn(width:=140,
                           dataColumnName:=DAL.Silos.ClientStatementSalesOrder.Fields.NETTOTALINCVAT,
                           type:=ColumnTypes.String,
                           formatString:="{0:c2}",
                           headingText:="Invoice Amount")
            ' Sums over every invoice row; for example, unpaid amounts of 40.00 and 10.00 give a
            ' Total of 50.00.
            grid.AddColumn(width:=140,
                           dataColumnName:=DAL.Silos.ClientStatementSalesOrder.Fields.UNALLOCATEDAMT,
                           type:=ColumnTypes.String,
                           formatString:="{0:c2}",
                           summaryType:=ColumnSummaryTypes.Sum,
                           headingText:="Unpaid Amount")

            _report.AddSection(grid, spacerType:=SpacerTypes.Mini)

        End Sub

        Private Sub ClientStatementReceiptGrid()

            ' Uses the same layout as the invoice grid but binds to the receipt table, so here the
            ' summed column is the unallocated receipt amount.
            Dim _
                grid As _
                    New GridSection(_report.PageType, _clientStatementReceiptCacheItem.Data,
                                    borderType:=AbstractBorderTypes.Control,
                                    headerFontSize:=8,
                                    groupFooterText:="Total")

            grid.AddColumn(dataColumnName:=DAL.Silos.ClientStatementReceipt.Fields.RECEIPTDATETIME,
                           width:=120,
                           type:=ColumnTypes.DateTime_NZ,
                           itemAlignH:=AlignmentH.Left,
                           headingText:="PAYMENTS",
                           formatString:="{0:ddd dd MMM yyyy}")
            grid.AddColumn(dataColumnName:=DAL.Silos.ClientStatementReceipt.Fields.PAYMENTMETHODNAME,
                           type:=ColumnTypes.String,
                           headingText:="Payment Method")
            grid.AddColumn(width:=140,
                           dataColumnName:=DAL.Silos.ClientStatementReceipt.Fields.RECEIPTAMT,
                           type:=ColumnTypes.String,
                           formatString:="{0:c2}",
                           headingText:="Payment Amount")
            grid.AddColumn(width:=140,
                           dataColumnName:=DAL.Silos.ClientStatementReceipt.Fields.UNALLOCATEDAMT,
                           type:=ColumnTypes.String,
                           formatString:="{0:c2}",
                           summaryType:=ColumnSummaryTypes.Sum,
                           headingText:="Unallocated Amount")

            _report.AddSection(grid, spacerType:=SpacerTypes.Mini)

        End Sub

        Private Sub ClientStatement_AgedDebtSection()

            ' Unlike the other list sections, this one sets setInvisibleGroupHeight and a labels
            ' indent of 100, and it right-aligns all five aging bucket values taken from the same
            ' statement row.
            Dim _
                listSection As _
                    New ListSection(_report.PageType, _clientStatementCacheItem.Data,
                                    setInvisibleGroupHeight:=True,
                                    borderWidth:=8,
                                    paddingBottom:=20)
            With listSection.NewColumn(width:=140, labelsIndent:=100, paddingBottom:=30)
                .AddItem("AGED DEBT",
                         isBold:=True,
                         backColour:=REPORTSV.ReportBackColour,
                         foreColour:=REPORTSV.ReportForeColour,
                         underLineBackColour:=REPORTSV.ReportBackColour,
                         underLineForeColour:=REPORTSV.ReportForeColour)
                .AddItem("Current:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.AGECURRENT,
                         formatString:="{0:c2}",
                         valueAlignH:=AlignmentH.Right)
                .AddItem("30 Days:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.AGE30DAYS,
                         formatString:="{0:c2}",
                         valueAlignH:=AlignmentH.Right)
                .AddItem("60 Days",
                         fieldName:=DAL.Silos.ClientStatement.Fields.AGE60DAYS,
                         formatString:="{0:c2}",
                         valueAlignH:=AlignmentH.Right)
                .AddItem("90 Days",
                         fieldName:=DAL.Silos.ClientStatement.Fields.AGE90DAYS,
                         formatString:="{0:c2}",
                         valueAlignH:=AlignmentH.Right)
                .AddItem("90+ Days:",
                         fieldName:=DAL.Silos.ClientStatement.Fields.AGEOLDERDAYS,
                         formatString:="{0:c2}",
                         valueAlignH:=AlignmentH.Right)
            End With

            _report.AddSection(listSection, spacerType:=SpacerTypes.Mini)

        End Sub

        Private Sub BankDetailsTextSection()

            ' Config is fetched here separately from the fetch inside StandardFooter, and it must
            ' again be exactly one row before Rows(0) is read.
            Dim _
                configCacheItem As _
                    Framework.CacheItem = Helpers.RENNONOR.DataLayer.Config.Get()
            If Not configCacheItem.Success Then Throw New Structures.CacheItemException(configCacheItem)
            If Not configCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(configCacheItem, True)

            ' The agency flag picks the bank text in the same way the footer picks its text.
            Dim _
                bankDetailsText As String =
                    If(_isWWAgency,
                       configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.WWAGENCYBANKDETAILSTEXT),
                       configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.BANKDETAILSTEXT))

            _report.AddTextSection(text:=bankDetailsText,
                                   paddingTop:=0)

        End Sub

    End Class

End Namespace
