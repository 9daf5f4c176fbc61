' Holds the filter values for a product search, turns them into SQL input parameters, and can
' derive a narrower copy of a cached result by filtering its MasterData rows in memory. A caller
' sets the filters through the properties or the full constructor and reads SQLParameters for a
' database call. ApplyLinq may later be called on an item whose MasterData is already set. It
' leaves this item's filters and table untouched, and builds a new CacheItem that carries the same
' inherited cache settings plus either the matching rows or an empty table with the same columns.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Product_Search

  ''' <summary>
  ''' CacheItem
  '''   for Product_Search
  ''' </summary>
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The search text goes only into SQLParameters; ApplyLinq never filters on it and passes it
    ''' unchanged to the new item.
    ''' </summary>
    Public Property DBSearchText As String
    ''' <summary>
    ''' In ApplyLinq each Boolean flag narrows only when True, keeping rows whose column is True;
    ''' False means no restriction, so a filter can never select rows where the flag is False.
    ''' </summary>
    Public Property IsActive As Boolean
    ''' <summary>
    ''' In ApplyLinq a Nothing Int32? places no restriction on its column, and a set value keeps
    ''' only rows with an equal column value, for example ProductID 5 keeps rows whose product
    ''' column is 5 whatever their vintage.
    ''' </summary>
    Public Property ProductID As Int32?
    Public Property Vintage As Int32?
    Public Property ColourID As Int32?
    Public Property IsBiodynamic As Boolean
    Public Property IsFineWine As Boolean
    Public Property IsOrganic As Boolean
    Public Property IsSparkling As Boolean
    Public Property ProducerID As Int32?
    Public Property ProductCategoryID As Int32?
    Public Property ProductSubCategoryID As Int32?
    Public Property ProductTypeID As Int32?
    Public Property RegionID As Int32?
    ''' <summary>
    ''' ProductTagID and ProductVarietyID are sent as SQL parameters, but ApplyLinq takes no
    ''' arguments for them and does not filter on them; it copies them from this item.
    ''' </summary>
    Public Property ProductTagID As Int32?
    Public Property ProductVarietyID As Int32?
    Public Property IsVegan As Boolean
    Public Property IsVegetarian As Boolean
    Public Property IsAgency As Boolean
    Public Property IsVindies As Boolean

    ''' <summary>
    ''' Builds a new list on every read, with one input parameter per property in declaration order,
    ''' twenty in all: VarChar for the text, Bit for the flags and Int for the IDs.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get

        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Vintage))
        parameters.Add(ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, ColourID))
        parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
        parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
        parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
        parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
        parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
        parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
        parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
        parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
        parameters.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))
        parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, ProductTagID))
        parameters.Add(ParameterHelper.CreateParameter("ProductVarietyID", SqlDbType.Int, ParameterDirection.Input, ProductVarietyID))
        parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
        parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
        parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, IsAgency))
        parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, IsVindies))
        Return parameters
      End Get
    End Property
    ''' <summary>
    ''' Returns a separate list holding the same entries as SQLParameters, so a caller can add to or
    ''' remove from it without touching the SQL list; ApplyLinq checks it before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Leaves every filter at its type default (Nothing text and IDs, False flags), so an item
    ''' built this way filters nothing until properties are set.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' The parameter names shadow the properties, which is why each assignment needs Me.
    ''' </summary>
    Public Sub New(DBSearchText As String, IsActive As Boolean, ProductID As Int32?, Vintage As Int32?, ColourID As Int32?, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, ProducerID As Int32?, ProductCategoryID As Int32?, ProductSubCategoryID As Int32?, ProductTypeID As Int32?, RegionID As Int32?, ProductTagID As Int32?, ProductVarietyID As Int32?, IsVegan As Boolean, IsVegetarian As Boolean, IsAgency As Boolean, IsVindies As Boolean)
      MyBase.New()
      Me.DBSearchText = DBSearchText
      Me.IsActive = IsActive
      Me.ProductID = ProductID
      Me.Vintage = Vintage
      Me.ColourID = ColourID
      Me.IsBiodynamic = IsBiodynamic
      Me.IsFineWine = IsFineWine
      Me.IsOrganic = IsOrganic
      Me.IsSparkling = IsSparkling
      Me.ProducerID = ProducerID
      Me.ProductCategoryID = ProductCategoryID
      Me.ProductSubCategoryID = ProductSubCategoryID
      Me.ProductTypeID = ProductTypeID
      Me.RegionID = RegionID
      Me.ProductTagID = ProductTagID
      Me.ProductVarietyID = ProductVarietyID
      Me.IsVegan = IsVegan
      Me.IsVegetarian = IsVegetarian
      Me.IsAgency = IsAgency
      Me.IsVindies = IsVindies
    End Sub

    ''' <summary>
    ''' Filters this item's MasterData with the given values and returns the result as a new
    ''' CacheItem. The same filters are stored on that item, so it describes its own rows.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean, ProductID As Int32?, Vintage As Int32?, ColourID As Int32?, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, ProducerID As Int32?, ProductCategoryID As Int32?, ProductSubCategoryID As Int32?, ProductTypeID As Int32?, RegionID As Int32?, IsVegan As Boolean, IsVegetarian As Boolean, IsAgency As Boolean, IsVindies As Boolean) As CacheItem
      ' Inside this method the argument names hide the matching properties, so the Me-qualified
      ' values seed the copy here; DBSearchText, ProductTagID and ProductVarietyID have no
      ' argument and resolve to this item's properties.
      Dim oCacheItem As New CacheItem(DBSearchText, Me.IsActive, Me.ProductID, Me.Vintage, Me.ColourID, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProducerID, Me.ProductCategoryID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.RegionID, ProductTagID, ProductVarietyID, Me.IsVegan, Me.IsVegetarian, Me.IsAgency, Me.IsVindies)

      ' The arguments then replace the seeded filter values, so the query below reads the
      ' requested filters from oCacheItem, not from Me.
      oCacheItem.IsActive = IsActive
      oCacheItem.ProductID = ProductID
      oCacheItem.Vintage = Vintage
      oCacheItem.ColourID = ColourID
      oCacheItem.IsBiodynamic = IsBiodynamic
      oCacheItem.IsFineWine = IsFineWine
      oCacheItem.IsOrganic = IsOrganic
      oCacheItem.IsSparkling = IsSparkling
      oCacheItem.ProducerID = ProducerID
      oCacheItem.ProductCategoryID = ProductCategoryID
      oCacheItem.ProductSubCategoryID = ProductSubCategoryID
      oCacheItem.ProductTypeID = ProductTypeID
      oCacheItem.RegionID = RegionID
      oCacheItem.IsVegan = IsVegan
      oCacheItem.IsVegetarian = IsVegetarian
      oCacheItem.IsAgency = IsAgency
      oCacheItem.IsVindies = IsVindies
      ' Copies the inherited cache settings unchanged, so the new item differs from this one only
      ' in its filter values and MasterData.
      oCacheItem.CacheItemID = Me.CacheItemID
      oCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      oCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      oCacheItem.ProcName = Me.ProcName
      oCacheItem.RootName = Me.RootName
      oCacheItem.RootDisplayName = Me.RootDisplayName
      oCacheItem.IsMaxRows = Me.IsMaxRows

      ' Only when parameters exist are the rows filtered; otherwise the whole table is copied as
      ' it is.
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim oResult As IEnumerable(Of DataRow)
        Try
          ' ToList runs the Where inside this Try. A flag column is read only when its flag is
          ' set, and Field(Of Boolean) throws on DBNull. A row with a null ID column never matches
          ' a set ID, because the nullable comparison gives Nothing, which Where treats as False.
          oResult = From Data In Me.MasterData
                    Where
                    (Not oCacheItem.IsActive OrElse (oCacheItem.IsActive AndAlso Data.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                    ((oCacheItem.ProductID Is Nothing) OrElse (oCacheItem.ProductID IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.PRODUCTID) = oCacheItem.ProductID)) AndAlso
                    ((oCacheItem.Vintage Is Nothing) OrElse (oCacheItem.Vintage IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.VINTAGE) = oCacheItem.Vintage)) AndAlso
                    ((oCacheItem.ColourID Is Nothing) OrElse (oCacheItem.ColourID IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.COLOURID) = oCacheItem.ColourID)) AndAlso
                    (Not oCacheItem.IsBiodynamic OrElse (oCacheItem.IsBiodynamic AndAlso Data.Field(Of Boolean)(Fields.ISBIODYNAMIC))) AndAlso
                    (Not oCacheItem.IsFineWine OrElse (oCacheItem.IsFineWine AndAlso Data.Field(Of Boolean)(Fields.ISFINEWINE))) AndAlso
                    (Not oCacheItem.IsOrganic OrElse (oCacheItem.IsOrganic AndAlso Data.Field(Of Boolean)(Fields.ISORGANIC))) AndAlso
                    (Not oCacheItem.IsSparkling OrElse (oCacheItem.IsSparkling AndAlso Data.Field(Of Boolean)(Fields.ISSPARKLING))) AndAlso
                    ((oCacheItem.ProducerID Is Nothing) OrElse (oCacheItem.ProducerID IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.PRODUCERID) = oCacheItem.ProducerID)) AndAlso
                    ((oCacheItem.ProductCategoryID Is Nothing) OrElse (oCacheItem.ProductCategoryID IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.PRODUCTCATEGORYID) = oCacheItem.ProductCategoryID)) AndAlso
                    ((oCacheItem.ProductSubCategoryID Is Nothing) OrElse (oCacheItem.ProductSubCategoryID IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.PRODUCTSUBCATEGORYID) = oCacheItem.ProductSubCategoryID)) AndAlso
                    ((oCacheItem.ProductTypeID Is Nothing) OrElse (oCacheItem.ProductTypeID IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.PRODUCTTYPEID) = oCacheItem.ProductTypeID)) AndAlso
                    ((oCacheItem.RegionID Is Nothing) OrElse (oCacheItem.RegionID IsNot Nothing AndAlso Data.Field(Of Int32?)(Fields.REGIONID) = oCacheItem.RegionID)) AndAlso
                    (Not oCacheItem.IsVegan OrElse (oCacheItem.IsVegan AndAlso Data.Field(Of Boolean)(Fields.ISVEGAN))) AndAlso
                    (Not oCacheItem.IsVegetarian OrElse (oCacheItem.IsVegetarian AndAlso Data.Field(Of Boolean)(Fields.ISVEGETARIAN))) AndAlso
                    (Not oCacheItem.IsAgency OrElse (oCacheItem.IsAgency AndAlso Data.Field(Of Boolean)(Fields.ISAGENCY))) AndAlso
                    (Not oCacheItem.IsVindies OrElse (oCacheItem.IsVindies AndAlso Data.Field(Of Boolean)(Fields.ISVINDIES)))
                    Select Data
          oResult = oResult.ToList()
        Catch ex As Exception
          ' Wraps any failure from the query, keeping the original exception as the inner
          ' exception so the failing column can still be traced.
          Throw New Exception("Linq filtering exception for Product_Search", ex)
        End Try
        ' CopyToDataTable throws when its source holds no rows, so the empty case is handled
        ' separately.
        If oResult IsNot Nothing AndAlso oResult.Count > 0 Then
          ' Builds a new table from the matching rows, leaving this item's MasterData as it was.
          oCacheItem.MasterData = oResult.CopyToDataTable()
        Else
          ' Clone copies only the schema, so a search with no matches still returns a table with
          ' the same columns and zero rows.
          oCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates both schema and rows, so the new item owns its table and changes to it
        ' do not reach this item.
        oCacheItem.MasterData = Me.MasterData.Copy
      End If

      ' The result is always a new item with its own MasterData.
      Return oCacheItem

    End Function

  End Class

End Namespace
