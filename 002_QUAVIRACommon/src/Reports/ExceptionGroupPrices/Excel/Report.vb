' Builds the exception group prices report as a single A4 landscape grid. The constructor stores
' the filter values and fetches the matching client price group price rows from the data layer
' straight away. If that fetch fails it throws a CacheItemException, so a Report object only
' exists once its data has loaded. GenerateReport then wraps that data in a CloudStreetReport and
' calls ClientPriceGroupPriceGrid. That method reads the report's page type and the same cached
' data to lay out the columns, then adds the grid as a section.
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Silos.Constants
Imports QUAVIRA.Common.DAL.Silos

Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Constants

Namespace Reports.ExceptionGroupPrices.Excel
    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

        Private _report As CloudStreet.Reporting.Rendering.CloudStreetReport

        ''Parameters
        Private ReadOnly _dBSearchText As String
        ''' <summary>
        ''' These filters are nullable, and Nothing is passed to the data layer as it stands.
        ''' </summary>
        Private ReadOnly _clientPriceGroupID As Integer?
        Private ReadOnly _productTypeID As Integer?
        Private ReadOnly _productID As Integer?
        Private ReadOnly _minProductStrength As Decimal?
        Private ReadOnly _maxProductStrength As Decimal?

        ''CacheItems
        Private ReadOnly _clientPriceGroupPriceCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

#Region "Constructors"
        Public Sub New(DBSearchText As String, ClientPriceGroupID As Integer?, ProductTypeID As Integer?, ProductID As Integer?, MinProductStrength As Decimal?, MaxProductStrength As Decimal?)

            ''Set download file name
            DocumentFileName = "Exception Group Prices Report"

            ''Set parameters
            _dBSearchText = DBSearchText
            _clientPriceGroupID = ClientPriceGroupID
            _productTypeID = ProductTypeID
            _productID = ProductID
            _minProductStrength = MinProductStrength
            _maxProductStrength = MaxProductStrength

            ''Populate cacheitems
            _clientPriceGroupPriceCacheItem = DataLayer.ClientPriceGroupPrice.Get(_clientPriceGroupID, _productID, _productTypeID, _dBSearchText, _maxProductStrength, _minProductStrength)
            ' The Get call above takes the maximum strength before the minimum, which is the
            ' reverse of this constructor's order, so keep that order when editing it. A failed
            ' fetch stops construction here, so GenerateReport never works from a failed cache
            ' item.
            If Not _clientPriceGroupPriceCacheItem.Success Then Throw New Structures.CacheItemException(_clientPriceGroupPriceCacheItem, False, False)

        End Sub

#End Region

#Region "Generate Functions"

        Public Function GenerateReport() As CloudStreet.Reporting.Rendering.CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport
            ' _report must be assigned before ClientPriceGroupPriceGrid runs, because that method
            ' reads _report.PageType and adds its section to _report.
            _report = New CloudStreet.Reporting.Rendering.CloudStreetReport(PageTypes.A4_Landscape, _clientPriceGroupPriceCacheItem.Data)
            ClientPriceGroupPriceGrid()
            Return _report
        End Function

        Private Sub ClientPriceGroupPriceGrid()

            Dim clientPriceGroupPriceGrid As GridSection
            ' The grid is bound to the same data as the report. The three text columns below set
            ' no explicit width, while each numeric column fixes its width at 90.
            clientPriceGroupPriceGrid = New GridSection(_report.PageType, _clientPriceGroupPriceCacheItem.Data, AbstractBorderType.Full_Border, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPNAME, CloudStreet.Reporting.Constants.ColumnType.Text, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, "Exception Group")
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.PRODUCTTYPENAME, CloudStreet.Reporting.Constants.ColumnType.Text, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, "Product Type")
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.PRODUCTNAME, CloudStreet.Reporting.Constants.ColumnType.Text, Nothing, CloudStreet.Reporting.Constants.AlignmentH.Left, "Product")
            ' c2 formats as currency with two decimals in the current culture, so 12.5 shows as
            ' £12.50 under a UK culture.
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.ITEMPRICE, ColumnType.Decimal, Nothing, AlignmentH.Right, "Quoted" & vbCrLf & "Price", , , 90, , , "{0:c2}")
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.ITEMCOSTPRICE, ColumnType.Decimal, Nothing, AlignmentH.Right, "Avg Cost" & vbCrLf & "Price", , , 90, , , "{0:c2}")
            ' p1 multiplies by 100, so the margin must be stored as a fraction: 0.253 renders as
            ' 25.3%.
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.MARGIN, ColumnType.Decimal, Nothing, AlignmentH.Right, "Margin", , , 90, , , "{0:p1}")
            ' f0 rounds to a whole number, so 12.6 days shows as 13.
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.DAYSSINCELASTSALE, ColumnType.Decimal, Nothing, AlignmentH.Right, "Days Since" & vbCrLf & "Last Sale", , , 90, , , "{0:f0}")
            ' p2 also multiplies by 100, so a strength of 0.4 shows as 40.00%. The (%) header
            ' therefore assumes the stored value is a fraction.
            clientPriceGroupPriceGrid.AddColumn(ClientPriceGroupPrice.Fields.PRODUCTSTRENGTH, ColumnType.Decimal, Nothing, AlignmentH.Right, "Strength" & vbCrLf & "(%)", , , 90, , , "{0:p2}")

            _report.AddSection(clientPriceGroupPriceGrid, CloudStreet.Reporting.Constants.SpacerType.Full)

        End Sub

#End Region

    End Class
End Namespace
