' Holds the input values of one cached stock-list query and reuses its rows as a filtered copy, so
' a new query does not need to go back to the database. The properties feed SQLParameters, which
' names each SqlParameter after its property, and LinqParameters copies that list. ApplyLinq
' copies the current values into a new CacheItem and overwrites the filter values with its
' arguments. It also copies the inherited cache settings, then keeps only the rows of MasterData
' that pass every active filter. The original item and its MasterData table are left unchanged, so
' one cached item can serve many differently filtered requests.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Movement_LocationStock_DutyPaidList
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "

    ''' <summary>
    ''' Goes only into SQLParameters; ApplyLinq carries it into the copy unchanged and never filters
    ''' rows by it.
    ''' </summary>
    Public Property DBSearchText As String

    ''' <summary>
    ''' For ApplyLinq, each nullable ID means "any value" when Nothing and "exactly this value" when
    ''' set, e.g. ColourID = 4 keeps only rows whose COLOURID is 4.
    ''' </summary>
    Public Property ColourID As Int32?

    ''' <summary>
    ''' For ApplyLinq, each Boolean flag can only narrow the rows: False means no filter, and True
    ''' keeps only rows whose column is True, so rows with a False value can never be selected on
    ''' their own.
    ''' </summary>
    Public Property HasStock As Boolean

    Public Property IsActive As Boolean

    Public Property IsAgency As Boolean

    Public Property IsAgencyOrVindies As Boolean

    Public Property IsBiodynamic As Boolean

    Public Property IsFineWine As Boolean

    Public Property IsNotAgencyAndNotVindies As Boolean

    Public Property IsOrganic As Boolean

    Public Property IsSparkling As Boolean

    Public Property IsVegan As Boolean

    Public Property IsVegetarian As Boolean

    Public Property IsVindies As Boolean

    Public Property LocationID As Int32?

    Public Property ProductCategoryID As Int32?

    Public Property ProductID As Int32?

    Public Property ProductSubCategoryID As Int32?

    ''' <summary>
    ''' ApplyLinq has no argument for this ID, nor for ProductVarietyID, RegionID or SupplierID, so
    ''' the copy keeps these values from Me and rows are never filtered on them.
    ''' </summary>
    Public Property ProductTagID As Int32?

    Public Property ProductTypeID As Int32?

    Public Property ProductVarietyID As Int32?

    Public Property RegionID As Int32?

    Public Property SupplierID As Int32?

    Public Property ProducerID As Int32?

#End Region

#Region " SQL Parameters and LINQ Parameter Pass Thrus "

    ''' <summary>
    ''' Builds a new list of 24 input parameters on every read, in the same order as the properties,
    ''' using NameOf so that each parameter name matches its property name exactly; renaming a
    ''' property therefore renames the parameter sent to the procedure.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.DBSearchText), SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))

            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ColourID), SqlDbType.Int, ParameterDirection.Input, Me.ColourID))

            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.HasStock), SqlDbType.Bit, ParameterDirection.Input, Me.HasStock))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsActive), SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsAgency), SqlDbType.Bit, ParameterDirection.Input, Me.IsAgency))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsAgencyOrVindies), SqlDbType.Bit, ParameterDirection.Input, Me.IsAgencyOrVindies))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsBiodynamic), SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsFineWine), SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsNotAgencyAndNotVindies), SqlDbType.Bit, ParameterDirection.Input, Me.IsNotAgencyAndNotVindies))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsOrganic), SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsSparkling), SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsVegan), SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsVegetarian), SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.IsVindies), SqlDbType.Bit, ParameterDirection.Input, Me.IsVindies))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.LocationID), SqlDbType.Int, ParameterDirection.Input, Me.LocationID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ProductCategoryID), SqlDbType.Int, ParameterDirection.Input, Me.ProductCategoryID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ProductID), SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ProductSubCategoryID), SqlDbType.Int, ParameterDirection.Input, Me.ProductSubCategoryID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ProductTagID), SqlDbType.Int, ParameterDirection.Input, Me.ProductTagID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ProductTypeID), SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ProductVarietyID), SqlDbType.Int, ParameterDirection.Input, Me.ProductVarietyID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.RegionID), SqlDbType.Int, ParameterDirection.Input, Me.RegionID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.SupplierID), SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
            parameters.Add(ParameterHelper.CreateParameter(NameOf(Me.ProducerID), SqlDbType.Int, ParameterDirection.Input, Me.ProducerID))


            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the parameters of a fresh SQLParameters read, so adding to
    ''' or removing from it does not affect later reads of either property.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Leaves every ID as Nothing and every flag False, which ApplyLinq treats as no filter at all.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Mirror of SQL proc input parameters.
    ''' Pass results of input param discovery query into new Me.  
    ''' Primarily for code completion and typed key values, 
    ''' Can be used to set inputs by field instead of index.  
    ''' Handy for changing selected inputs in middle of page execution (user input changes etc)
    ''' </summary>
    Public Sub New(DBSearchText As String, ColourID As Int32?, HasStock As Boolean, IsActive As Boolean, IsAgency As Boolean, IsAgencyOrVindies As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsNotAgencyAndNotVindies As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, IsVegan As Boolean, IsVegetarian As Boolean, IsVindies As Boolean, LocationID As Int32?, ProductCategoryID As Int32?, ProductID As Int32?, ProductSubCategoryID As Int32?, ProductTagID As Int32?, ProductTypeID As Int32?, ProductVarietyID As Int32?, RegionID As Int32?, SupplierID As Int32?, ProducerID As Int32?)
        ' Sets all 24 input values in declaration order; ApplyLinq depends on this order when it
        ' copies Me positionally.
        MyBase.New()

        Me.DBSearchText = DBSearchText

        Me.ColourID = ColourID

        Me.HasStock = HasStock
        Me.IsActive = IsActive
        Me.IsAgency = IsAgency
        Me.IsAgencyOrVindies = IsAgencyOrVindies
        Me.IsBiodynamic = IsBiodynamic
        Me.IsFineWine = IsFineWine
        Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        Me.IsOrganic = IsOrganic
        Me.IsSparkling = IsSparkling
        Me.IsVegan = IsVegan
        Me.IsVegetarian = IsVegetarian
        Me.IsVindies = IsVindies
        Me.LocationID = LocationID
        Me.ProductCategoryID = ProductCategoryID
        Me.ProductID = ProductID
        Me.ProductSubCategoryID = ProductSubCategoryID
        Me.ProductTagID = ProductTagID
        Me.ProductTypeID = ProductTypeID
        Me.ProductVarietyID = ProductVarietyID
        Me.RegionID = RegionID
        Me.SupplierID = SupplierID
        Me.ProducerID = ProducerID
    End Sub

#End Region

#Region " LINQ Filtering "

    ''' <summary>
    ''' Make a deep new copy of Me with masterdata filtered
    ''' Filtering is done by comparing each input parameter against the masterdata values. 
    ''' The procedural names of the input params and datasource fields must match and be of compatible type.
    ''' Supported comparison types: bool, int, string, date, date range
    ''' </summary>
    Public Overloads Function ApplyLinq(ColourID As Int32?, HasStock As Boolean, IsActive As Boolean, IsAgency As Boolean, IsAgencyOrVindies As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsNotAgencyAndNotVindies As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, IsVegan As Boolean, IsVegetarian As Boolean, IsVindies As Boolean, LocationID As Int32?, ProductCategoryID As Int32?, ProductID As Int32?, ProductSubCategoryID As Int32?, ProductTypeID As Int32?, ProducerID As Int32?) As CacheItem

        ' Starts from a full copy of the current inputs so that the values ApplyLinq does not take
        ' as arguments survive into the result.
        Dim FilteredCacheItem As New CacheItem(Me.DBSearchText, Me.ColourID, Me.HasStock, Me.IsActive, Me.IsAgency, Me.IsAgencyOrVindies, Me.IsBiodynamic, Me.IsFineWine, Me.IsNotAgencyAndNotVindies, Me.IsOrganic, Me.IsSparkling, Me.IsVegan, Me.IsVegetarian, Me.IsVindies, Me.LocationID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTagID, Me.ProductTypeID, Me.ProductVarietyID, Me.RegionID, Me.SupplierID, Me.ProducerID)

        'override with input parameters
        FilteredCacheItem.ColourID = ColourID
        ' Only these 19 values are replaced; together with ColourID above they are exactly the
        ' values the Where clause below tests.
        FilteredCacheItem.HasStock = HasStock
        FilteredCacheItem.IsActive = IsActive
        FilteredCacheItem.IsAgency = IsAgency
        FilteredCacheItem.IsAgencyOrVindies = IsAgencyOrVindies
        FilteredCacheItem.IsBiodynamic = IsBiodynamic
        FilteredCacheItem.IsFineWine = IsFineWine
        FilteredCacheItem.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        FilteredCacheItem.IsOrganic = IsOrganic
        FilteredCacheItem.IsSparkling = IsSparkling
        FilteredCacheItem.IsVegan = IsVegan
        FilteredCacheItem.IsVegetarian = IsVegetarian
        FilteredCacheItem.IsVindies = IsVindies
        FilteredCacheItem.LocationID = LocationID
        FilteredCacheItem.ProductCategoryID = ProductCategoryID
        FilteredCacheItem.ProductID = ProductID
        FilteredCacheItem.ProductSubCategoryID = ProductSubCategoryID
        FilteredCacheItem.ProductTypeID = ProductTypeID
        FilteredCacheItem.ProducerID = ProducerID

        ' Copies the inherited cache settings so that the filtered item keeps the same identity,
        ' procedure, expiry and max-rows state as its source.
        FilteredCacheItem.CacheItemID = Me.CacheItemID
        FilteredCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        FilteredCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        FilteredCacheItem.ProcName = Me.ProcName
        FilteredCacheItem.RootName = Me.RootName
        FilteredCacheItem.RootDisplayName = Me.RootDisplayName
        FilteredCacheItem.IsMaxRows = Me.IsMaxRows
        'only filter if the cache clear indcates one of our key fields and we have masterdata
        If (Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0) Then

            'Maintains the original row order, to preserve the latest record being at the start of the table
            Dim FilteredRows As IEnumerable(Of DataRow) = Nothing
            ' Each clause follows one pattern: an inactive filter (Nothing ID or False flag)
            ' short-circuits to True, and an active one compares the row's column. For example,
            ' with IsVegan True and LocationID 3, a row passes only if ISVEGAN is True and
            ' LOCATIONID is 3. All clauses are joined with AndAlso, so a row must pass every
            ' active filter.
            Try
                ' ToList runs the query inside this Try, so errors from row.Field are wrapped.
                ' row.Field(Of Boolean) fails on a null column, and ID comparison uses Int32? so
                ' null IDs do not fail.
                FilteredRows = From row In Me.MasterData
                               Where (Not FilteredCacheItem.ColourID.HasValue OrElse (FilteredCacheItem.ColourID.HasValue AndAlso row.Field(Of Int32?)(Fields.COLOURID) = FilteredCacheItem.ColourID)) AndAlso
                               (Not FilteredCacheItem.HasStock OrElse (FilteredCacheItem.HasStock AndAlso row.Field(Of Boolean)(Fields.HASSTOCK))) AndAlso
                               (Not FilteredCacheItem.IsActive OrElse (FilteredCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                               (Not FilteredCacheItem.IsAgency OrElse (FilteredCacheItem.IsAgency AndAlso row.Field(Of Boolean)(Fields.ISAGENCY))) AndAlso
                               (Not FilteredCacheItem.IsAgencyOrVindies OrElse (FilteredCacheItem.IsAgencyOrVindies AndAlso row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES))) AndAlso
                               (Not FilteredCacheItem.IsBiodynamic OrElse (FilteredCacheItem.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC))) AndAlso
                               (Not FilteredCacheItem.IsFineWine OrElse (FilteredCacheItem.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE))) AndAlso
                               (Not FilteredCacheItem.IsNotAgencyAndNotVindies OrElse (FilteredCacheItem.IsNotAgencyAndNotVindies AndAlso row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES))) AndAlso
                               (Not FilteredCacheItem.IsOrganic OrElse (FilteredCacheItem.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC))) AndAlso
                               (Not FilteredCacheItem.IsSparkling OrElse (FilteredCacheItem.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING))) AndAlso
                               (Not FilteredCacheItem.IsVegan OrElse (FilteredCacheItem.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN))) AndAlso
                               (Not FilteredCacheItem.IsVegetarian OrElse (FilteredCacheItem.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN))) AndAlso
                               (Not FilteredCacheItem.IsVindies OrElse (FilteredCacheItem.IsVindies AndAlso row.Field(Of Boolean)(Fields.ISVINDIES))) AndAlso
                               (Not FilteredCacheItem.LocationID.HasValue OrElse (FilteredCacheItem.LocationID.HasValue AndAlso row.Field(Of Int32?)(Fields.LOCATIONID) = FilteredCacheItem.LocationID)) AndAlso
                               (Not FilteredCacheItem.ProductCategoryID.HasValue OrElse (FilteredCacheItem.ProductCategoryID.HasValue AndAlso row.Field(Of Int32?)(Fields.PRODUCTCATEGORYID) = FilteredCacheItem.ProductCategoryID)) AndAlso
                               (Not FilteredCacheItem.ProductID.HasValue OrElse (FilteredCacheItem.ProductID.HasValue AndAlso row.Field(Of Int32?)(Fields.PRODUCTID) = FilteredCacheItem.ProductID)) AndAlso
                               (Not FilteredCacheItem.ProductSubCategoryID.HasValue OrElse (FilteredCacheItem.ProductSubCategoryID.HasValue AndAlso row.Field(Of Int32?)(Fields.PRODUCTSUBCATEGORYID) = FilteredCacheItem.ProductSubCategoryID)) AndAlso
                               (Not FilteredCacheItem.ProductTypeID.HasValue OrElse (FilteredCacheItem.ProductTypeID.HasValue AndAlso row.Field(Of Int32?)(Fields.PRODUCTTYPEID) = FilteredCacheItem.ProductTypeID)) AndAlso
                               (Not FilteredCacheItem.ProducerID.HasValue OrElse (FilteredCacheItem.ProducerID.HasValue AndAlso row.Field(Of Int32?)(Fields.PRODUCERID) = FilteredCacheItem.ProducerID))
                               Select row
                FilteredRows = FilteredRows.ToList()
            Catch ex As Exception
                ' Wraps any failure with the name of this query so it can be told apart from other
                ' cache items, while the inner exception keeps the original cause.
                Throw New Exception("Linq filtering exception for Movement_LocationStock_DutyPaidList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, which is why Count is checked first.
            If (FilteredRows IsNot Nothing AndAlso FilteredRows.Count > 0) Then
                ' Copies the matching rows into a new table with the same columns, so changes to
                ' the result do not touch the cached source rows.
                FilteredCacheItem.MasterData = FilteredRows.CopyToDataTable
            Else
                'blank
                FilteredCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            'no linq just deepcopy masterdata
            FilteredCacheItem.MasterData = Me.MasterData.Copy
        End If

        ' The caller gets a new item; Me and its MasterData are not modified by the filtering.
        Return FilteredCacheItem
    End Function

#End Region

End Class
End Namespace
