' Builds an A4 landscape pick-list report of bonded stock items, filtered by the values passed to
' the constructor. The constructor does all data loading up front: it turns the product, producer
' and supplier IDs into display names, reads the pick list header row when a pick list ID is
' given, and loads the filtered item list. It throws CacheItemException when a lookup fails or a
' single-record lookup does not return one row. GenerateReport then creates the report over the
' item data and adds the header/footer, an optional client block, a filter summary and the item
' grid, in that order.
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.[Enum]
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Reports.BondedPickList.Custom
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Created only in GenerateReport; the private section builders all write to it, so they must
    ''' not run before GenerateReport has assigned it.
    ''' </summary>
    Dim _report As CloudStreetReport
    ReadOnly _reportTitle, _subTitle As String

    ''' <summary>
    ''' Each name field is filled only when its matching ID has a value. The pick list fields
    ''' (_Notes, _hasClient, _isCBSBondedRedemption, _bondedPickListRef) are read from the header
    ''' row only when a pick list ID is given; otherwise they keep their defaults of Nothing or
    ''' False.
    ''' </summary>
    ReadOnly _bondedPickListID As Integer?, _productID_ProductFullName As String, _productID As Integer?, _producerID_ProducerName As String, _producerID As Integer?, _purchaseOrderNo As Integer?, _supplierID_SupplierName As String, _supplierID As Integer?, _dbSearchText As String, _isNotZero As Boolean, _hasStock As Boolean, _hasClient As Boolean, _isCBSBondedRedemption As Boolean, _Notes As String, _bondedPickListRef As String
    ''' <summary>
    ''' The pick list cache item stays Nothing when no pick list ID is supplied, and code that reads
    ''' it relies on that.
    ''' </summary>
    ReadOnly _bondedPickListCacheItem, _bondedPickListItemCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Public Sub New(BondedPickListID As Integer?, ProductID As Integer?, ProducerID As Integer?, PurchaseOrderNo As Integer?, SupplierID As Integer?, DBSearchText As String,
                   IsNotZero As Boolean, HasStock As Boolean)
        _bondedPickListID = BondedPickListID
        _productID = ProductID
        _producerID = ProducerID
        _purchaseOrderNo = PurchaseOrderNo
        _supplierID = SupplierID
        _dbSearchText = DBSearchText
        _isNotZero = IsNotZero
        _hasStock = HasStock

        ' Lookups happen here rather than at render time, so a bad ID fails construction before
        ' any report is built. For example, a ProductID with no single matching row throws instead
        ' of showing a blank filter value.
        If _productID.HasValue Then
            Dim productCacheItem = RENNONOR.DataLayer.Product.Get(_productID)
            If Not productCacheItem.Success Then Throw New CacheItemException(productCacheItem)
            If Not productCacheItem.IsSingleRow Then Throw New CacheItemException(productCacheItem, True)
            _productID_ProductFullName = productCacheItem.Data.Rows(0).Field(Of String)(Silos.Product.Fields.PRODUCTFULLNAME)
        End If

        If _producerID.HasValue Then
            Dim producerCacheItem = RENNONOR.DataLayer.Producer.Get(_producerID)
            If Not producerCacheItem.Success Then Throw New CacheItemException(producerCacheItem)
            If Not producerCacheItem.IsSingleRow Then Throw New CacheItemException(producerCacheItem, True)
            _producerID_ProducerName = producerCacheItem.Data.Rows(0).Field(Of String)(Silos.Producer.Fields.PRODUCERNAME)
        End If

        If _supplierID.HasValue Then
            Dim supplierCacheItem = RENNONOR.DataLayer.Supplier.Get(_supplierID)
            If Not supplierCacheItem.Success Then Throw New CacheItemException(supplierCacheItem)
            If Not supplierCacheItem.IsSingleRow Then Throw New CacheItemException(supplierCacheItem, True)
            _supplierID_SupplierName = supplierCacheItem.Data.Rows(0).Field(Of String)(Silos.Supplier.Fields.SUPPLIERNAME)
        End If

        ' Without a pick list ID, _hasClient and _isCBSBondedRedemption stay False. The client
        ' section and the case columns are then never added.
        If _bondedPickListID.HasValue Then
            _bondedPickListCacheItem = RENNONOR.DataLayer.BondedPickList.Get(_bondedPickListID)
            If Not _bondedPickListCacheItem.Success Then Throw New CacheItemException(_bondedPickListCacheItem)
            If Not _bondedPickListCacheItem.IsSingleRow Then Throw New CacheItemException(_bondedPickListCacheItem, True)
            _Notes = _bondedPickListCacheItem.Data.Rows(0).Field(Of String)(Silos.BondedPickList.Fields.NOTES)
            _hasClient = _bondedPickListCacheItem.Data.Rows(0).Field(Of Boolean)(Silos.BondedPickList.Fields.HASCLIENT)
            _isCBSBondedRedemption = _bondedPickListCacheItem.Data.Rows(0).Field(Of Boolean)(Silos.BondedPickList.Fields.ISCBSBONDEDREDEMPTION)
            _bondedPickListRef = _bondedPickListCacheItem.Data.Rows(0).Field(Of String)(Silos.BondedPickList.Fields.BONDEDPICKLISTREF)
        End If

        ' The item list is always loaded, with every filter passed through as given, including
        ' Nothing values. Only Success is checked, because any number of rows, including zero, is
        ' valid here.
        _bondedPickListItemCacheItem = RENNONOR.DataLayer.BondedPickListItem_List.Get(_dbSearchText, _bondedPickListID, _hasStock, _isNotZero, _producerID, _productID, _purchaseOrderNo, _supplierID)
        If Not _bondedPickListItemCacheItem.Success Then Throw New CacheItemException(_bondedPickListItemCacheItem)

        ' In VB, & treats a Nothing string as empty. A ref of "ABC" gives "ABC - Bonded Stock Pick
        ' List Report", and no pick list gives " - Bonded Stock Pick List Report".
        _reportTitle = _bondedPickListRef & " - Bonded Stock Pick List Report"
        ' The guard avoids dereferencing the header cache item when no pick list was loaded; the
        ' subtitle is then Nothing.
        _subTitle = If(_bondedPickListCacheItem Is Nothing, Nothing, _bondedPickListCacheItem.Data.Rows(0).Field(Of String)(Silos.BondedPickList.Fields.SUBTITLETEXT))
        ' The file name is built from the same text as the report title.
        DocumentFileName = _bondedPickListRef & " - Bonded Stock Pick List Report"
    End Sub

    Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
        ' The report is bound to the item rows loaded in the constructor.
        _report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _bondedPickListItemCacheItem.Data)

        ' add header/footer
        HeaderFooterSection()
        ' add sections
        If _hasClient Then ClientSection()
        ' The call order here sets the order of the sections on the page: the client block, when
        ' present, sits above the filter summary, which sits above the grid.
        FilterSection()
        BondedPickListItemGrid()
        Return _report
    End Function

    Private Sub HeaderFooterSection()
        ' header - title, subtitle, page x of y
        _report.AddHeaderSection(GenericHeader(_reportTitle, 13, _subTitle, 10, Nothing, 9, 200, Nothing, 9, False))

        ' footer
        _report.AddFooterSection(GenericFooter(Nothing))
    End Sub

    Private Sub ClientSection()
        ' This is only reached when _hasClient is True, which can only be set from a loaded header
        ' row, so the pick list cache item is not Nothing here.
        Dim clientSection = New ListSection(_report.PageType, _bondedPickListCacheItem.Data, Nothing, 20, spaceBefore:=8)

        Dim leftColumn = clientSection.NewColumn(140, labelCellWidthTwips:=0, labelWidthTwips:=30)
        leftColumn.AddItem("Client Name:", Silos.BondedPickList.Fields.CLIENTNAME)
        leftColumn.AddItem("Client Address:", Silos.BondedPickList.Fields.CLIENTFULLADDRESS)
        ' The blank lines before each contact item separate the contact details from the client
        ' name and address.
        leftColumn.AddItem("Client Contact Name:", Silos.BondedPickList.Fields.CLIENTCONTACTSHORTNAME, addBlankLineBefore:=True)
        leftColumn.AddItem("Client Contact Email:", Silos.BondedPickList.Fields.CLIENTCONTACTEMAILADDRESS, addBlankLineBefore:=True)
        leftColumn.AddItem("Client Contact Phone No:", Silos.BondedPickList.Fields.CLIENTCONTACTPHONE, addBlankLineBefore:=True)

        _report.AddSection(clientSection, CloudStreet.Reporting.Constants.SpacerType.Narrow_1x)
    End Sub

    Private Sub FilterSection()
        ' No data source is bound here. Each item below passes Nothing as its field and supplies a
        ' literal display value instead.
        Dim filterSection = New ListSection(_report.PageType, Nothing, Nothing, 20, spaceBefore:=8)

        With filterSection
            Dim column = .NewColumn(100, labelCellWidthTwips:=0, labelWidthTwips:=30) ' no border top/left/bottom (default)
            ' Only filters that were actually supplied are listed; with no filters and no notes,
            ' the column is empty.
            If _productID IsNot Nothing Then
                column.AddItem("Product:", Nothing, _productID_ProductFullName)
            End If

            If _producerID IsNot Nothing Then
                column.AddItem("Producer:", Nothing, _producerID_ProducerName)
            End If

            If _purchaseOrderNo IsNot Nothing Then
                column.AddItem("Purchase Order No:", Nothing, _purchaseOrderNo.ToString())
            End If

            If _supplierID IsNot Nothing Then
                column.AddItem("Supplier:", Nothing, _supplierID_SupplierName)
            End If

            ' Only Nothing is excluded, so an empty search string still adds a "Search:" line with
            ' a blank value.
            If _dbSearchText IsNot Nothing Then
                column.AddItem("Search:", Nothing, _dbSearchText)
            End If

            If _isNotZero Then
                column.AddItem("Show Non-Zero Only?:", Nothing, "Yes")
            End If

            If _hasStock Then
                column.AddItem("Bonded In Stock Only?:", Nothing, "Yes")
            End If

            ' These notes come from the pick list header row, not from a filter, so they appear
            ' only when a pick list was loaded and its notes are not Nothing.
            If _Notes IsNot Nothing Then
                column.AddItem("Pick List Notes", Nothing, _Notes)
            End If

        End With

        _report.AddSection(filterSection, CloudStreet.Reporting.Constants.SpacerType.Narrow_1x)
    End Sub

    Private Sub BondedPickListItemGrid()
        ' The grid is bound to the same filtered item rows as the report itself.
        Dim bondedPickListGridSection = New GridSection(_report.PageType, _bondedPickListItemCacheItem.Data, CloudStreet.Reporting.Constants.BorderType.TopBottomInsideHorizontalLines, False, 8, False)
        With bondedPickListGridSection
            .AddColumn(Silos.BondedPickListItem_List.Fields.PRODUCTFULLNAME, , , , "Product")
            .AddColumn(Silos.BondedPickListItem_List.Fields.FROMROTATIONNO, , , , "From" & vbCrLf & "Rotation No", , , 110)
            .AddColumn(Silos.BondedPickListItem_List.Fields.SALESORDERLINENOTEXT, , , , "Sales" & vbCrLf & "Order No", , , 65)
            ' The "p1" format multiplies by 100 and shows one decimal, so a stored value of 0.4
            ' prints as 40.0 %.
            .AddColumn(Silos.BondedPickListItem_List.Fields.PRODUCTSTRENGTH, CloudStreet.Reporting.Constants.ColumnType.Numeric, CloudStreet.Reporting.Constants.ColumnSummaryType.None, CloudStreet.Reporting.Constants.AlignmentH.Right, "Strength" & vbCrLf & "(%)", , , 55, , , "{0:p1}")
            .AddColumn(Silos.BondedPickListItem_List.Fields.CLIENTPOREF, , , , "Client" & vbCrLf & "PO Ref", , , 110)
            .AddColumn(Silos.BondedPickListItem_List.Fields.NOTES, , , , "Notes", , , 120)
            ' The Sum summary totals this column over all rows. The "n0" format shows whole
            ' numbers with group separators, for example 1234 as 1,234 in an English culture.
            .AddColumn(Silos.BondedPickListItem_List.Fields.ACTUALITEMQTY, CloudStreet.Reporting.Constants.ColumnType.Numeric, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Item" & vbCrLf & "Qty", , , 55, , , "{0:n0}")

            ' The case columns appear only for pick lists flagged as CBS bonded redemptions, and
            ' they are inserted between the item quantity and the destination columns.
            If _isCBSBondedRedemption Then
                .AddColumn(Silos.BondedPickListItem_List.Fields.BATCHSIZE, CloudStreet.Reporting.Constants.ColumnType.Numeric, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "Case" & vbCrLf & "Size", , , 55, , , "{0:n0}")
                .AddColumn(Silos.BondedPickListItem_List.Fields.BATCHQTY, CloudStreet.Reporting.Constants.ColumnType.Numeric, CloudStreet.Reporting.Constants.ColumnSummaryType.Sum, CloudStreet.Reporting.Constants.AlignmentH.Right, "No of" & vbCrLf & "Cases", , , 55, , , "{0:n0}")
                ' The summary type is left unset here, unlike the size and count columns, which
                ' are summed. The "c2" format shows currency with two decimals.
                .AddColumn(Silos.BondedPickListItem_List.Fields.BATCHPRICE, CloudStreet.Reporting.Constants.ColumnType.Numeric, , CloudStreet.Reporting.Constants.AlignmentH.Right, "Case Sale" & vbCrLf & "Price", , , 70, , , "{0:c2}")
            End If


            ' The destination location and rotation columns are always last, whether or not the
            ' case columns are present.
            .AddColumn(Silos.BondedPickListItem_List.Fields.TOSTOCKLOCATIONNAME, , , , "To Stock" & vbCrLf & "Location", , , 120)
            .AddColumn(Silos.BondedPickListItem_List.Fields.TOROTATIONNO, , , , "To" & vbCrLf & "Rotation No", , , 110)
        End With
        _report.AddSection(bondedPickListGridSection, CloudStreet.Reporting.Constants.SpacerType.Narrow_1x)
    End Sub

End Class
End Namespace
