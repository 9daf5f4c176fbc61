' Holds the search criteria for the short-quantity sales order line query, together with the rows
' that query returned, and narrows those rows in memory. The thirteen nullable properties are set
' through the constructor or directly. SQLParameters turns them into input parameters for a SQL
' command. ApplyLinq builds a second item from this one, replaces seven of the ID filters, and
' filters this item's MasterData against them without querying the database again. The date, order
' status and supplier criteria carry over unchanged, so they narrow results only through the
' original query.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data
Imports QUAVIRA.Common.DataSets

Namespace DAL.Silos.SalesOrderLine_ShortQty

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Procname overrides"

#End Region

#Region "Search Properties"

        ''' <summary>
        ''' ApplyLinq treats a Nothing value in any of its seven ID filters as no filter on that
        ''' column.
        ''' </summary>
        Public Property OrderDateFrom As Date?
        Public Property OrderDateTo As Date?
        Public Property AccountManagerUID As Integer?
        Public Property ClientID As Integer?
        Public Property ProductID As Integer?
        Public Property StockTypeID As Integer?
        Public Property FilterOrderStatusID As Integer?
        Public Property DispatchDateFrom As Date?
        Public Property DispatchDateTo As Date?
        Public Property ProducerID As Integer?
        Public Property ProductCategoryID As Integer?
        Public Property ProductTypeID As Integer?
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Builds a new list on each read. It holds one input parameter per search property,
        ''' thirteen in all, each typed Date or Int and named after its property; null values go to
        ''' ParameterHelper as they are.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("OrderDateFrom", SqlDbType.Date, ParameterDirection.Input, OrderDateFrom))
                parameters.Add(ParameterHelper.CreateParameter("OrderDateTo", SqlDbType.Date, ParameterDirection.Input, OrderDateTo))
                parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
                parameters.Add(ParameterHelper.CreateParameter("FilterOrderStatusID", SqlDbType.Int, ParameterDirection.Input, FilterOrderStatusID))
                parameters.Add(ParameterHelper.CreateParameter("DispatchDateFrom", SqlDbType.Date, ParameterDirection.Input, DispatchDateFrom))
                parameters.Add(ParameterHelper.CreateParameter("DispatchDateTo", SqlDbType.Date, ParameterDirection.Input, DispatchDateTo))
                parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
                parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a fresh copy of the SQLParameters list, so it holds the same thirteen entries.
        ''' ApplyLinq only checks that this list is non-empty before filtering.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Leaves every search property as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(OrderDateFrom As Date?, OrderDateTo As Date?, AccountManagerUID As Integer?, ClientID As Integer?, ProductID As Integer?, StockTypeID As Integer?, FilterOrderStatusID As Integer?, DispatchDateFrom As Date?, DispatchDateTo As Date?, ProducerID As Integer?, ProductCategoryID As Integer?, ProductTypeID As Integer?, SupplierID As Integer?)
            Me.OrderDateFrom = OrderDateFrom
            Me.OrderDateTo = OrderDateTo
            Me.AccountManagerUID = AccountManagerUID
            Me.ClientID = ClientID
            Me.ProductID = ProductID
            Me.StockTypeID = StockTypeID
            Me.FilterOrderStatusID = FilterOrderStatusID
            Me.DispatchDateFrom = DispatchDateFrom
            Me.DispatchDateTo = DispatchDateTo
            Me.ProducerID = ProducerID
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductTypeID = ProductTypeID
            Me.SupplierID = SupplierID
        End Sub

#End Region

#Region "Cache Management"

        ''' <summary>
        ''' Returns a new item whose rows are this item's MasterData narrowed by the seven given
        ''' IDs; this item's own criteria and rows are left unchanged. For example, with ClientID 5
        ''' and every other argument Nothing, rows whose CLIENTID is 5 are kept, while rows with 7
        ''' or a null CLIENTID are dropped.
        ''' </summary>
        Public Function ApplyLinq(AccountManagerUID As Integer?, ClientID As Integer?, ProductID As Integer?, StockTypeID As Integer?, ProducerID As Integer?, ProductCategoryID As Integer?, ProductTypeID As Integer?) As CacheItem
            'create a new cache item
            Dim _CacheItem As New CacheItem(Me.OrderDateFrom, Me.OrderDateTo, Me.AccountManagerUID, Me.ClientID, Me.ProductID, Me.StockTypeID, Me.FilterOrderStatusID, Me.DispatchDateFrom, Me.DispatchDateTo, Me.ProducerID, Me.ProductCategoryID, Me.ProductTypeID, Me.SupplierID)

            'copy parameters 
            _CacheItem.AccountManagerUID = AccountManagerUID
            ' Each argument replaces the copied value even when it is Nothing, so a Nothing
            ' argument drops that filter instead of keeping this item's value.
            _CacheItem.ClientID = ClientID
            _CacheItem.ProductID = ProductID
            _CacheItem.StockTypeID = StockTypeID
            _CacheItem.ProducerID = ProducerID
            _CacheItem.ProductCategoryID = ProductCategoryID
            _CacheItem.ProductTypeID = ProductTypeID

            'copy base properties
            _CacheItem.CacheItemID = CacheItemID
            ' The base properties are copied across so the new item carries the same CacheItemID,
            ' expiry values, procedure and root names, and IsMaxRows flag as this one.
            _CacheItem.CacheExpiryMins = CacheExpiryMins
            _CacheItem.ExpiryDateTime = ExpiryDateTime
            _CacheItem.ProcName = ProcName
            _CacheItem.RootName = RootName
            _CacheItem.RootDisplayName = RootDisplayName
            _CacheItem.IsMaxRows = IsMaxRows

            ' Filtering runs only when LinqParameters has entries; otherwise the rows are copied
            ' whole.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim Results As IEnumerable(Of DataRow)
                Try
                    ' Each clause is True when its filter is Nothing, so that column is skipped.
                    ' When a filter is set, the row must hold an equal, non-null value, because
                    ' comparing against a null column yields Nothing, which Where treats as no
                    ' match. Columns are read by their Fields names, so MasterData must contain
                    ' all seven.
                    Results = From row In MasterData Where
                      If(_CacheItem.AccountManagerUID.HasValue = True, _CacheItem.AccountManagerUID.HasValue And row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = _CacheItem.AccountManagerUID, True) AndAlso
                      If(_CacheItem.ClientID.HasValue = True, _CacheItem.ClientID.HasValue And row.Field(Of Integer?)(Fields.CLIENTID) = _CacheItem.ClientID, True) AndAlso
                      If(_CacheItem.ProductID.HasValue = True, _CacheItem.ProductID.HasValue And row.Field(Of Integer?)(Fields.PRODUCTID) = _CacheItem.ProductID, True) AndAlso
                      If(_CacheItem.StockTypeID.HasValue = True, _CacheItem.StockTypeID.HasValue And row.Field(Of Integer?)(Fields.STOCKTYPEID) = _CacheItem.StockTypeID, True) AndAlso
                      If(_CacheItem.ProducerID.HasValue = True, _CacheItem.ProducerID.HasValue And row.Field(Of Integer?)(Fields.PRODUCERID) = _CacheItem.ProducerID, True) AndAlso
                      If(_CacheItem.ProductCategoryID.HasValue = True, _CacheItem.ProductCategoryID.HasValue And row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = _CacheItem.ProductCategoryID, True) AndAlso
                      If(_CacheItem.ProductTypeID.HasValue = True, _CacheItem.ProductTypeID.HasValue And row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = _CacheItem.ProductTypeID, True)
                      Select row
                    ' ToList runs the deferred query here, inside the Try, so a missing column or
                    ' a wrong type raises the wrapped exception below instead of surfacing later
                    ' during enumeration.
                    Results = Results.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for SalesOrderLine_ShortQty", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result falls to Clone,
                ' which gives a table with the same columns and no rows.
                If Results IsNot Nothing AndAlso Results.Count > 0 Then
                    _CacheItem.MasterData = Results.CopyToDataTable
                Else
                    _CacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so changes to the new item's table don't
                ' reach this item's MasterData.
                _CacheItem.MasterData = Me.MasterData.Copy
            End If

            Return _CacheItem
        End Function

#End Region

    End Class

End Namespace
