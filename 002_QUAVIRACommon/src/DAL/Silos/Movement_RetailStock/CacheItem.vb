' Holds the filter values for a retail stock movement query, turns them into SQL parameters for a
' database call, and can derive a narrower cached result from a table already loaded in memory.
' The class extends the framework CacheItem, which supplies MasterData, CacheItemID, the expiry
' values and the query naming fields that ApplyLinq carries over. A caller fills the filters
' through the constructor or the properties, and SQLParameters supplies the query arguments.
' ApplyLinq then takes a populated item plus a new set of filter values. It returns a separate
' CacheItem whose MasterData holds only the matching rows, and the source item's table is left as
' it was.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.SQL.CustomStrings


Namespace DAL.Silos.Movement_RetailStock

Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Goes only into the SQL parameters; ApplyLinq neither filters on it nor lets the caller
    ''' replace it, so a derived item keeps the source's text.
    ''' </summary>
    Public Property DBSearchText() As String
    ''' <summary>
    ''' Nullable IDs mean "no restriction" when Nothing, both here and in the ApplyLinq filter.
    ''' </summary>
    Public Property ColourID() As Integer?
    ''' <summary>
    ''' In ApplyLinq, each Boolean flag can only narrow the result: False means any row passes, True
    ''' means the row's column must also be true.
    ''' </summary>
    Public Property HasStock() As Boolean
    Public Property IsActive() As Boolean
    Public Property IsBiodynamic() As Boolean
    Public Property IsFineWine() As Boolean
    Public Property IsOrganic() As Boolean
    Public Property IsSparkling() As Boolean
    Public Property ProducerID() As Integer?
    Public Property ProductCategoryID() As Integer?
    Public Property ProductID() As Integer?
    Public Property ProductSubCategoryID() As Integer?
    Public Property ProductTagID() As Integer?
    Public Property ProductTypeID() As Integer?
    Public Property ProductVarietyID() As Integer?
    Public Property SearchRegionID() As Integer?
    Public Property SupplierID() As Integer?
    Public Property Vintage() As Integer?
    Public Property IsVegan() As Boolean
    Public Property IsVegetarian() As Boolean
    Public Property IsAgency() As Boolean
    Public Property IsVindies() As Boolean
    ''' <summary>
    ''' These combined flags are stored, sent and filtered exactly as given; nothing in this class
    ''' derives them from IsAgency and IsVindies.
    ''' </summary>
    Public Property IsAgencyOrVindies() As Boolean
    Public Property IsNotAgencyAndNotVindies() As Boolean
    ''' <summary>
    ''' The strength bounds are sent only as SQL parameters; the in-memory filter in ApplyLinq
    ''' ignores them and copies them from the source item.
    ''' </summary>
    Public Property MaxProductStrength() As Decimal?
    Public Property MinProductStrength() As Decimal?

    ''' <summary>
    ''' Each Get builds a fresh list of 26 Input parameters, one per property, named after that
    ''' property and in declaration order. Nullable values are handed to ParameterHelper as they
    ''' are, so that helper decides how Nothing reaches the database.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
            parameters.Add(ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, Me.ColourID))
            parameters.Add(ParameterHelper.CreateParameter("HasStock", SqlDbType.Bit, ParameterDirection.Input, Me.HasStock))
            parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
            parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))
            parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))
            parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))
            parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))
            parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, Me.ProducerID))
            parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductCategoryID))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
            parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductSubCategoryID))
            parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTagID))
            parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ProductVarietyID", SqlDbType.Int, ParameterDirection.Input, Me.ProductVarietyID))
            parameters.Add(ParameterHelper.CreateParameter("SearchRegionID", SqlDbType.Int, ParameterDirection.Input, Me.SearchRegionID))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
            parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Me.Vintage))
            parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
            parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
            parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsAgency))
            parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsAgencyOrVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotAgencyAndNotVindies))
            ' No precision or scale is set here for the two Decimal parameters.
            parameters.Add(ParameterHelper.CreateParameter("MaxProductStrength", SqlDbType.Decimal, ParameterDirection.Input, Me.MaxProductStrength))
            parameters.Add(ParameterHelper.CreateParameter("MinProductStrength", SqlDbType.Decimal, ParameterDirection.Input, Me.MinProductStrength))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Starts from a new copy of the SQLParameters list and adds nothing more. ApplyLinq only
    ''' checks its Count as the gate for in-memory filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(Me.SQLParameters)


            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves every Boolean False and every nullable Nothing, which under ApplyLinq's rules filters
    ''' out no rows.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' All 26 arguments are positional and follow the property declaration order. Swapping two
    ''' adjacent Integer? arguments still compiles and silently changes which filter is set.
    ''' </summary>
    Public Sub New(ByVal DBSearchText As String, ByVal ColourID As Integer?, ByVal HasStock As Boolean, ByVal IsActive As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTagID As Integer?, ByVal ProductTypeID As Integer?, ByVal ProductVarietyID As Integer?, ByVal SearchRegionID As Integer?, ByVal SupplierID As Integer?, ByVal Vintage As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsAgency As Boolean, ByVal IsVindies As Boolean, ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean, ByVal MaxProductStrength As Decimal?, ByVal MinProductStrength As Decimal?)
        Me.DBSearchText = DBSearchText
        Me.ColourID = ColourID
        Me.HasStock = HasStock
        Me.IsActive = IsActive
        Me.IsBiodynamic = IsBiodynamic
        Me.IsFineWine = IsFineWine
        Me.IsOrganic = IsOrganic
        Me.IsSparkling = IsSparkling
        Me.ProducerID = ProducerID
        Me.ProductCategoryID = ProductCategoryID
        Me.ProductID = ProductID
        Me.ProductSubCategoryID = ProductSubCategoryID
        Me.ProductTagID = ProductTagID
        Me.ProductTypeID = ProductTypeID
        Me.ProductVarietyID = ProductVarietyID
        Me.SearchRegionID = SearchRegionID
        Me.SupplierID = SupplierID
        Me.Vintage = Vintage
        Me.IsVegan = IsVegan
        Me.IsVegetarian = IsVegetarian
        Me.IsAgency = IsAgency
        Me.IsVindies = IsVindies
        Me.IsAgencyOrVindies = IsAgencyOrVindies
        Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        Me.MaxProductStrength = MaxProductStrength
        Me.MinProductStrength = MinProductStrength
    End Sub

    ''' <summary>
    ''' Takes 19 of the 26 filter values; the other seven (DBSearchText, ProductTagID,
    ''' ProductVarietyID, SearchRegionID, SupplierID and both strength bounds) are copied from this
    ''' item and take no part in the row filter.
    ''' </summary>
    Public Function ApplyLinq(ByVal ColourID As Integer?, ByVal HasStock As Boolean, ByVal IsActive As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal Vintage As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsAgency As Boolean, ByVal IsVindies As Boolean, ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean) As CacheItem

        ' Copying every value first means the seven values not passed in still get set. The
        ' assignments that follow then overwrite the 19 that are.
        Dim retVal As New CacheItem(Me.DBSearchText, Me.ColourID, Me.HasStock, Me.IsActive, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProducerID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTagID, Me.ProductTypeID, Me.ProductVarietyID, Me.SearchRegionID, Me.SupplierID, Me.Vintage, Me.IsVegan, Me.IsVegetarian, Me.IsAgency, Me.IsVindies, Me.IsAgencyOrVindies, Me.IsNotAgencyAndNotVindies, Me.MaxProductStrength, Me.MinProductStrength)
        ' The filter below reads retVal, not the arguments, so these assignments must come before
        ' the query is built.
        retVal.ColourID = ColourID
        retVal.HasStock = HasStock
        retVal.IsActive = IsActive
        retVal.IsBiodynamic = IsBiodynamic
        retVal.IsFineWine = IsFineWine
        retVal.IsOrganic = IsOrganic
        retVal.IsSparkling = IsSparkling
        retVal.ProducerID = ProducerID
        retVal.ProductCategoryID = ProductCategoryID
        retVal.ProductID = ProductID
        retVal.ProductSubCategoryID = ProductSubCategoryID
        retVal.ProductTypeID = ProductTypeID
        retVal.Vintage = Vintage
        retVal.IsVegan = IsVegan
        retVal.IsVegetarian = IsVegetarian
        retVal.IsAgency = IsAgency
        retVal.IsVindies = IsVindies
        retVal.IsAgencyOrVindies = IsAgencyOrVindies
        retVal.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies

        ' This is the items etc.
        retVal.CacheItemID = Me.CacheItemID
        ' The derived item keeps the source's ID and expiry values, so it expires together with
        ' the data it was cut from.
        retVal.CacheExpiryMins = Me.CacheExpiryMins
        retVal.ExpiryDateTime = Me.ExpiryDateTime

        ' The query naming and row limit flag are carried over, so the derived item still
        ' describes the same source query.
        retVal.ProcName = Me.ProcName
        retVal.RootName = Me.RootName
        retVal.RootDisplayName = Me.RootDisplayName
        retVal.IsMaxRows = Me.IsMaxRows

        ' Each access to LinqParameters rebuilds the list from SQLParameters, which always holds
        ' 26 entries, so this condition is met and the filter path runs.
        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
            ' Example: with ColourID = 3, IsOrganic = True and everything else Nothing or False, a
            ' row with COLOURID 3 and ISORGANIC true is kept. A row with ISORGANIC false is
            ' dropped, and so is a row whose COLOURID is null, because the nullable comparison
            ' yields Nothing, which Where treats as False. The ISVEGAN column is never read,
            ' because the False flag short-circuits its test. Reading a Boolean column that holds
            ' DBNull throws, and with this order that only happens when the flag is True.
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                ' MasterData here is this item's table, so rows are read from the source and
                ' retVal's table is built separately below.
                filteredRows = From row In MasterData _
                               Where _
                                   (retVal.ColourID Is Nothing OrElse (Not retVal.ColourID Is Nothing AndAlso retVal.ColourID = row.Field(Of Nullable(Of Integer))(Fields.COLOURID))) _
                                   AndAlso _
                                   (Not retVal.HasStock OrElse (retVal.HasStock = True AndAlso retVal.HasStock = row.Field(Of Boolean)(Fields.HASSTOCK))) _
                                   AndAlso _
                                   (Not retVal.IsActive OrElse (retVal.IsActive = True AndAlso retVal.IsActive = row.Field(Of Boolean)(Fields.ISACTIVE))) _
                                   AndAlso _
                                   (Not retVal.IsBiodynamic OrElse (retVal.IsBiodynamic = True AndAlso retVal.IsBiodynamic = row.Field(Of Boolean)(Fields.ISBIODYNAMIC))) _
                                   AndAlso _
                                   (Not retVal.IsFineWine OrElse (retVal.IsFineWine = True AndAlso retVal.IsFineWine = row.Field(Of Boolean)(Fields.ISFINEWINE))) _
                                   AndAlso _
                                   (Not retVal.IsOrganic OrElse (retVal.IsOrganic = True AndAlso retVal.IsOrganic = row.Field(Of Boolean)(Fields.ISORGANIC))) _
                                   AndAlso _
                                   (Not retVal.IsSparkling OrElse (retVal.IsSparkling = True AndAlso retVal.IsSparkling = row.Field(Of Boolean)(Fields.ISSPARKLING))) _
                                   AndAlso _
                                   (retVal.ProducerID Is Nothing OrElse (Not retVal.ProducerID Is Nothing AndAlso retVal.ProducerID = row.Field(Of Nullable(Of Integer))(Fields.PRODUCERID))) _
                                   AndAlso _
                                   (retVal.ProductCategoryID Is Nothing OrElse (Not retVal.ProductCategoryID Is Nothing AndAlso retVal.ProductCategoryID = row.Field(Of Nullable(Of Integer))(Fields.PRODUCTCATEGORYID))) _
                                   AndAlso _
                                   (retVal.ProductID Is Nothing OrElse (Not retVal.ProductID Is Nothing AndAlso retVal.ProductID = row.Field(Of Nullable(Of Integer))(Fields.PRODUCTID))) _
                                   AndAlso _
                                   (retVal.ProductSubCategoryID Is Nothing OrElse (Not retVal.ProductSubCategoryID Is Nothing AndAlso retVal.ProductSubCategoryID = row.Field(Of Nullable(Of Integer))(Fields.PRODUCTSUBCATEGORYID))) _
                                   AndAlso _
                                   (retVal.ProductTypeID Is Nothing OrElse (Not retVal.ProductTypeID Is Nothing AndAlso retVal.ProductTypeID = row.Field(Of Nullable(Of Integer))(Fields.PRODUCTTYPEID))) _
                                   AndAlso _
                                   (retVal.Vintage Is Nothing OrElse (Not retVal.Vintage Is Nothing AndAlso retVal.Vintage = row.Field(Of Nullable(Of Integer))(Fields.VINTAGE))) _
                                   AndAlso _
                                   (Not retVal.IsVegan OrElse (retVal.IsVegan = True AndAlso retVal.IsVegan = row.Field(Of Boolean)(Fields.ISVEGAN))) _
                                   AndAlso _
                                   (Not retVal.IsVegetarian OrElse (retVal.IsVegetarian = True AndAlso retVal.IsVegetarian = row.Field(Of Boolean)(Fields.ISVEGETARIAN))) _
                                   AndAlso _
                                   (Not retVal.IsAgency OrElse (retVal.IsAgency = True AndAlso retVal.IsAgency = row.Field(Of Boolean)(Fields.ISAGENCY))) _
                                   AndAlso _
                                   (Not retVal.IsVindies OrElse (retVal.IsVindies = True AndAlso retVal.IsVindies = row.Field(Of Boolean)(Fields.ISVINDIES))) _
                                   AndAlso _
                                   (Not retVal.IsAgencyOrVindies OrElse (retVal.IsAgencyOrVindies = True AndAlso retVal.IsAgencyOrVindies = row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES))) _
                                   AndAlso _
                                   (Not retVal.IsNotAgencyAndNotVindies OrElse (retVal.IsNotAgencyAndNotVindies = True AndAlso retVal.IsNotAgencyAndNotVindies = row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES))) _
                               Select row
                ' LINQ queries run lazily, so ToList forces the filter to run inside this Try.
                ' Otherwise any column or cast error would surface later, at Count or
                ' CopyToDataTable, outside the wrapper.
                filteredRows = filteredRows.ToList()
            Catch ex As Exception
                ' The original error is kept as the inner exception, so the failing column or cast
                ' can still be found.
                Throw New Exception("Linq filtering exception for Movement_RetailStock", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so an empty result must take the Clone
            ' branch.
            If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                ' CopyToDataTable builds a new table with new rows, so later changes to retVal's
                ' data do not touch the source table.
                retVal.MasterData = filteredRows.CopyToDataTable
            Else
                ' Clone copies the column layout without rows, so an empty result still has the
                ' same columns as the source.
                retVal.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy takes both the layout and every row, giving an unfiltered but independent
            ' table.
            retVal.MasterData = Me.MasterData.Copy
        End If

        ' The returned item is new each call; this item's filters and MasterData are never changed
        ' by ApplyLinq.
        Return retVal
    End Function
End Class

End Namespace
