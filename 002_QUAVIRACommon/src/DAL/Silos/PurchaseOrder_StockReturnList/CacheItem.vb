Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Extensions

Namespace DAL.Silos.PurchaseOrder_StockReturnList
''' <summary>
''' Cache entry for the stock-return list: the five filters sent to the stored procedure, plus the
''' fetched rows held in the inherited MasterData.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    REM Parameters
    Public Property OrderFromDate As Nullable(Of Date)
    Public Property OrderToDate As Nullable(Of Date)
    Public Property DeliveryLocationID As Nullable(Of Integer)
    Public Property PurchaseOrderNo As Nullable(Of Integer)
    Public Property SupplierID As Nullable(Of Integer)

    REM SQL Parameters for the stored procedure
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Rebuilt from the current property values on every read, so a changed filter shows up
            ' the next time the list is read.
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(Helpers.ParameterHelper.CreateParameter("OrderFromDate", SqlDbType.Date, ParameterDirection.Input, OrderFromDate))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("OrderToDate", SqlDbType.Date, ParameterDirection.Input, OrderToDate))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            Return parameters
        End Get
    End Property

    REM Linq Parameters applied to the cached data
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' Mirrors SQLParameters entry for entry; ApplyLinq filters in memory whenever this
            ' list has entries.
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    REM Base constructor - must initialise parameters
    Public Sub New()
    End Sub

    REM Two step constructor
    Public Sub New(ByVal OrderFromDate As Nullable(Of Date), ByVal OrderToDate As Nullable(Of Date), ByVal DeliveryLocationID As Nullable(Of Integer), ByVal PurchaseOrderNo As Nullable(Of Integer), ByVal SupplierID As Nullable(Of Integer))
        Me.OrderFromDate = OrderFromDate
        Me.OrderToDate = OrderToDate
        Me.DeliveryLocationID = DeliveryLocationID
        ' PurchaseOrderNo and SupplierID are the only filters ApplyLinq re-applies in memory; the
        ' dates and location only shape the SQL call.
        Me.PurchaseOrderNo = PurchaseOrderNo
        Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Returns a new item with this item's cache attributes and a filtered copy of its rows. This
    ''' item's MasterData is only read, never changed, and must be set before calling.
    ''' </summary>
    Public Function ApplyLinq(ByVal PurchaseOrderNo As Nullable(Of Integer), ByVal SupplierID As Nullable(Of Integer)) As CacheItem
        REM Concurrent API Functions create new object from Cache Item and apply parameter filters to that object
        REM This clones the cache item and applies the relevant SQL Parameters and applies the same filters to the cloned cache item
        REM Concurrent API Calls then execute the linq statement on the filtered cloned object

        Dim cl As New CacheItem(OrderFromDate, OrderToDate, DeliveryLocationID, Me.PurchaseOrderNo, Me.SupplierID)
        ' The caller's values replace the stored ones after construction, so the clone keeps the
        ' original dates and location but takes the new order number and supplier. Example: an
        ' item cached for SupplierID 7, called with SupplierID Nothing, gives a clone whose filter
        ' matches every cached row.
        cl.PurchaseOrderNo = PurchaseOrderNo
        cl.SupplierID = SupplierID
        REM Cache Attributes
        REM Needed for Concurrent API Functions
        cl.CacheItemID = CacheItemID
        REM Cache Expiration
        cl.CacheExpiryMins = CacheExpiryMins
        REM Set expiry Date Time Attribute
        cl.ExpiryDateTime = ExpiryDateTime
        REM Needed for concurrent API to re-execute SP with original parameters
        cl.ProcName = ProcName
        REM Root Name
        cl.RootName = RootName
        REM Root Display Name
        cl.RootDisplayName = RootDisplayName
        REM Is capped at max rows
        cl.IsMaxRows = IsMaxRows

        REM Cache Balance Attributes
        REM NB: No need to clone balance attributes as the concurrent API introduces a hard session expiry based on latest Data Layer
        REM ... balance attributes ONLY needed when fetching from cache based on latest data layer direct from datatable in Data.vb
        REM ... as it does with the legacy implementation for other filters, but again not required for Linq filtering in concurrent API

        REM Apply Linq (if required) to the Master Data moving filtered rows to the Filtered Data and store the result in the cloned object
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            REM Start by assuming there are no filtered rows
            Dim rows As IEnumerable(Of DataRow)
            REM Apply Linq statements to the Master Data and move the result set to the Filtered Data, of this cache item
            Try
                REM We want to use DataTableExtensions AsEnumerable and CopyToDataTable so Master Data rows are never lost due to code error
                REM To do this, we just apply the "AsEnumerable.Where" to create a row collection and then "Select" the row for no change to the collection result
                REM A filter without a value matches every row
                rows = From row In MasterData.AsEnumerable Where (Not cl.PurchaseOrderNo.HasValue OrElse row.Field(Of Nullable(Of Integer))(Fields.PURCHASEORDERNO) = cl.PurchaseOrderNo) AndAlso (Not cl.SupplierID.HasValue OrElse row.Field(Of Nullable(Of Integer))(Fields.SUPPLIERID) = cl.SupplierID) Select row
                rows = rows.ToList()
            Catch ex As Exception
                REM Reliant on calling method to implement a catch and finalise
                Throw New Exception("Linq filtering exception for PurchaseOrder_StockReturnList", ex)
            End Try
            REM Copy AsEnumerable rows to the filtered data where Count > 0  and clone the structure where none exist
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, hence the count check; the empty
                ' case clones the schema so callers always get the columns.
                cl.MasterData = rows.CopyToDataTable
            Else
                REM Clone the master data in the cache item
                cl.MasterData = Me.MasterData.Clone
            End If
        Else
            REM Copy data straight from master to filtered when no Linq required (for easy maintainability of code further down the line)
            cl.MasterData = Me.MasterData.Copy
        End If
        REM Return Linq results if required or the entire master data set if none required
        Return cl
    End Function
End Class
End Namespace
