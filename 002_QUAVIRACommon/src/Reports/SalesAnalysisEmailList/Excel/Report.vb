' Builds an Excel-targeted email list of client names, order contact first and last names, email
' addresses and invoice postcodes from a sales-analysis query. The constructor stores forty filter
' values and runs the data-layer query straight away. It throws a CacheItemException when that
' lookup is not successful, so a constructed Report always holds successful data. GenerateReport
' then wraps that data in an A4 landscape CloudStreetReport and adds a single grid section to it.
' The fetched CacheItem is the shared state, while a new report object is created on each
' GenerateReport call.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Builders
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Elements
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures

Namespace Reports.SalesAnalysisEmailList.Excel
  Public Class Report
    Implements IReport

    ''' <summary>
    ''' Fixed name exposed through IReport; it does not change with the filters, so every run of
    ''' this report carries the same document name.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Email List Report" Implements IReport.DocumentFileName

    ''' <summary>
    ''' Assigned only in GenerateReport and then read by the grid builder for its page type and as
    ''' the target of AddSection; it is Nothing until GenerateReport has run.
    ''' </summary>
    Private _report As CloudStreetReport

    Private ReadOnly _dateFrom As Date?
    Private ReadOnly _dateTo As Date?
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _clientPriceGroupID As Integer?
    Private ReadOnly _filterSaleLocationID As Integer?
    Private ReadOnly _dispatchLocationID As Integer?
    Private ReadOnly _isTilburyDispatch As Boolean
    Private ReadOnly _clientTypeID As Integer?
    Private ReadOnly _deliveryMethodID As Integer?
    Private ReadOnly _productID As Integer?
    Private ReadOnly _productTypeID As Integer?
    Private ReadOnly _productCategoryID As Integer?
    Private ReadOnly _productSubCategoryID As Integer?
    Private ReadOnly _isOrganic As Boolean
    Private ReadOnly _isBiodynamic As Boolean
    Private ReadOnly _isFineWine As Boolean
    Private ReadOnly _isSparkling As Boolean
    Private ReadOnly _isVegetarian As Boolean
    Private ReadOnly _isVegan As Boolean
    Private ReadOnly _productTagID As Integer?
    Private ReadOnly _regionID As Integer?
    Private ReadOnly _producerID As Integer?
    Private ReadOnly _supplierID As Integer?
    Private ReadOnly _isAgency As Boolean
    Private ReadOnly _isVindies As Boolean
    Private ReadOnly _isAgencyOrVindies As Boolean
    Private ReadOnly _isNotAgencyAndNotVindies As Boolean
    Private ReadOnly _stockTypeID As Integer?
    Private ReadOnly _varietyID As Integer?
    Private ReadOnly _colourID As Integer?
    Private ReadOnly _minProductStrength As Decimal?
    Private ReadOnly _maxProductStrength As Decimal?
    Private ReadOnly _filterOrderStatusID As Integer?
    Private ReadOnly _accountManagerUID As Integer?
    Private ReadOnly _saleByUID As Integer?
    Private ReadOnly _paymentMethodID As Integer?
    Private ReadOnly _isNotDelivery As Boolean
    Private ReadOnly _isDelivery As Boolean
    Private ReadOnly _isCredit As Boolean

    ''' <summary>
    ''' Result of the single data-layer query made in the constructor; both the report and its grid
    ''' read its Data, so repeated GenerateReport calls render the same rows without querying again.
    ''' </summary>
    Private ReadOnly _salesOrderLine_SalesAnalysis_EMailAddressCacheItem As CacheItem

    ''' <summary>
    ''' Copies each filter into its read-only field and then fetches the data, so a data-layer
    ''' failure surfaces when the object is created rather than when the report is generated.
    ''' </summary>
    Public Sub New(DateFrom As Date?, DateTo As Date?, DBSearchText As String, ClientID As Integer?, ClientPriceGroupID As Integer?, FilterSaleLocationID As Integer?, DispatchLocationID As Integer?, IsTilburyDispatch As Boolean, ClientTypeID As Integer?, DeliveryMethodID As Integer?, ProductID As Integer?, ProductTypeID As Integer?, ProductCategoryID As Integer?, ProductSubCategoryID As Integer?, IsOrganic As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsSparkling As Boolean, IsVegetarian As Boolean, IsVegan As Boolean, ProductTagID As Integer?, RegionID As Integer?, ProducerID As Integer?, SupplierID As Integer?, IsAgency As Boolean, IsVindies As Boolean, IsAgencyOrVindies As Boolean, IsNotAgencyAndNotVindies As Boolean, StockTypeID As Integer?, VarietyID As Integer?, ColourID As Integer?, MinProductStrength As Decimal?, MaxProductStrength As Decimal?, FilterOrderStatusID As Integer?, AccountManagerUID As Integer?, SaleByUID As Integer?, PaymentMethodID As Integer?, IsNotDelivery As Boolean, IsDelivery As Boolean, IsCredit As Boolean)

      _dateFrom = DateFrom
      _dateTo = DateTo
      _dBSearchText = DBSearchText
      _clientID = ClientID
      _clientPriceGroupID = ClientPriceGroupID
      _filterSaleLocationID = FilterSaleLocationID
      _dispatchLocationID = DispatchLocationID
      _isTilburyDispatch = IsTilburyDispatch
      _clientTypeID = ClientTypeID
      _deliveryMethodID = DeliveryMethodID
      _productID = ProductID
      _productTypeID = ProductTypeID
      _productCategoryID = ProductCategoryID
      _productSubCategoryID = ProductSubCategoryID
      _isOrganic = IsOrganic
      _isBiodynamic = IsBiodynamic
      _isFineWine = IsFineWine
      _isSparkling = IsSparkling
      _isVegetarian = IsVegetarian
      _isVegan = IsVegan
      _productTagID = ProductTagID
      _regionID = RegionID
      _producerID = ProducerID
      _supplierID = SupplierID
      _isAgency = IsAgency
      _isVindies = IsVindies
      _isAgencyOrVindies = IsAgencyOrVindies
      _isNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
      _stockTypeID = StockTypeID
      _varietyID = VarietyID
      _colourID = ColourID
      _minProductStrength = MinProductStrength
      _maxProductStrength = MaxProductStrength
      _filterOrderStatusID = FilterOrderStatusID
      _accountManagerUID = AccountManagerUID
      _saleByUID = SaleByUID
      _paymentMethodID = PaymentMethodID
      _isNotDelivery = IsNotDelivery
      _isDelivery = IsDelivery
      _isCredit = IsCredit


      ' Arguments follow the data layer's parameter order, not the constructor's; for example
      ' _accountManagerUID comes right after _dBSearchText. Many share the types Integer? or
      ' Boolean, so swapping two would still compile but bind a value to the wrong filter; check
      ' any edit against the Get signature.
      _salesOrderLine_SalesAnalysis_EMailAddressCacheItem = Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.Get(_dateFrom, _dateTo, _dBSearchText, _accountManagerUID, _clientID, _clientPriceGroupID, _clientTypeID, _colourID, _isBiodynamic, _isFineWine, _isOrganic, _isSparkling, _paymentMethodID,
        _producerID, _productCategoryID, _productID, _productSubCategoryID, _productTagID, _productTypeID, _regionID, _saleByUID, _stockTypeID, _supplierID, _varietyID, _filterOrderStatusID, _filterSaleLocationID, _isAgency, _isVegan, _isVegetarian, _isVindies, _isAgencyOrVindies, _isNotAgencyAndNotVindies, _isCredit, _isDelivery, _isNotDelivery, _deliveryMethodID, _maxProductStrength, _minProductStrength, _dispatchLocationID, _isTilburyDispatch)

      ' Aborts construction when the lookup did not succeed, handing the CacheItem itself to the
      ' exception.
      If (Not _salesOrderLine_SalesAnalysis_EMailAddressCacheItem.Success) Then
        Throw New CacheItemException(_salesOrderLine_SalesAnalysis_EMailAddressCacheItem, False, False)
      End If

    End Sub

    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

      ' This assignment must come before the grid method, which reads _report.PageType and adds
      ' its section to _report; without it that method would fail on Nothing.
      _report = New CloudStreetReport(PageTypes.A4_Landscape, _salesOrderLine_SalesAnalysis_EMailAddressCacheItem.Data)

      SalesOrderLine_SalesAnalysis_EMailAddressGrid()

      Return _report

    End Function


    ''' <summary>
    ''' Defines one grid of five text columns bound to SalesOrderLine_SalesAnalysis_EMailAddress
    ''' fields and attaches it to the current report.
    ''' </summary>
    Private Sub SalesOrderLine_SalesAnalysis_EMailAddressGrid()

      ' The grid takes its page type from _report, so its layout matches the A4 landscape page
      ' chosen in GenerateReport, and it reads the same Data the report was built on.
      Dim gs = New GridSection(_report.PageType, _salesOrderLine_SalesAnalysis_EMailAddressCacheItem.Data, AbstractBorderType.Bottom, False, 8, False, , False, False, "Total")

      gs.AddColumn(SalesOrderLine_SalesAnalysis_EMailAddress.Fields.ClientName, ColumnType.Text, , , "Client")
      gs.AddColumn(SalesOrderLine_SalesAnalysis_EMailAddress.Fields.OrderContactFirstName, ColumnType.Text, , , "Contact First Name")
      gs.AddColumn(SalesOrderLine_SalesAnalysis_EMailAddress.Fields.OrderContactLastName, ColumnType.Text, , , "Contact Last Name")
      gs.AddColumn(SalesOrderLine_SalesAnalysis_EMailAddress.Fields.OrderContactEmail, ColumnType.Text, , , "Email")
      ' vbCrLf splits this header over two lines, Invoice above Postcode; this is the only column
      ' given a width, 90, while the other four pass none.
      gs.AddColumn(SalesOrderLine_SalesAnalysis_EMailAddress.Fields.InvoicePostcode, ColumnType.Text, , , "Invoice" & vbCrLf & "Postcode", , , 90)

      ' Without this call the grid is built but never appears in the returned report.
      _report.AddSection(gs)

    End Sub

  End Class

End Namespace
