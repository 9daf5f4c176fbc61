' Builds the combined broking stock report as one A4 landscape grid, ready to export. The
' constructor takes the optional client, product, location, vintage and region filters. It fetches
' the matching rows at once through DataLayer.BrokingStock_CombinedList and throws if the fetch
' did not succeed, so a constructed Report always holds successful data. GenerateReport then
' creates a CloudStreetReport over that data and calls BrokingStock_CombinedListGrid, which adds
' one GridSection of fifteen columns. The cache item and _report are the state these steps share,
' and the grid method needs GenerateReport to have assigned _report first.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Reports.Common

Namespace Reports.CombinedBroking.Excel

    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Not ReadOnly because every GenerateReport call replaces it. It stays Nothing until the
        ''' first call, and BrokingStock_CombinedListGrid reads its PageType and adds its section to
        ''' it.
        ''' </summary>
        Private _report As CloudStreetReport
        ''' <summary>
        ''' Filter values are nullable, and Nothing means the caller gave no value for that filter.
        ''' Each one is passed to the data layer exactly as received.
        ''' </summary>
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _vintage As Integer?
        Private ReadOnly _filterRegionID As Integer?
        ''' <summary>
        ''' Holds the result of the fetch made in the constructor. Success is checked there, so
        ''' later code reads Data without checking again.
        ''' </summary>
        Private ReadOnly _brokingStock_CombinedListCacheItem As CacheItem

        ''' <summary>
        ''' Fetching here means a failed query surfaces when the object is constructed, before any
        ''' caller can reach GenerateReport.
        ''' </summary>
        Public Sub New(ClientID As Integer?,
                       ProductID As Integer?,
                       LocationID As Integer?,
                       Vintage As Integer?,
                       FilterRegionID As Integer?)
            _clientID = ClientID
            _productID = ProductID
            _locationID = LocationID
            _vintage = Vintage
            _filterRegionID = FilterRegionID

            ' Arguments follow the order Get declares: client, location, product, vintage, region.
            ' The constructor puts product before location instead. Because these are all
            ' Integer?, swapping two of them would still compile, so match them by name when
            ' changing either signature.
            _brokingStock_CombinedListCacheItem = DataLayer.BrokingStock_CombinedList.Get(_clientID, _locationID, _productID, _vintage, _filterRegionID)
            ' An unsuccessful fetch becomes a CacheItemException that carries the whole cache
            ' item, so the caller receives the failure instead of a Report object.
            If Not _brokingStock_CombinedListCacheItem.Success Then
                Throw New CacheItemException(_brokingStock_CombinedListCacheItem)
            End If
        End Sub

        ''' <summary>
        ''' The file name is fixed, so it is the same for every filter combination.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Combined Broking Report" Implements IReport.DocumentFileName

        ''' <summary>
        ''' Each call builds a fresh report from the same cached data without fetching again. Two
        ''' calls therefore give two separate reports with identical content, rather than a second
        ''' grid added to the first.
        ''' </summary>
        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            _report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape,
                                            _brokingStock_CombinedListCacheItem.Data)

            ' Must run after _report is assigned, because the grid reads _report.PageType and adds
            ' itself to _report.
            BrokingStock_CombinedListGrid()

            Return _report
        End Function

        Private Sub BrokingStock_CombinedListGrid()
            ' The section is built over the same Data object handed to the report. Its options are
            ' all positional, so their order must match the GridSection constructor exactly.
            Dim _section = New GridSection(_report.PageType,
                                           _brokingStock_CombinedListCacheItem.Data,
                                           CloudStreet.Reporting.Constants.AbstractBorderType.UL_DL_UR_IL_IR,
                                           False,
                                           8,
                                           False,
                                           Nothing,
                                           False,
                                           False,
                                           "Total",
                                           Nothing,
                                           Nothing,
                                           Nothing,
                                           False,
                                           Nothing,
                                           False)
            ' Columns appear left to right in the order they are added. Each call gives the data
            ' field, value type, summary type, alignment and header text.
            _section.AddColumn(BrokingStock_CombinedList.Fields.STOCKTYPENAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Stock Type",
                               "",
                               Nothing,
                               60)
            _section.AddColumn(BrokingStock_CombinedList.Fields.CLIENTNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Client",
                               "",
                               Nothing,
                               120)
            _section.AddColumn(BrokingStock_CombinedList.Fields.LOCATIONNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Depot",
                               "",
                               Nothing,
                               90)
            _section.AddColumn(BrokingStock_CombinedList.Fields.PRODUCTFULLNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Product",
                               "",
                               Nothing,
                               200)
            ' Vintage is a decimal column formatted with {0:f0}, which shows no decimals and no
            ' group separator. So 2015 prints as 2015, where {0:n0} would print 2,015. It is not
            ' summed.
            _section.AddColumn(BrokingStock_CombinedList.Fields.VINTAGE,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Vintage",
                               "",
                               Nothing,
                               60,
                               format:="{0:f0}")
            _section.AddColumn(BrokingStock_CombinedList.Fields.COUNTRYNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Country",
                               "",
                               Nothing,
                               90)
            _section.AddColumn(BrokingStock_CombinedList.Fields.PARENTREGIONNAME,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Region",
                               "",
                               Nothing,
                               90)
            _section.AddColumn(BrokingStock_CombinedList.Fields.SALESORDERLINENOTEXT,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Line No",
                               "",
                               Nothing,
                               60)
            _section.AddColumn(BrokingStock_CombinedList.Fields.ROTATIONNO,
                               CloudStreet.Reporting.Constants.ColumnType.StringValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Left,
                               "Rotation No",
                               "",
                               Nothing,
                               85)
            ' This is the first of three summed columns. {0:n0} groups thousands and drops
            ' decimals, so a quantity of 1234 shows as 1,234.
            _section.AddColumn(BrokingStock_CombinedList.Fields.STOCKQTY,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Sum,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Item Qty",
                               "",
                               Nothing,
                               50,
                               format:="{0:n0}")
            ' The per-item price is not summed, because adding unit prices across rows would not
            ' give a total value. vbCrLf splits the header over two lines. {0:c2} shows 12.5 as
            ' 12.50 with the current culture's currency symbol.
            _section.AddColumn(BrokingStock_CombinedList.Fields.ITEMPRICEEXCVAT,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Selling Price" & vbCrLf & "Exc VAT",
                               "",
                               Nothing,
                               70,
                               format:="{0:c2}")
            ' Summed, so the section carries an overall selling value across all listed rows.
            _section.AddColumn(BrokingStock_CombinedList.Fields.TOTALSELLINGVALUE,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Sum,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Total Selling" & vbCrLf & "Value",
                               "",
                               Nothing,
                               70,
                               format:="{0:c2}")
            ' Not summed, in the same way as the selling price column.
            _section.AddColumn(BrokingStock_CombinedList.Fields.COMMISSIONEXCVAT,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Commission" & vbCrLf & "Exc VAT",
                               "",
                               Nothing,
                               75,
                               format:="{0:c2}")
            ' The third and last summed column, formatted as currency like the other money
            ' columns.
            _section.AddColumn(BrokingStock_CombinedList.Fields.TOTALBROKINGCLIENTVALUE,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Sum,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Total Broking" & vbCrLf & "Client Value",
                               "",
                               Nothing,
                               70,
                               format:="{0:c2}")
            ' Not summed, so case sizes from different rows are never added together.
            _section.AddColumn(BrokingStock_CombinedList.Fields.BATCHSIZE,
                               CloudStreet.Reporting.Constants.ColumnType.DecimalValue,
                               CloudStreet.Reporting.Constants.ColumnSummaryType.Nothing,
                               CloudStreet.Reporting.Constants.AlignmentH.Right,
                               "Case Size",
                               "",
                               Nothing,
                               50,
                               format:="{0:n0}")
            ' The grid is the report's only section, so the report is complete once it is added
            ' and GenerateReport returns it.
            _report.AddSection(_section, CloudStreet.Reporting.Constants.SpacerType.Auto)
        End Sub

    End Class

End Namespace
