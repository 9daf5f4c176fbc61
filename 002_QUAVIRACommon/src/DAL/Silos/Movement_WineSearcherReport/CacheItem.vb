' Holds one set of report filter values on top of the inherited cache fields, and produces
' filtered copies of a cached master table. The filter values are exposed as SQL parameters for a
' database call. ApplyLinq builds a new item from its arguments, carries over the cache metadata
' and filters this item's MasterData in memory rather than querying again. Boolean filters narrow
' the result only when True, and nullable ID filters only when they have a value, so a default
' item matches every row. The returned item always gets its own table, whether filtered, empty or
' copied.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data
Imports System.ComponentModel

Namespace DAL.Silos.Movement_WineSearcherReport
    ''' <summary>
    ''' One report filter set; the base class supplies MasterData and the cache metadata fields that
    ''' ApplyLinq copies across.
    ''' </summary>
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' A True flag requires the matching row column to be True, while False places no
        ''' constraint, so no flag can select rows where that column is False.
        ''' </summary>
        Public Property HasNoSellingPrice As Boolean
        Public Property HasSellingPrice As Boolean
        Public Property IsBiodynamic As Boolean
        Public Property IsFineWine As Boolean
        Public Property IsOrganic As Boolean
        Public Property IsSparkling As Boolean
        ''' <summary>
        ''' Nothing means no filter on this column, and a value requires an exact match: LocationID
        ''' = 3 keeps only rows whose LOCATIONID is 3.
        ''' </summary>
        Public Property LocationID As Integer?
        Public Property ProducerID As Integer?
        Public Property ProductCategoryID As Integer?
        Public Property ProductID As Integer?
        Public Property ProductSubCategoryID As Integer?
        Public Property ProductTypeID As Integer?
        Public Property StockTypeID As Integer?
        Public Property IsVegan As Boolean
        Public Property IsVegetarian As Boolean

        ''' <summary>
        ''' Builds a new list on every read with fifteen input parameters, one per filter property
        ''' and named exactly like it, typed Bit for the flags and Int for the IDs.
        ''' </summary>
        Public ReadOnly Property SQLParameters As Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("HasNoSellingPrice", SqlDbType.Bit, ParameterDirection.Input, Me.HasNoSellingPrice))
                parameters.Add(ParameterHelper.CreateParameter("HasSellingPrice", SqlDbType.Bit, ParameterDirection.Input, Me.HasSellingPrice))
                parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))
                parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))
                parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))
                parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID))
                parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, Me.ProducerID))
                parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
                parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductSubCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
                parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, Me.StockTypeID))
                parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
                parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameter objects as a fresh SQLParameters
        ''' read, so adding or removing entries does not affect later reads.
        ''' </summary>
        Public ReadOnly Property LinqParameters As Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)
                parameters.AddRange(Me.SQLParameters)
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
        ''' Assigns each argument to the property of the same name; cache metadata and MasterData
        ''' are not set here.
        ''' </summary>
        Public Sub New(ByVal HasNoSellingPrice As Boolean, ByVal HasSellingPrice As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal LocationID As Integer?, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal StockTypeID As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean)
            Me.HasNoSellingPrice = HasNoSellingPrice
            Me.HasSellingPrice = HasSellingPrice
            Me.IsBiodynamic = IsBiodynamic
            Me.IsFineWine = IsFineWine
            Me.IsOrganic = IsOrganic
            Me.IsSparkling = IsSparkling
            Me.LocationID = LocationID
            Me.ProducerID = ProducerID
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductID = ProductID
            Me.ProductSubCategoryID = ProductSubCategoryID
            Me.ProductTypeID = ProductTypeID
            Me.StockTypeID = StockTypeID
            Me.IsVegan = IsVegan
            Me.IsVegetarian = IsVegetarian
        End Sub

        ''' <summary>
        ''' Returns a new item whose filters are the arguments, whose cache metadata comes from this
        ''' item, and whose MasterData is a filtered copy of this item's MasterData; this item
        ''' itself is not modified.
        ''' </summary>
        Public Function ApplyLinq(ByVal HasNoSellingPrice As Boolean, ByVal HasSellingPrice As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal LocationID As Integer?, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal StockTypeID As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean) As QUAVIRA.Common.DAL.Silos.Movement_WineSearcherReport.CacheItem
            ' The constructor seeds the filters from this item, but the lines below overwrite
            ' every one, so the result's filters depend only on the arguments.
            Dim cacheItem As New QUAVIRA.Common.DAL.Silos.Movement_WineSearcherReport.CacheItem(Me.HasNoSellingPrice, Me.HasSellingPrice, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.LocationID, Me.ProducerID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.StockTypeID, Me.IsVegan, Me.IsVegetarian)
            cacheItem.HasNoSellingPrice = HasNoSellingPrice
            cacheItem.HasSellingPrice = HasSellingPrice
            cacheItem.IsBiodynamic = IsBiodynamic
            cacheItem.IsFineWine = IsFineWine
            cacheItem.IsOrganic = IsOrganic
            cacheItem.IsSparkling = IsSparkling
            cacheItem.LocationID = LocationID
            cacheItem.ProducerID = ProducerID
            cacheItem.ProductCategoryID = ProductCategoryID
            cacheItem.ProductID = ProductID
            cacheItem.ProductSubCategoryID = ProductSubCategoryID
            cacheItem.ProductTypeID = ProductTypeID
            cacheItem.StockTypeID = StockTypeID
            cacheItem.IsVegan = IsVegan
            cacheItem.IsVegetarian = IsVegetarian
            ' Cache identity, expiry and procedure details come from this item, so the filtered
            ' result stays tied to the same cached entry.
            cacheItem.CacheItemID = Me.CacheItemID
            cacheItem.CacheExpiryMins = Me.CacheExpiryMins
            cacheItem.ExpiryDateTime = Me.ExpiryDateTime
            cacheItem.ProcName = Me.ProcName
            cacheItem.RootName = Me.RootName
            cacheItem.RootDisplayName = Me.RootDisplayName
            cacheItem.IsMaxRows = Me.IsMaxRows

            'Apply Linq filters to a copy of the ALL DATA master table and set the cacheItem's MasterData ready for binding to the report
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As System.Collections.Generic.IEnumerable(Of System.Data.DataRow)
                Try
                    ' Each clause is True when its filter is off and otherwise tests the row
                    ' column; OrElse short-circuits, so a column is read only when its filter is
                    ' on. Example: IsOrganic True and ProducerID 12, all else off, keeps rows
                    ' whose ISORGANIC is True and PRODUCERID is 12. Field(Of Boolean) throws on a
                    ' DBNull cell, so a null flag column fails only while that flag is being
                    ' filtered.
                    rows = From row In MasterData _
                           Where (Not cacheItem.HasNoSellingPrice OrElse (cacheItem.HasNoSellingPrice AndAlso row.Field(Of Boolean)(Fields.HASNOSELLINGPRICE) = True)) _
                           AndAlso (Not cacheItem.HasSellingPrice OrElse (cacheItem.HasSellingPrice AndAlso row.Field(Of Boolean)(Fields.HASSELLINGPRICE) = True)) _
                           AndAlso (Not cacheItem.IsBiodynamic OrElse (cacheItem.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC) = True)) _
                           AndAlso (Not cacheItem.IsFineWine OrElse (cacheItem.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE) = True)) _
                           AndAlso (Not cacheItem.IsOrganic OrElse (cacheItem.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC) = True)) _
                           AndAlso (Not cacheItem.IsSparkling OrElse (cacheItem.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING) = True)) _
                           AndAlso (Not cacheItem.LocationID.HasValue OrElse (cacheItem.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = cacheItem.LocationID)) _
                           AndAlso (Not cacheItem.ProducerID.HasValue OrElse (cacheItem.ProducerID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCERID) = cacheItem.ProducerID)) _
                           AndAlso (Not cacheItem.ProductCategoryID.HasValue OrElse (cacheItem.ProductCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = cacheItem.ProductCategoryID)) _
                           AndAlso (Not cacheItem.ProductID.HasValue OrElse (cacheItem.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = cacheItem.ProductID)) _
                           AndAlso (Not cacheItem.ProductSubCategoryID.HasValue OrElse (cacheItem.ProductSubCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = cacheItem.ProductSubCategoryID)) _
                           AndAlso (Not cacheItem.ProductTypeID.HasValue OrElse (cacheItem.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = cacheItem.ProductTypeID)) _
                           AndAlso (Not cacheItem.StockTypeID.HasValue OrElse (cacheItem.StockTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKTYPEID) = cacheItem.StockTypeID)) _
                           AndAlso (Not cacheItem.IsVegan OrElse (cacheItem.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN) = True)) _
                           AndAlso (Not cacheItem.IsVegetarian OrElse (cacheItem.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN) = True)) _
                           Select row
                    ' The query is deferred, and ToList runs it here inside the Try, so errors
                    ' raised while reading rows are wrapped below instead of surfacing later at
                    ' Count or CopyToDataTable.
                    rows = rows.ToList()
                Catch ex As Exception
                    ' Adds the report name to any failure and keeps the original as the inner
                    ' exception.
                    Throw New Exception("Linq filtering exception for Movement_WineSearcherReport", ex)
                End Try
                ' CopyToDataTable throws when given no rows, so an empty match must take the other
                ' branch.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' Builds a new table with the source schema, holding copies of the matched
                    ' rows.
                    cacheItem.MasterData = rows.CopyToDataTable()
                Else
                    ' Clone gives the same columns with no rows, so the report still binds to the
                    ' expected schema.
                    cacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so changes to the new item's table do not
                ' reach this item's master table.
                cacheItem.MasterData = Me.MasterData.Copy
            End If

            Return cacheItem
        End Function

    End Class

End Namespace
