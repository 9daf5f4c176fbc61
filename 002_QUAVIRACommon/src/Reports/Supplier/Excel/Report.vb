' Builds a landscape A4 grid report listing suppliers from data fetched once, when the object is
' constructed. The constructor passes the search text, active flag, supplier type and currency to
' the lookup and throws if it failed. GenerateReport then creates a report over that data and
' calls Supplier_ListGrid, which relies on the _report field already being set. All five columns
' are text and none has a footer total.
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Structures

Namespace Reports.Supplier.Excel

    Public Class Report
        Implements CloudStreet.Reporting.Interfaces.IReport

#Region "Private Variables"

        Private _report As CloudStreetReport

        Private ReadOnly _dBSearchText As String
        Private ReadOnly _supplierTypeID As Integer?
        Private ReadOnly _currencyID As Integer?
        Private ReadOnly _isActive As Boolean

        ''' <summary>
        ''' Loaded in the constructor and shared by every GenerateReport call, so the rows reflect
        ''' the moment of construction.
        ''' </summary>
        Private ReadOnly _supplier_ListCacheItem As CacheItem

#End Region

#Region "Public Properties"

        Public ReadOnly Property DocumentFileName As String = "Suppliers Report" Implements CloudStreet.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region "Public Constructors"

        Public Sub New(DBSearchText As String, SupplierTypeID As Integer?, CurrencyID As Integer?, IsActive As Boolean)
            _dBSearchText = DBSearchText
            _supplierTypeID = SupplierTypeID
            _currencyID = CurrencyID
            _isActive = IsActive

            ' _isActive is passed second here although it is the constructor's last parameter.
            ' Keep this order matched to the lookup when either signature changes.
            _supplier_ListCacheItem = Helpers.RENNONOR.DataLayer.Supplier_List.Get(_dBSearchText, _isActive, _supplierTypeID, _currencyID)
            ' A failed lookup ends construction with the cache item wrapped in the exception.
            If Not _supplier_ListCacheItem.Success Then
                Throw New Structures.CacheItemException(_supplier_ListCacheItem)
            End If
        End Sub

#End Region

#Region "Public Functions"

        Public Function GenerateReport() As CloudStreetReport Implements CloudStreet.Reporting.Interfaces.IReport.GenerateReport

            ' Each call creates a new report; Supplier_ListGrid must run after this line because
            ' it reads _report.PageType and adds its section to _report.
            _report = New CloudStreetReport(PageTypes.A4_Landscape, _supplier_ListCacheItem.Data)

            Supplier_ListGrid()

            Return _report
        End Function

#End Region

#Region "Private Subs"

#Region "Supplier Rows"

        Private Sub Supplier_ListGrid()

            Dim supplier_List As New GridSection(_report.PageType, _supplier_ListCacheItem.Data,
                                                                AbstractBorderType.All,
                                                                useFilter:=False,
                                                                footer_font_size:=8,
                                                                showRowNumbers:=False)

            ' Name and address take the widest columns, 400 each, against 90 and 60 for the short
            ' code columns below.
            supplier_List.AddColumn(DAL.Silos.Supplier_List.Fields.SUPPLIERNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Supplier", itemWidth:=400)
            supplier_List.AddColumn(DAL.Silos.Supplier_List.Fields.SHORTADDRESSTEXT, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Address", itemWidth:=400)
            supplier_List.AddColumn(DAL.Silos.Supplier_List.Fields.SUPPLIERTYPENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Type", itemWidth:=90)
            supplier_List.AddColumn(DAL.Silos.Supplier_List.Fields.CURRENCYCODE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Currency", itemWidth:=60)
            supplier_List.AddColumn(DAL.Silos.Supplier_List.Fields.AWRSCODE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "AWRS Code", itemWidth:=90)

            _report.AddSection(supplier_List, SpacerType.Style_Differ)

        End Sub

#End Region

#End Region

    End Class

End Namespace
