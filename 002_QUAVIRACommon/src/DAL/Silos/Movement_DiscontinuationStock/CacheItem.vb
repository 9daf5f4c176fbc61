' Holds a set of product filter criteria, turns them into SQL parameters, and derives narrower
' result sets in memory. A caller fills the criteria through the full constructor or the
' properties. SQLParameters then sends them in declaration order, and the inherited MasterData
' table holds the rows that belong to those criteria. ApplyLinq builds a new item that keeps the
' source's cache identity and expiry but holds only the MasterData rows matching twelve new
' criteria, and it never alters the source's table. The Fields module supplies the column names
' that the in-memory filter reads.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Imports Sage50Helper
Imports System.Web

Namespace DAL.Silos.Movement_DiscontinuationStock

  ''' <summary>
  ''' Each instance pairs one combination of criteria with its result rows. DBSearchText,
  ''' FilterRegionID, ProductVarietyID and SupplierID are not arguments to ApplyLinq and are never
  ''' tested by its filter. A derived item therefore carries them over unchanged from its source.
  ''' </summary>
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property [DBSearchText] As String
    Public Property [ColourID] As Nullable(Of Int32)
    Public Property [FilterRegionID] As Nullable(Of Int32)
    Public Property [IsBiodynamic] As Boolean
    Public Property [IsFineWine] As Boolean
    Public Property [IsOrganic] As Boolean
    Public Property [IsSparkling] As Boolean
    Public Property [ProducerID] As Nullable(Of Int32)
    Public Property [ProductCategoryID] As Nullable(Of Int32)
    Public Property [ProductSubCategoryID] As Nullable(Of Int32)
    Public Property [ProductTypeID] As Nullable(Of Int32)
    Public Property [ProductVarietyID] As Nullable(Of Int32)
    Public Property [SupplierID] As Nullable(Of Int32)
    Public Property [Vintage] As Nullable(Of Int32)
    Public Property [IsVegan] As Boolean
    Public Property [IsVegetarian] As Boolean

    ''' <summary>
    ''' Builds a new list on every read, with one input parameter per property in declaration order.
    ''' Booleans go as Bit, so a False flag is sent as 0 rather than left out. A Nothing ID or
    ''' vintage is handed to ParameterHelper.CreateParameter as it stands.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
        parameters.Add(ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, Me.ColourID))
        parameters.Add(ParameterHelper.CreateParameter("FilterRegionID", SqlDbType.Int, ParameterDirection.Input, Me.FilterRegionID))
        parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))
        parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))
        parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))
        parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))
        parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, Me.ProducerID))
        parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductCategoryID))
        parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductSubCategoryID))
        parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
        parameters.Add(ParameterHelper.CreateParameter("ProductVarietyID", SqlDbType.Int, ParameterDirection.Input, Me.ProductVarietyID))
        parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
        parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Me.Vintage))
        parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
        parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list that holds the parameters produced by SQLParameters, so a caller can
    ''' add or remove entries without touching any other list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Leaves every ID and the vintage at Nothing and every flag at False. The cache metadata comes
    ''' from the base constructor.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Assigns each argument to the property of the same name. ApplyLinq relies on this to copy all
    ''' sixteen criteria before it overwrites twelve of them.
    ''' </summary>
    Public Sub New(ByVal [DBSearchText] As String, ByVal [ColourID] As Nullable(Of Int32), ByVal [FilterRegionID] As Nullable(Of Int32), ByVal [IsBiodynamic] As Boolean, ByVal [IsFineWine] As Boolean, ByVal [IsOrganic] As Boolean, ByVal [IsSparkling] As Boolean, ByVal [ProducerID] As Nullable(Of Int32), ByVal [ProductCategoryID] As Nullable(Of Int32), ByVal [ProductSubCategoryID] As Nullable(Of Int32), ByVal [ProductTypeID] As Nullable(Of Int32), ByVal [ProductVarietyID] As Nullable(Of Int32), ByVal [SupplierID] As Nullable(Of Int32), ByVal [Vintage] As Nullable(Of Int32), ByVal [IsVegan] As Boolean, ByVal [IsVegetarian] As Boolean)
      Me.DBSearchText = [DBSearchText]
      Me.ColourID = [ColourID]
      Me.FilterRegionID = [FilterRegionID]
      Me.IsBiodynamic = [IsBiodynamic]
      Me.IsFineWine = [IsFineWine]
      Me.IsOrganic = [IsOrganic]
      Me.IsSparkling = [IsSparkling]
      Me.ProducerID = [ProducerID]
      Me.ProductCategoryID = [ProductCategoryID]
      Me.ProductSubCategoryID = [ProductSubCategoryID]
      Me.ProductTypeID = [ProductTypeID]
      Me.ProductVarietyID = [ProductVarietyID]
      Me.SupplierID = [SupplierID]
      Me.Vintage = [Vintage]
      Me.IsVegan = [IsVegan]
      Me.IsVegetarian = [IsVegetarian]
    End Sub

    ''' <summary>
    ''' Derives a new item by filtering this item's MasterData rows, not by querying the database
    ''' again. The arguments replace the criteria rather than combining with this item's values. As
    ''' a result, rows dropped by an earlier ApplyLinq cannot return even when the new criteria are
    ''' wider, although the new item records the wider criteria. For example, with ColourID 3,
    ''' IsOrganic True and everything else Nothing or False, a row survives only if its COLOURID is
    ''' 3 and its ISORGANIC is True. A row whose COLOURID is DBNull gives a null comparison and is
    ''' dropped.
    ''' </summary>
    Public Function ApplyLinq([ColourID] As Nullable(Of Int32), [IsBiodynamic] As Boolean, [IsFineWine] As Boolean, [IsOrganic] As Boolean, [IsSparkling] As Boolean, [ProducerID] As Nullable(Of Int32), [ProductCategoryID] As Nullable(Of Int32), [ProductSubCategoryID] As Nullable(Of Int32), [ProductTypeID] As Nullable(Of Int32), [Vintage] As Nullable(Of Int32), [IsVegan] As Boolean, [IsVegetarian] As Boolean) As CacheItem
      ' Copies all sixteen criteria first so that the four not passed in survive. The twelve
      ' assignments that follow then overwrite the rest with the arguments.
      Dim newCache As New CacheItem(Me.DBSearchText, Me.ColourID, Me.FilterRegionID, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProducerID, Me.ProductCategoryID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.ProductVarietyID, Me.SupplierID, Me.Vintage, Me.IsVegan, Me.IsVegetarian)

      newCache.ColourID = [ColourID]
      newCache.IsBiodynamic = [IsBiodynamic]
      newCache.IsFineWine = [IsFineWine]
      newCache.IsOrganic = [IsOrganic]
      newCache.IsSparkling = [IsSparkling]
      newCache.ProducerID = [ProducerID]
      newCache.ProductCategoryID = [ProductCategoryID]
      newCache.ProductSubCategoryID = [ProductSubCategoryID]
      newCache.ProductTypeID = [ProductTypeID]
      newCache.Vintage = [Vintage]
      newCache.IsVegan = [IsVegan]
      newCache.IsVegetarian = [IsVegetarian]

      ' Copies the base cache metadata, so the derived item reports the same ID, expiry, procedure
      ' and root names as its source. It differs only in its criteria and rows.
      newCache.CacheItemID = Me.CacheItemID
      newCache.CacheExpiryMins = Me.CacheExpiryMins
      newCache.ExpiryDateTime = Me.ExpiryDateTime
      newCache.ProcName = Me.ProcName
      newCache.RootName = Me.RootName
      newCache.RootDisplayName = Me.RootDisplayName
      newCache.IsMaxRows = Me.IsMaxRows
      If (Not Me.LinqParameters Is Nothing) AndAlso Me.LinqParameters.Count > 0 Then
        Dim query As IEnumerable(Of DataRow) = Nothing
        Try
          ' ToList runs the query inside this Try. A False flag keeps every row, and True keeps
          ' only rows whose column is True, so no filter can select rows where a flag is False. A
          ' flag's column is read only while that flag is True, and then it must not hold DBNull,
          ' because Field(Of Boolean) cannot return a null. A Nothing ID or Vintage skips that
          ' condition entirely.
          query = From row In MasterData
                       Where If(newCache.ColourID Is Nothing, True, If(newCache.ColourID Is Nothing, False, row.Field(Of Nullable(Of Int32))(Fields.COLOURID) = newCache.ColourID)) _
                       AndAlso If(newCache.IsBiodynamic = False, True, If(newCache.IsBiodynamic, row.Field(Of Boolean)(Fields.ISBIODYNAMIC) = True, row.Field(Of Boolean)(Fields.ISBIODYNAMIC) = False)) _
                       AndAlso If(newCache.IsFineWine = False, True, If(newCache.IsFineWine, row.Field(Of Boolean)(Fields.ISFINEWINE) = True, row.Field(Of Boolean)(Fields.ISFINEWINE) = False)) _
                       AndAlso If(newCache.IsOrganic = False, True, If(newCache.IsOrganic, row.Field(Of Boolean)(Fields.ISORGANIC) = True, row.Field(Of Boolean)(Fields.ISORGANIC) = False)) _
                       AndAlso If(newCache.IsSparkling = False, True, If(newCache.IsSparkling, row.Field(Of Boolean)(Fields.ISSPARKLING) = True, row.Field(Of Boolean)(Fields.ISSPARKLING) = False)) _
                       AndAlso If(newCache.ProducerID Is Nothing, True, If(newCache.ProducerID Is Nothing, False, row.Field(Of Nullable(Of Int32))(Fields.PRODUCERID) = newCache.ProducerID)) _
                       AndAlso If(newCache.ProductCategoryID Is Nothing, True, If(newCache.ProductCategoryID Is Nothing, False, row.Field(Of Nullable(Of Int32))(Fields.PRODUCTCATEGORYID) = newCache.ProductCategoryID)) _
                       AndAlso If(newCache.ProductSubCategoryID Is Nothing, True, If(newCache.ProductSubCategoryID Is Nothing, False, row.Field(Of Nullable(Of Int32))(Fields.PRODUCTSUBCATEGORYID) = newCache.ProductSubCategoryID)) _
                       AndAlso If(newCache.ProductTypeID Is Nothing, True, If(newCache.ProductTypeID Is Nothing, False, row.Field(Of Nullable(Of Int32))(Fields.PRODUCTTYPEID) = newCache.ProductTypeID)) _
                       AndAlso If(newCache.Vintage Is Nothing, True, If(newCache.Vintage Is Nothing, False, row.Field(Of Nullable(Of Int32))(Fields.VINTAGE) = newCache.Vintage)) _
                       AndAlso If(newCache.IsVegan = False, True, If(newCache.IsVegan, row.Field(Of Boolean)(Fields.ISVEGAN) = True, row.Field(Of Boolean)(Fields.ISVEGAN) = False)) _
                       AndAlso If(newCache.IsVegetarian = False, True, If(newCache.IsVegetarian, row.Field(Of Boolean)(Fields.ISVEGETARIAN) = True, row.Field(Of Boolean)(Fields.ISVEGETARIAN) = False)) _
                       Select row
          ' Replaces the deferred query with a materialised list. Any exception from Field is
          ' therefore raised here, and the Catch below wraps it.
          query = query.ToList()
        Catch ex As Exception
          ' Wraps any failure, such as a column named in Fields that is absent from MasterData,
          ' and keeps the original error as the InnerException.
          Throw New Exception("Linq filtering exception for Movement_DiscontinuationStock", ex)
        End Try

        ' CopyToDataTable throws when the sequence holds no rows, so the empty case must not reach
        ' it. Instead, Clone yields a table with MasterData's columns and no rows. Either way the
        ' new item gets a table with the source's schema that is separate from the source's table.
        If (Not query Is Nothing) AndAlso query.Count > 0 Then
          newCache.MasterData = query.CopyToDataTable()
        Else
          newCache.MasterData = MasterData.Clone()
        End If
      Else
        'No Need to clone
        newCache.MasterData = MasterData.Copy()
      End If
      Return newCache
    End Function

  End Class

  ''' <summary>
  ''' Gives the column names that ApplyLinq looks up in MasterData. Each name used by the filter
  ''' must exist in that table, or the lookup fails inside the Try and surfaces as the wrapped
  ''' exception. The members are Public fields rather than constants, so reassigning one at run time
  ''' changes which column every later filter reads.
  ''' </summary>
  Public Module Fields
    Public COLOURID As String = "COLOURID"
    Public COLOURNAME As String = "COLOURNAME"
    Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"
    Public FILTERREGIONID As String = "FILTERREGIONID"
    Public ISACTIVE As String = "ISACTIVE"
    ''' <summary>
    ''' Read with Field(Of Boolean) only while the matching flag argument is True. A DBNull in this
    ''' column therefore breaks the filter only when that flag is set.
    ''' </summary>
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    ''' <summary>
    ''' Read as a nullable integer, so DBNull becomes Nothing. A row holding DBNull here never
    ''' matches a set ProducerID.
    ''' </summary>
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTCATEGORYNAME As String = "PRODUCTCATEGORYNAME"
    Public PRODUCTCODE As String = "PRODUCTCODE"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"
    Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTSUBCATEGORYNAME As String = "PRODUCTSUBCATEGORYNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public PRODUCTVARIETYID As String = "PRODUCTVARIETYID"
    Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
    Public PRODUCTWEIGHT As String = "PRODUCTWEIGHT"
    Public REGIONID As String = "REGIONID"
    Public REGIONNAME As String = "REGIONNAME"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public VATTYPEID As String = "VATTYPEID"
    ''' <summary>
    ''' Compared as a nullable integer against the Vintage argument. A Nothing argument skips the
    ''' comparison, so rows of every vintage are kept, including those with DBNull.
    ''' </summary>
    Public VINTAGE As String = "VINTAGE"
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
  End Module

End Namespace
