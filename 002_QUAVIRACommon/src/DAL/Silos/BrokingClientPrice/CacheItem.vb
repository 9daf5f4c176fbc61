' Holds the filter values for the broking client price data, turning them into a fixed list of
' thirteen SQL input parameters and using them to filter the cached MasterData table in memory. A
' caller fills the properties directly or through the full constructor, then reads SQLParameters
' for the database call. ApplyLinq returns a new CacheItem that keeps this item's search text and
' base cache settings, takes new filter values from its arguments, and holds only the matching
' rows. The source item's MasterData is read but not changed.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient


Namespace DAL.Silos.BrokingClientPrice
Public Class CacheItem
    Inherits Framework.CacheItem

    'This class is used to define input parameters for the cache and linq filtering

    Property DBSearchText As String
    ''' <summary>
    ''' For every Boolean flag here, False is the default and means no filter in ApplyLinq, while
    ''' True keeps only rows whose matching column is True.
    ''' </summary>
    Property IsBiodynamic As Boolean
    Property IsFineWine As Boolean
    Property IsOrganic As Boolean
    Property IsSparkling As Boolean
    ''' <summary>
    ''' For every nullable ID here, Nothing means no filter in ApplyLinq, and a value keeps only
    ''' rows whose matching column equals it.
    ''' </summary>
    Property ProducerID As Nullable(Of Integer)
    Property ProductCategoryID As Nullable(Of Integer)
    Property ProductID As Nullable(Of Integer)
    Property ProductSubCategoryID As Nullable(Of Integer)
    Property ProductTypeID As Nullable(Of Integer)
    Property SellingClientID As Nullable(Of Integer)
    Property IsVegan As Boolean
    Property IsVegetarian As Boolean


    ''' <summary>
    ''' Builds a new list on each read, always thirteen input parameters in the same order as the
    ''' properties and with names lacking any prefix; the nullable IDs go to ParameterHelper as they
    ''' are, so an unset ID reaches it as Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("DBSearchText",
                   SqlDbType.VarChar,
                   ParameterDirection.Input, DBSearchText))
            parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic",
                   SqlDbType.Bit,
                   ParameterDirection.Input, IsBiodynamic))
            parameters.Add(ParameterHelper.CreateParameter("IsFineWine",
                   SqlDbType.Bit,
                   ParameterDirection.Input, IsFineWine))
            parameters.Add(ParameterHelper.CreateParameter("IsOrganic",
                   SqlDbType.Bit,
                   ParameterDirection.Input, IsOrganic))
            parameters.Add(ParameterHelper.CreateParameter("IsSparkling",
                   SqlDbType.Bit,
                   ParameterDirection.Input, IsSparkling))
            parameters.Add(ParameterHelper.CreateParameter("ProducerID",
                   SqlDbType.Int,
                   ParameterDirection.Input, ProducerID))
            parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID",
                   SqlDbType.Int,
                   ParameterDirection.Input, ProductCategoryID))
            parameters.Add(ParameterHelper.CreateParameter("ProductID",
                   SqlDbType.Int,
                   ParameterDirection.Input, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID",
                   SqlDbType.Int,
                   ParameterDirection.Input, ProductSubCategoryID))
            parameters.Add(ParameterHelper.CreateParameter("ProductTypeID",
                   SqlDbType.Int,
                   ParameterDirection.Input, ProductTypeID))
            parameters.Add(ParameterHelper.CreateParameter("SellingClientID",
                   SqlDbType.Int,
                   ParameterDirection.Input, SellingClientID))
            parameters.Add(ParameterHelper.CreateParameter("IsVegan",
                    SqlDbType.Bit,
                    ParameterDirection.Input, IsVegan))
            parameters.Add(ParameterHelper.CreateParameter("IsVegetarian",
                         SqlDbType.Bit,
                    ParameterDirection.Input, IsVegetarian))
            Return parameters
        End Get
    End Property


    ''' <summary>
    ''' Returns a separate list holding the SqlParameter objects from a fresh SQLParameters read, so
    ''' it has the same thirteen entries; ApplyLinq only checks that it is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property


    ''' <summary>
    ''' Leaves every filter at its default: flags False, IDs and DBSearchText Nothing.
    ''' </summary>
    Sub New()

    End Sub


    ''' <summary>
    ''' Sets the thirteen filter properties only; members inherited from Framework.CacheItem keep
    ''' their defaults, which is why ApplyLinq copies them separately.
    ''' </summary>
    Sub New(DBSearchText As String, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, ProducerID As Nullable(Of Integer), ProductCategoryID As Nullable(Of Integer), ProductID As Nullable(Of Integer), ProductSubCategoryID As Nullable(Of Integer), ProductTypeID As Nullable(Of Integer), SellingClientID As Nullable(Of Integer), IsVegan As Boolean, IsVegetarian As Boolean)
        Me.DBSearchText = DBSearchText
        Me.IsBiodynamic = IsBiodynamic
        Me.IsFineWine = IsFineWine
        Me.IsOrganic = IsOrganic
        Me.IsSparkling = IsSparkling
        Me.ProducerID = ProducerID
        Me.ProductCategoryID = ProductCategoryID
        Me.ProductID = ProductID
        Me.ProductSubCategoryID = ProductSubCategoryID
        Me.ProductTypeID = ProductTypeID
        Me.SellingClientID = SellingClientID
        Me.IsVegan = IsVegan
        Me.IsVegetarian = IsVegetarian
    End Sub


    ''' <summary>
    ''' Builds a filtered copy in which DBSearchText comes from this item and the other twelve
    ''' filters come from the arguments. Example: called with IsOrganic True, ProducerID 7, every
    ''' other flag False and every other ID Nothing, the copy keeps only rows where ISORGANIC is
    ''' True and PRODUCERID is 7.
    ''' </summary>
    Function ApplyLinq(IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, ProducerID As Nullable(Of Integer), ProductCategoryID As Nullable(Of Integer), ProductID As Nullable(Of Integer), ProductSubCategoryID As Nullable(Of Integer), ProductTypeID As Nullable(Of Integer), SellingClientID As Nullable(Of Integer), IsVegan As Boolean, IsVegetarian As Boolean) As CacheItem
        ' The parameters shadow the properties here, so Me is needed to read this item's values;
        ' DBSearchText has no parameter and resolves to the property.
        Dim item As New CacheItem(DBSearchText, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProducerID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.SellingClientID, Me.IsVegan, Me.IsVegetarian)

        ' Unqualified names now mean the arguments, which replace the values passed to the
        ' constructor just above.
        item.IsBiodynamic = IsBiodynamic
        item.IsFineWine = IsFineWine
        item.IsOrganic = IsOrganic
        item.IsSparkling = IsSparkling
        item.ProducerID = ProducerID
        item.ProductCategoryID = ProductCategoryID
        item.ProductID = ProductID
        item.ProductSubCategoryID = ProductSubCategoryID
        item.ProductTypeID = ProductTypeID
        item.SellingClientID = SellingClientID
        item.IsVegan = IsVegan
        item.IsVegetarian = IsVegetarian
        ' Base cache settings are copied so the filtered item keeps this item's cache ID, expiry
        ' and procedure details.
        item.CacheItemID = CacheItemID
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            ' Declared outside the Try so the result is still in scope for the row copy after it.
            Dim result As IEnumerable(Of DataRow)

            Try
                ' A False flag applies no filter, and True keeps only rows whose column is True,
                ' so rows where a flag is False cannot be requested alone. A Nothing ID skips its
                ' filter. A set ID drops rows whose column is null, because the nullable
                ' comparison yields Nothing and Where treats that as False. Field(Of Boolean)
                ' throws on a null flag column. ToList reads the rows inside this Try, so that
                ' error is wrapped.
                result = From row In MasterData
                         Where (item.IsBiodynamic = False OrElse (item.IsBiodynamic = True AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC)))
                         Where (item.IsFineWine = False OrElse (item.IsFineWine = True AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE)))
                         Where (item.IsOrganic = False OrElse (item.IsOrganic = True AndAlso row.Field(Of Boolean)(Fields.ISORGANIC)))
                         Where (item.IsSparkling = False OrElse (item.IsSparkling = True AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING)))
                         Where (If(item.ProducerID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.PRODUCERID) = item.ProducerID))
                         Where (If(item.ProductCategoryID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.PRODUCTCATEGORYID) = item.ProductCategoryID))
                         Where (If(item.ProductID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.PRODUCTID) = item.ProductID))
                         Where (If(item.ProductSubCategoryID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.PRODUCTSUBCATEGORYID) = item.ProductSubCategoryID))
                         Where (If(item.ProductTypeID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.PRODUCTTYPEID) = item.ProductTypeID))
                         Where (If(item.SellingClientID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.SELLINGCLIENTID) = item.SellingClientID))
                         Where (If(item.IsVegan = False, True, If(item.IsVegan = True AndAlso row.Field(Of Boolean)(Fields.ISVEGAN), True, False)))
                         Where (If(item.IsVegetarian = False, True, If(item.IsVegetarian = True AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN), True, False)))
                         Select row
                ' Holding a list also means Count and CopyToDataTable below walk the stored rows
                ' instead of running every Where again.
                result = result.ToList()

            Catch ex As Exception
                ' Any failure, such as a column named in Fields being absent from MasterData,
                ' surfaces as this exception with the original as InnerException.
                Throw New Exception("Linq filtering exception for BrokingClientPrice", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result falls back to Clone,
            ' which keeps the columns with no rows.
            If result IsNot Nothing AndAlso result.Count > 0 Then
                ' Builds a new table from the matching rows, so the filtered item does not share
                ' rows with this item's MasterData.
                item.MasterData = result.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If

        Else
            'Just copy the underlying Data Table
            item.MasterData = MasterData.Copy
        End If

        ' Every branch gives item its own table, so changes to its rows do not reach this item's
        ' MasterData.
        Return item
    End Function


End Class
End Namespace
