' Builds an A4 landscape report of broking client prices. It is filtered by search text, selling
' client, product type, category, subcategory, producer, product and six product attribute flags.
' The constructor fetches the matching rows at once and throws if the fetch fails, so an instance
' only exists with data loaded. GenerateReport wraps that data in a new CloudStreetReport.
' BrokingClientPriceGrid then adds one grid section over the same data, taking the page type from
' the report just created.
Option Explicit On
Option Strict On

Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.BL.BusinessObjects
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Reports.BrokingClientPrice.Excel
    Public Class Report
        Implements IReport

#Region "Instance fields"

        Private _report As CloudStreetReport

        Private ReadOnly _dBSearchText As String
        Private ReadOnly _sellingClientID As Integer?
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productCategoryID As Integer?
        Private ReadOnly _productSubCategoryID As Integer?
        ''' <summary>
        ''' The six attribute flags are plain Boolean rather than nullable like the ID filters, so
        ''' each one passes a definite True or False to the fetch.
        ''' </summary>
        Private ReadOnly _isOrganic As Boolean
        Private ReadOnly _isBiodynamic As Boolean
        Private ReadOnly _isFineWine As Boolean
        Private ReadOnly _isSparkling As Boolean
        Private ReadOnly _isVegetarian As Boolean
        Private ReadOnly _isVegan As Boolean
        Private ReadOnly _producerID As Integer?
        Private ReadOnly _productID As Integer?
        ''' <summary>
        ''' Holds the fetch result. Its Data is shared by the report and the grid, and later
        ''' GenerateReport calls reuse it without querying again.
        ''' </summary>
        Private ReadOnly _brokingClientPriceCacheItem As CacheItem

#End Region

#Region "Properties"

        Public ReadOnly Property DocumentFileName As String = "Broking Client Prices Report" Implements IReport.DocumentFileName

#End Region

#Region "Constructors"

        Public Sub New(ByVal DBSearchText As String, ByVal SellingClientID As Integer?, ByVal ProductTypeID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal IsOrganic As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsSparkling As Boolean, ByVal IsVegetarian As Boolean, ByVal IsVegan As Boolean, ByVal ProducerID As Integer?, ByVal ProductID As Integer?)
            _dBSearchText = DBSearchText
            _sellingClientID = SellingClientID
            _productTypeID = ProductTypeID
            _productCategoryID = ProductCategoryID
            _productSubCategoryID = ProductSubCategoryID
            _isOrganic = IsOrganic
            _isBiodynamic = IsBiodynamic
            _isFineWine = IsFineWine
            _isSparkling = IsSparkling
            _isVegetarian = IsVegetarian
            _isVegan = IsVegan
            _producerID = ProducerID
            _productID = ProductID

            ' Arguments are positional in the order Get expects, which differs from the
            ' constructor's. Swapping two values of the same type, such as two Booleans or two
            ' Integer? IDs, would still compile under Option Strict and silently change the
            ' filter.
            _brokingClientPriceCacheItem = RENNONOR.DataLayer.BrokingClientPrice.Get(_dBSearchText, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _producerID, _productCategoryID, _productID, _productSubCategoryID, _productTypeID, _sellingClientID, _isVegan, _isVegetarian)
            ' Failing here surfaces the error when the report is constructed rather than during
            ' generation.
            If Not _brokingClientPriceCacheItem.Success Then
                Throw New CacheItemException(_brokingClientPriceCacheItem, False, False)
            End If
        End Sub

#End Region

#Region "GenerateReport"

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            ' A new report replaces any previous _report on each call, so sections from an earlier
            ' call are not carried over.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, data:=_brokingClientPriceCacheItem.Data)

            BrokingClientPriceGrid()

            Return _report
        End Function

#End Region

#Region "BrokingClientPrice"
        Private Sub BrokingClientPriceGrid()
            ' A totalLabel is supplied, but none of the columns below set a summaryType, unlike
            ' the bonded stock grid. No column therefore asks for a summed figure.
            Dim gs As New GridSection(_report.PageType, data:=_brokingClientPriceCacheItem.Data, borderType:=AbstractBorderType.AllInside, fontSize:=8, totalLabel:="Total")
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.SELLINGCLIENTNAME, headerText:="Selling Client", headertextAllignement:=AlignmentH.Left)
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.PRODUCTFULLNAME, headerText:="Product", headertextAllignement:=AlignmentH.Left)
            ' The c2 format shows currency with two decimals in the current culture, so 12.5
            ' appears as 12.50 with that culture's symbol.
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.ITEMPRICEEXCVAT, headerText:="DP Broking " & vbCrLf & " Price Exc VAT", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=90, numberFormat:="{0:c2}")
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.COMMISSIONEXCVAT, headerText:="Commission" & vbCrLf & "Exc VAT", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=90, numberFormat:="{0:c2}")
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.COMMISSIONVAT, headerText:="Commission" & vbCrLf & "VAT", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=90, numberFormat:="{0:c2}")
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.COMMISSIONINCVAT, headerText:="Commission" & vbCrLf & "Inc VAT", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=90, numberFormat:="{0:c2}")
            ' The p2 format multiplies by 100 before formatting, so the field must hold a
            ' fraction. A value of 0.125 appears as 12.50 with a percent sign, while a stored 12.5
            ' would show as 1,250.00.
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.COMMISSIONPERCENT, headerText:="Commission" & vbCrLf & "Percent", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=90, numberFormat:="{0:p2}")
            gs.AddColumn(DAL.Silos.BrokingClientPrice.Fields.RETAILPRICEEXCVAT, headerText:="Standard" & vbCrLf & "Price Exc VAT", headertextAllignement:=AlignmentH.Center, columnType:=ColumnType.Numeric, width:=90, numberFormat:="{0:c2}")

            ' The grid is the only section added, so it forms the whole report body.
            _report.AddSection(gs)
        End Sub
#End Region

    End Class
End Namespace
