' Builds the client-facing exception prices report as a single grid on a landscape A4 page. The
' constructor stores the filter values and immediately fetches the matching price list through the
' data layer, throwing if the fetch does not succeed, so a constructed instance holds successfully
' fetched data. GenerateReport then creates a new CloudStreetReport over that data and calls
' ClientPrice_ListGrid to add the grid section, which needs _Report to exist first. This variant
' shows six columns and leaves out the cost, margin, strength and account manager columns of the
' internal variant.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports DataLayer = QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Structures
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections

Namespace Reports.ClientPrice_Client.Excel

    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

        'The report being built in this module
        Private _Report As CloudStreetReport

        ''' <summary>
        ''' Filter values are set only in the constructor and passed once to the data-layer fetch;
        ''' no other method in this class reads them again.
        ''' </summary>
        Private ReadOnly _DBSearchText As String
        Private ReadOnly _ClientID As Integer?
        Private ReadOnly _ClientPriceGroupID As Integer?
        Private ReadOnly _SupplierID As Integer?
        Private ReadOnly _IsAgency As Boolean
        Private ReadOnly _IsVindies As Boolean
        Private ReadOnly _IsAgencyOrVindies As Boolean
        Private ReadOnly _IsNotAgencyAndNotVindies As Boolean
        Private ReadOnly _ProductTypeID As Integer?
        Private ReadOnly _ProductCategoryID As Integer?
        Private ReadOnly _ProductSubCategoryID As Integer?
        Private ReadOnly _IsOrganic As Boolean
        Private ReadOnly _IsBiodynamic As Boolean
        Private ReadOnly _IsFineWine As Boolean
        Private ReadOnly _IsSparkling As Boolean
        Private ReadOnly _IsVegetarian As Boolean
        Private ReadOnly _IsVegan As Boolean
        Private ReadOnly _ProducerID As Integer?
        Private ReadOnly _ProductID As Integer?
        Private ReadOnly _MinProductStrength As Decimal?
        Private ReadOnly _MaxProductStrength As Decimal?
        Private ReadOnly _AccountManagerUID As Integer?

        ''' <summary>
        ''' Result of the data-layer fetch; its Data feeds both the report and the grid section, and
        ''' its Success flag is checked in the constructor.
        ''' </summary>
        Private ReadOnly _ClientPrice_ListCacheItem As CacheItem

        ''' <summary>
        ''' The data is fetched here rather than in GenerateReport, so a failed query surfaces as an
        ''' exception at construction time, and repeated GenerateReport calls reuse the same fetched
        ''' rows.
        ''' </summary>
        Public Sub New(DBSearchText As String, ClientID As Integer?, ClientPriceGroupID As Integer?, SupplierID As Integer?, IsAgency As Boolean, IsVindies As Boolean, IsAgencyOrVindies As Boolean, IsNotAgencyAndNotVindies As Boolean, ProductTypeID As Integer?, ProductCategoryID As Integer?, ProductSubCategoryID As Integer?, IsOrganic As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsSparkling As Boolean, IsVegetarian As Boolean, IsVegan As Boolean, ProducerID As Integer?, ProductID As Integer?, MinProductStrength As Decimal?, MaxProductStrength As Decimal?, AccountManagerUID As Integer?)
            _DBSearchText = DBSearchText
            _ClientID = ClientID
            _ClientPriceGroupID = ClientPriceGroupID
            _SupplierID = SupplierID
            _IsAgency = IsAgency
            _IsVindies = IsVindies
            _IsAgencyOrVindies = IsAgencyOrVindies
            _IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
            _ProductTypeID = ProductTypeID
            _ProductCategoryID = ProductCategoryID
            _ProductSubCategoryID = ProductSubCategoryID
            _IsOrganic = IsOrganic
            _IsBiodynamic = IsBiodynamic
            _IsFineWine = IsFineWine
            _IsSparkling = IsSparkling
            _IsVegetarian = IsVegetarian
            _IsVegan = IsVegan
            _ProducerID = ProducerID
            _ProductID = ProductID
            _MinProductStrength = MinProductStrength
            _MaxProductStrength = MaxProductStrength
            _AccountManagerUID = AccountManagerUID

            ' The argument order here differs from the constructor's parameter order: the account
            ' manager comes second, and the maximum strength comes before the minimum. Adding or
            ' moving a filter must follow the Get signature position by position, not the order of
            ' the constructor's parameters.
            _ClientPrice_ListCacheItem = Helpers.RENNONOR.DataLayer.ClientPrice_List.Get(_DBSearchText, _AccountManagerUID, _ClientID, _IsBiodynamic, _IsFineWine, _IsOrganic, _IsSparkling, _ProducerID, _ProductCategoryID, _ProductID, _ProductSubCategoryID, _ProductTypeID, _SupplierID, _IsAgency, _IsVegan, _IsVegetarian, _IsVindies, _IsAgencyOrVindies, _IsNotAgencyAndNotVindies, _ClientPriceGroupID, _MaxProductStrength, _MinProductStrength)
            ' Without this check, GenerateReport could build a report over the result of a failed
            ' fetch; the failed cache item is handed to the exception.
            If Not (_ClientPrice_ListCacheItem.Success) Then Throw New CacheItemException(_ClientPrice_ListCacheItem, False, False)
        End Sub

        ''' <summary>
        ''' Each call replaces _Report with a new report object, so two calls give two independent
        ''' reports over the same data. The report must be initialised before ClientPrice_ListGrid
        ''' runs, because that method reads _Report.PageType.
        ''' </summary>
        Public Function GenerateReport() As CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

            'Initialise the report
            _Report = New CloudStreetReport(PageTypes.A4_Landscape, _ClientPrice_ListCacheItem.Data)

            'Add report sections

            ClientPrice_ListGrid()

            Return _Report

        End Function

        Public ReadOnly Property DocumentFileName() As String Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName
            Get
                ' Constant whatever filters were used, so every client report gets the same file
                ' name, distinct from the internal variant's.
                Return "Exception Prices Client Report"
            End Get
        End Property

        ''' <summary>
        ''' Displays a grid of data with column headers (like an Excel spreadsheet)
        ''' </summary>
        Private Sub ClientPrice_ListGrid()

            'Define the grid section and add columns to it
            Dim Section As New GridSection(_Report.PageType, _ClientPrice_ListCacheItem.Data, AbstractBorderType.Header_Sides_Grid)

            Section.AddColumn(ClientPrice_List.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client", , , 200)
            Section.AddColumn(ClientPrice_List.Fields.PRODUCTFULLNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product", , , 250)
            ' ControlChars.NewLine inside a header splits it over two lines, here "Product" above
            ' "Type"; the price headers below use the same technique.
            Section.AddColumn(ClientPrice_List.Fields.PRODUCTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product" & ControlChars.NewLine & "Type", , , 200)
            ' "{0:c2}" is the standard .NET currency format with two decimals in the current
            ' culture, so a value of 12.5 shows as the culture's currency symbol with 12.50.
            Section.AddColumn(ClientPrice_List.Fields.ITEMPRICE, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Quoted" & ControlChars.NewLine & "Price", , , 90, , , "{0:c2}")
            Section.AddColumn(ClientPrice_List.Fields.REFNO, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Ref No", , , 160)

            'Resale Price
            Section.AddColumn(ClientPrice_List.Fields.CLIENTRESALEPRICE, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Resale" & ControlChars.NewLine & "Price", , , 90, , , "{0:c2}")

            ' Attaches the finished grid to the report created in GenerateReport; without this
            ' call the returned report would have no grid.
            _Report.AddSection(Section, SpacerType.Line)

        End Sub


    End Class

End Namespace
