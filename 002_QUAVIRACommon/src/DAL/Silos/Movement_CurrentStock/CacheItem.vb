' Holds the search criteria for the current-stock data and turns them either into SQL parameters
' or into a filtered in-memory copy of cached rows. The constructors set the criteria.
' SQLParameters turns them into one input parameter each, and LinqParameters copies that list.
' ApplyLinq builds a new item from this one's criteria and cache settings and overrides most
' criteria with its arguments. It then filters this item's MasterData by the column names in
' Fields and leaves the source table unchanged.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Movement_CurrentStock
    ''' <summary>
    ''' The base class supplies MasterData and the cache settings (CacheItemID, CacheExpiryMins,
    ''' ExpiryDateTime, ProcName, RootName, RootDisplayName, IsMaxRows) that ApplyLinq carries over
    ''' to its result.
    ''' </summary>
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Sent in SQLParameters and carried into ApplyLinq's result from this item, but the
        ''' in-memory filter does not read it.
        ''' </summary>
        Public Property DBSearchText As String
        Public Property IsActive As Boolean
        Public Property IsBiodynamic As Boolean
        Public Property IsFineWine As Boolean
        Public Property IsOrganic As Boolean
        Public Property IsSparkling As Boolean
        Public Property IsStockItem As Boolean
        ''' <summary>
        ''' When set, ApplyLinq keeps only rows with an equal value in the matching column. A row
        ''' holding DBNull there is dropped, because the Nullable comparison yields Nothing and the
        ''' Where clause treats that as no match.
        ''' </summary>
        Public Property LocationID As Integer?
        Public Property ProductCategoryID As Integer?
        Public Property ProductID As Integer?
        Public Property ProductSubCategoryID As Integer?
        ''' <summary>
        ''' Sent in SQLParameters and carried into ApplyLinq's result from this item, but ApplyLinq
        ''' takes no argument for it and does not filter on it.
        ''' </summary>
        Public Property ProductTagID As Integer?
        Public Property ProductTypeID As Integer?
        Public Property StockLocationID As Integer?
        Public Property StockTypeID As Integer?
        Public Property IsVegan As Boolean
        Public Property IsVegetarian As Boolean

        ''' <summary>
        ''' Builds a fresh list on each read, with one input parameter per property in this fixed
        ''' order, each named like its property. Flags go as Bit and IDs as Int. Nullable IDs are
        ''' passed as they are, and ParameterHelper.CreateParameter decides how Nothing is sent.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
                parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
                parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
                parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
                parameters.Add(ParameterHelper.CreateParameter("IsStockItem", SqlDbType.Bit, ParameterDirection.Input, IsStockItem))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, ProductTagID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
                parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
                parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
                parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
                parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list holding the parameters from a fresh SQLParameters call. ApplyLinq
        ''' checks this list before it filters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Leaves every flag False and every ID Nothing, which ApplyLinq treats as no filtering at
        ''' all.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies all seventeen criteria in the order SQLParameters emits them. ApplyLinq uses this
        ''' constructor to seed its result.
        ''' </summary>
        Public Sub New(DBSearchText As String, IsActive As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, IsStockItem As Boolean, LocationID As Integer?, ProductCategoryID As Integer?, ProductID As Integer?, ProductSubCategoryID As Integer?, ProductTagID As Integer?, ProductTypeID As Integer?, StockLocationID As Integer?, StockTypeID As Integer?, IsVegan As Boolean, IsVegetarian As Boolean)
            ' set properties
            Me.DBSearchText = DBSearchText
            Me.IsActive = IsActive
            Me.IsBiodynamic = IsBiodynamic
            Me.IsFineWine = IsFineWine
            Me.IsOrganic = IsOrganic
            Me.IsSparkling = IsSparkling
            Me.IsStockItem = IsStockItem
            Me.LocationID = LocationID
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductID = ProductID
            Me.ProductSubCategoryID = ProductSubCategoryID
            Me.ProductTagID = ProductTagID
            Me.ProductTypeID = ProductTypeID
            Me.StockLocationID = StockLocationID
            Me.StockTypeID = StockTypeID
            Me.IsVegan = IsVegan
            Me.IsVegetarian = IsVegetarian

        End Sub

        ''' <summary>
        ''' Returns a new CacheItem whose criteria are the arguments, except DBSearchText and
        ''' ProductTagID, which come from this item. Its MasterData is this item's rows filtered by
        ''' those criteria. For example, IsOrganic True and ProductTypeID 3, with everything else
        ''' False or Nothing, keeps only rows where ISORGANIC is True and PRODUCTTYPEID is 3.
        ''' </summary>
        Function ApplyLinq(IsActive As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, IsStockItem As Boolean, LocationID As Integer?, ProductCategoryID As Integer?, ProductID As Integer?, ProductSubCategoryID As Integer?, ProductTypeID As Integer?, StockLocationID As Integer?, StockTypeID As Integer?, IsVegan As Boolean, IsVegetarian As Boolean) As CacheItem
            ' The constructor seeds the copy from this item, and the initializer then overwrites
            ' the criteria with the arguments. In both, unqualified names resolve to the method
            ' parameters or, for ProductTagID and the cache settings, to this item. The result
            ' therefore keeps this item's cache identity and expiry.
            Dim _CacheItem As New CacheItem(Me.DBSearchText, Me.IsActive, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.IsStockItem, Me.LocationID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, ProductTagID, Me.ProductTypeID, Me.StockLocationID, Me.StockTypeID, Me.IsVegan, Me.IsVegetarian) With {
            .IsActive = IsActive,
            .IsBiodynamic = IsBiodynamic,
            .IsFineWine = IsFineWine,
            .IsOrganic = IsOrganic,
            .IsSparkling = IsSparkling,
            .IsStockItem = IsStockItem,
            .LocationID = LocationID,
            .ProductCategoryID = ProductCategoryID,
            .ProductID = ProductID,
            .ProductSubCategoryID = ProductSubCategoryID,
            .ProductTypeID = ProductTypeID,
            .StockLocationID = StockLocationID,
            .StockTypeID = StockTypeID,
            .IsVegan = IsVegan,
            .IsVegetarian = IsVegetarian,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
            }

            ' apply filtering to the master data and return the response
            If Not (Me.LinqParameters Is Nothing) AndAlso Me.LinqParameters.Count > 0 Then
                ' apply filtering to the master data
                Dim filteredRows As IEnumerable(Of DataRow) = Nothing
                Try
                    ' A False flag or an ID with no value means no filter on that column, not a
                    ' match on False or DBNull. For example, IsOrganic = False keeps organic and
                    ' non-organic rows alike. Boolean columns are read with Field(Of Boolean),
                    ' which throws on DBNull. ToList runs the query inside this Try, so that
                    ' error is wrapped.
                    filteredRows = From row In Me.MasterData Where (
                        If(_CacheItem.IsActive, _CacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE), True) AndAlso
                        If(_CacheItem.IsBiodynamic, _CacheItem.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC), True) AndAlso
                        If(_CacheItem.IsFineWine, _CacheItem.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE), True) AndAlso
                        If(_CacheItem.IsOrganic, _CacheItem.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC), True) AndAlso
                        If(_CacheItem.IsSparkling, _CacheItem.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING), True) AndAlso
                        If(_CacheItem.IsStockItem, _CacheItem.IsStockItem AndAlso row.Field(Of Boolean)(Fields.ISSTOCKITEM), True) AndAlso
                        If(_CacheItem.LocationID.HasValue, _CacheItem.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = _CacheItem.LocationID, True) AndAlso
                        If(_CacheItem.ProductCategoryID.HasValue, _CacheItem.ProductCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = _CacheItem.ProductCategoryID, True) AndAlso
                        If(_CacheItem.ProductID.HasValue, _CacheItem.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = _CacheItem.ProductID, True) AndAlso
                        If(_CacheItem.ProductSubCategoryID.HasValue, _CacheItem.ProductSubCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = _CacheItem.ProductSubCategoryID, True) AndAlso
                        If(_CacheItem.ProductTypeID.HasValue, _CacheItem.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = _CacheItem.ProductTypeID, True) AndAlso
                        If(_CacheItem.StockLocationID.HasValue, _CacheItem.StockLocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONID) = _CacheItem.StockLocationID, True) AndAlso
                        If(_CacheItem.StockTypeID.HasValue, _CacheItem.StockTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKTYPEID) = _CacheItem.StockTypeID, True) AndAlso
                        If(_CacheItem.IsVegan, _CacheItem.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN), True) AndAlso
                        If(_CacheItem.IsVegetarian, _CacheItem.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN), True))
                  Select row
                    ' After this, filteredRows is a List, so the Count check below reads it
                    ' without running the query a second time.
                    filteredRows = filteredRows.ToList()
                Catch ex As Exception
                    ' The original error stays available as InnerException.
                    Throw New Exception("Linq filtering exception for Movement_CurrentStock", ex)
                End Try

                ' CopyToDataTable throws when given no rows, so an empty result goes to the Else
                ' branch instead.
                If Not (filteredRows Is Nothing) AndAlso filteredRows.Count > 0 Then
                    ' CopyToDataTable builds a new table with the source schema, holding only the
                    ' matching rows.
                    _CacheItem.MasterData = filteredRows.CopyToDataTable
                Else
                    ' Clone copies the columns but no rows. A search that matches nothing, such as
                    ' ProductID 5 when no row has 5, still returns a table with the full schema
                    ' and zero rows.
                    _CacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' return a copy of the full data set
                _CacheItem.MasterData = Me.MasterData.Copy
            End If
            ' Every branch gives the result its own table, so changing the returned MasterData
            ' leaves this item's MasterData as it was.
            Return _CacheItem
        End Function

    End Class
End Namespace
