' Builds the internal exception prices report as one grid on a landscape A4 page, with sixteen
' columns that add exception type, strength, VAT-split prices, average cost, margins, days since
' last sale, RRP and account manager to the client variant's columns. The constructor keeps the
' filters and fetches the data up front, throwing when the fetch does not succeed. GenerateReport
' creates the report over that data and then calls ClientPrice_ListGrid, which depends on _Report
' already existing for its page type. The filters and the data-layer call are identical to the
' client variant, so both variants send the same arguments to the same fetch.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports DataLayer = QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Structures
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections

Namespace Reports.ClientPrice_Internal.Excel

    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

        'The report being built in this module
        Private _Report As CloudStreetReport

        ''' <summary>
        ''' Filter values are set only in the constructor and passed once to the data-layer fetch;
        ''' no other method in this class reads them afterwards.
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
        ''' Holds the fetched price list; its Data is shared by the report and the grid section, and
        ''' its Success flag is checked before construction completes.
        ''' </summary>
        Private ReadOnly _ClientPrice_ListCacheItem As CacheItem

        ''' <summary>
        ''' Fetching in the constructor means a failed query raises an exception before
        ''' GenerateReport can ever be called, and repeated GenerateReport calls reuse the same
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

            ' The Get arguments are not in constructor order (for example, the maximum strength
            ' precedes the minimum), so any new or reordered filter must be matched to the Get
            ' signature position by position.
            _ClientPrice_ListCacheItem = Helpers.RENNONOR.DataLayer.ClientPrice_List.Get(_DBSearchText, _AccountManagerUID, _ClientID, _IsBiodynamic, _IsFineWine, _IsOrganic, _IsSparkling, _ProducerID, _ProductCategoryID, _ProductID, _ProductSubCategoryID, _ProductTypeID, _SupplierID, _IsAgency, _IsVegan, _IsVegetarian, _IsVindies, _IsAgencyOrVindies, _IsNotAgencyAndNotVindies, _ClientPriceGroupID, _MaxProductStrength, _MinProductStrength)
            ' Stops construction when the fetch fails, so GenerateReport never works on
            ' unsuccessful data; the failed cache item is passed to the exception.
            If Not (_ClientPrice_ListCacheItem.Success) Then Throw New CacheItemException(_ClientPrice_ListCacheItem, False, False)
        End Sub

        ''' <summary>
        ''' Each call creates a new report, replacing any earlier one in _Report; the report must
        ''' exist before ClientPrice_ListGrid runs, because that method reads _Report.PageType.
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
                ' Fixed name independent of filters, distinguishing this output from the client
                ' variant built from the same data.
                Return "Exception Prices Internal Report"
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
            ' The exception type column appears only in this internal layout, placed between the
            ' product name and the product type.
            Section.AddColumn(ClientPrice_List.Fields.CLIENTPRICETYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Exception" & ControlChars.NewLine & "Type", , , 100)
            Section.AddColumn(ClientPrice_List.Fields.PRODUCTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Product Type", , , 100)
            ' "{0:p2}" is the .NET percent format, which multiplies by 100, so a stored 0.135
            ' shows as 13.50 % and a stored 13.5 would show as 1,350.00 %; the strength field must
            ' therefore hold a fraction.
            Section.AddColumn(ClientPrice_List.Fields.PRODUCTSTRENGTH, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Strength" & ControlChars.NewLine & "(%)", , , 90, , , "{0:p2}")

            ' The prices excluding and including VAT are both shown as currency with two decimals;
            ' each value is read from its own field, and nothing here derives one from the other.
            Section.AddColumn(ClientPrice_List.Fields.PRICEEXCVAT, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Price" & ControlChars.NewLine & "Exc VAT", , , 90, , , "{0:c2}")
            Section.AddColumn(ClientPrice_List.Fields.PRICEINCVAT, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Price" & ControlChars.NewLine & "Inc VAT", , , 90, , , "{0:c2}")
            Section.AddColumn(ClientPrice_List.Fields.ITEMPRICE, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Quoted" & ControlChars.NewLine & "Price", , , 90, , , "{0:c2}")
            ' Average cost is shown with the same two-decimal currency format as the quoted price
            ' beside it, so the two can be compared directly.
            Section.AddColumn(ClientPrice_List.Fields.ITEMCOSTPRICE, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Avg Cost" & ControlChars.NewLine & "Price", , , 90, , , "{0:c2}")

            ' "{0:p1}" shows one decimal place after multiplying by 100, so 0.2345 appears as 23.5
            ' %; the margin is read as supplied by the data layer and is not computed from the
            ' price and cost columns here.
            Section.AddColumn(ClientPrice_List.Fields.MARGIN, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Margin", , , 90, , , "{0:p1}")
            ' "{0:n0}" rounds to a whole number with group separators in the current culture, so
            ' 1234 shows as 1,234; at 60 this is the narrowest column.
            Section.AddColumn(ClientPrice_List.Fields.DAYSSINCELASTSALE, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Days Since" & ControlChars.NewLine & "Last Sale", , , 60, , , "{0:n0}")

            Section.AddColumn(ClientPrice_List.Fields.REFNO, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Ref No", , , 120)

            'Resale Price
            Section.AddColumn(ClientPrice_List.Fields.CLIENTRESALEPRICE, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Resale" & ControlChars.NewLine & "Price", , , 90, , , "{0:c2}")

            ' Uses the same one-decimal percent format as Margin, so the field must hold a
            ' fraction, for example 0.1 for 10.0 %.
            Section.AddColumn(ClientPrice_List.Fields.CLIENTMARGIN, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "Client Margin", , , 90, , , "{0:p1}")
            Section.AddColumn(ClientPrice_List.Fields.RRP, ColumnType.MoneyNoColour, ColumnSummaryType.None, AlignmentH.Right, "RRP", , , 90, , , "{0:c2}")

            ' Account manager names appear only in this internal layout; the client variant has no
            ' equivalent column.
            Section.AddColumn(ClientPrice_List.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Account Manager", , , 100)

            ' Attaches the completed grid to the report created in GenerateReport; without this
            ' call the returned report would contain no grid section.
            _Report.AddSection(Section, SpacerType.Line)

        End Sub


    End Class

End Namespace
