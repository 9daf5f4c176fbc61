' Holds one set of bonded stock purchase summary filter criteria on top of the base cache item,
' and turns them into SQL parameters or applies them to already loaded rows. SQLParameters and
' LinqParameters both expose the full list of 24 criteria as input parameters. ApplyLinq takes a
' master item whose MasterData is already filled, copies its criteria and cache metadata into a
' new item, and overrides 21 criteria with its arguments. It then filters the master rows in
' memory, so a narrower search can come from the cached table without another database trip. The
' master item's table is only read, never changed.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Fields
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockPurchaseSummary
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Sent only through SQLParameters; ApplyLinq carries it over unchanged and never tests rows
    ''' against it.
    ''' </summary>
    Public Property DBSearchText As String
    ''' <summary>
    ''' For every nullable ID filter here, Nothing means no restriction; a value means a row's
    ''' matching column must equal it.
    ''' </summary>
    Public Property ColourID As Integer?
    ''' <summary>
    ''' Like DBSearchText, this is not an ApplyLinq argument and is not checked against rows in
    ''' memory.
    ''' </summary>
    Public Property FilterRegionID As Integer?
    ''' <summary>
    ''' Carried over by ApplyLinq unchanged and never used in the in-memory row filter.
    ''' </summary>
    Public Property FilterVarietyID As Integer?
    ''' <summary>
    ''' For every Boolean flag here, False means no restriction, not "must be false"; True keeps
    ''' only rows whose matching column is True.
    ''' </summary>
    Public Property IsBiodynamic As Boolean
    Public Property IsFineWine As Boolean
    Public Property IsOrganic As Boolean
    Public Property IsSparkling As Boolean
    Public Property LocationID As Integer?
    Public Property ProducerID As Integer?
    Public Property ProductCategoryID As Integer?
    Public Property ProductID As Integer?
    Public Property ProductSubCategoryID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property PurchaseOrderNo As Integer?
    Public Property SupplierID As Integer?
    Public Property Vintage As Integer?
    Public Property IsVegan As Boolean
    Public Property IsVegetarian As Boolean
    Public Property IsAgency As Boolean
    Public Property IsVindies As Boolean
    ''' <summary>
    ''' Matched against its own ISAGENCYORVINDIES column, not worked out from IsAgency and
    ''' IsVindies, so it can be set alongside or apart from them.
    ''' </summary>
    Public Property IsAgencyOrVindies As Boolean
    ''' <summary>
    ''' Also an independent flag with its own column; setting it together with IsAgency keeps only
    ''' rows where both columns are True.
    ''' </summary>
    Public Property IsNotAgencyAndNotVindies As Boolean

    ''' <summary>
    ''' When True, only rows whose ISNONZEROSTOCK column is True survive ApplyLinq.
    ''' </summary>
    Public Property IsNonZeroStock As Boolean


    ''' <summary>
    ''' Builds a new list with new parameter objects on every read, one input parameter per
    ''' criterion, each named after its property.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            ' Nullable IDs are passed as they stand, so an unset filter reaches ParameterHelper as
            ' Nothing.
            parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
            parameters.Add(ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, Me.ColourID))
            parameters.Add(ParameterHelper.CreateParameter("FilterRegionID", SqlDbType.Int, ParameterDirection.Input, Me.FilterRegionID))
            parameters.Add(ParameterHelper.CreateParameter("FilterVarietyID", SqlDbType.Int, ParameterDirection.Input, Me.FilterVarietyID))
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
            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderNo))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
            parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Me.Vintage))
            parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
            parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
            parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsAgency))
            parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsAgencyOrVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotAgencyAndNotVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsNonZeroStock", SqlDbType.Bit, ParameterDirection.Input, Me.IsNonZeroStock))


            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh list holding the same 24 entries as SQLParameters, so its Count is 24
    ''' whatever values the properties hold.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves every ID as Nothing and every flag False, which is the "no filter" state for each
    ''' criterion.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Arguments are positional and mostly of the same type, so swapping two Integer? or two
    ''' Boolean arguments compiles silently; ApplyLinq passes them in exactly this order.
    ''' </summary>
    Public Sub New(ByVal DBSearchText As String,
                   ByVal ColourID As Integer?,
                   ByVal FilterRegionID As Integer?,
                   ByVal FilterVarietyID As Integer?,
                   ByVal IsBiodynamic As Boolean,
                   ByVal IsFineWine As Boolean,
                   ByVal IsOrganic As Boolean,
                   ByVal IsSparkling As Boolean,
                   ByVal LocationID As Integer?,
                   ByVal ProducerID As Integer?,
                   ByVal ProductCategoryID As Integer?,
                   ByVal ProductID As Integer?,
                   ByVal ProductSubCategoryID As Integer?,
                   ByVal ProductTypeID As Integer?,
                   ByVal PurchaseOrderNo As Integer?,
                   ByVal SupplierID As Integer?,
                   ByVal Vintage As Integer?,
                   ByVal IsVegan As Boolean,
                   ByVal IsVegetarian As Boolean,
                   ByVal IsAgency As Boolean,
                   ByVal IsVindies As Boolean,
                   ByVal IsAgencyOrVindies As Boolean,
                   ByVal IsNotAgencyAndNotVindies As Boolean,
                   ByVal IsNonZeroStock As Boolean)
        Me.DBSearchText = DBSearchText
        Me.ColourID = ColourID
        Me.FilterRegionID = FilterRegionID
        Me.FilterVarietyID = FilterVarietyID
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
        Me.PurchaseOrderNo = PurchaseOrderNo
        Me.SupplierID = SupplierID
        Me.Vintage = Vintage
        Me.IsVegan = IsVegan
        Me.IsVegetarian = IsVegetarian
        Me.IsAgency = IsAgency
        Me.IsVindies = IsVindies
        Me.IsAgencyOrVindies = IsAgencyOrVindies
        Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        Me.IsNonZeroStock = IsNonZeroStock

    End Sub

    ''' <summary>
    ''' Returns a new item whose MasterData keeps only the rows of Me.MasterData that meet every
    ''' given criterion. For example, ProducerID 12 and IsOrganic True, with all else Nothing or
    ''' False, keeps rows where PRODUCERID is 12 and ISORGANIC is True.
    ''' </summary>
    Public Function ApplyLinq( _
                                         ByVal ColourID As Integer?,
                                         ByVal IsBiodynamic As Boolean,
                                         ByVal IsFineWine As Boolean,
                                         ByVal IsOrganic As Boolean,
                                         ByVal IsSparkling As Boolean,
                                         ByVal LocationID As Integer?,
                                         ByVal ProducerID As Integer?,
                                         ByVal ProductCategoryID As Integer?,
                                         ByVal ProductID As Integer?,
                                         ByVal ProductSubCategoryID As Integer?,
                                         ByVal ProductTypeID As Integer?,
                                         ByVal PurchaseOrderNo As Integer?,
                                         ByVal SupplierID As Integer?,
                                         ByVal Vintage As Integer?,
                                         ByVal IsVegan As Boolean,
                                         ByVal IsVegetarian As Boolean,
                                         ByVal IsAgency As Boolean,
                                         ByVal IsVindies As Boolean,
                                         ByVal IsAgencyOrVindies As Boolean,
                                         ByVal IsNotAgencyAndNotVindies As Boolean,
                                         ByVal IsNonZeroStock As Boolean) As CacheItem

        ' Starting from a copy of all of Me's criteria keeps DBSearchText, FilterRegionID and
        ' FilterVarietyID, the three criteria ApplyLinq takes no arguments for.
        Dim res As New CacheItem(
                    Me.DBSearchText,
                    Me.ColourID,
                    Me.FilterRegionID,
                    Me.FilterVarietyID,
                    Me.IsBiodynamic,
                    Me.IsFineWine,
                    Me.IsOrganic,
                    Me.IsSparkling,
                    Me.LocationID,
                    Me.ProducerID,
                    Me.ProductCategoryID,
                    Me.ProductID,
                    Me.ProductSubCategoryID,
                    Me.ProductTypeID,
                    Me.PurchaseOrderNo,
                    Me.SupplierID,
                    Me.Vintage,
                    Me.IsVegan,
                    Me.IsVegetarian,
                    Me.IsAgency,
                    Me.IsVindies,
                    Me.IsAgencyOrVindies,
                    Me.IsNotAgencyAndNotVindies,
                    Me.IsNonZeroStock)

        'update columns

        res.ColourID = ColourID
        ' Every criterion but those three is replaced by the argument, even when the argument is
        ' Nothing or False, so a filter set on Me is dropped unless it is passed again.
        res.IsBiodynamic = IsBiodynamic
        res.IsFineWine = IsFineWine
        res.IsOrganic = IsOrganic
        res.IsSparkling = IsSparkling
        res.LocationID = LocationID
        res.ProducerID = ProducerID
        res.ProductCategoryID = ProductCategoryID
        res.ProductID = ProductID
        res.ProductSubCategoryID = ProductSubCategoryID
        res.ProductTypeID = ProductTypeID
        res.PurchaseOrderNo = PurchaseOrderNo
        res.SupplierID = SupplierID
        res.Vintage = Vintage
        res.IsVegan = IsVegan
        res.IsVegetarian = IsVegetarian
        res.IsAgency = IsAgency
        res.IsVindies = IsVindies
        res.IsAgencyOrVindies = IsAgencyOrVindies
        res.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        res.IsNonZeroStock = IsNonZeroStock



        'do the filtering

        res.CacheItemID = Me.CacheItemID
        ' Copying the base metadata lets the filtered item report the same cache ID, expiry,
        ' procedure and root names as the master it came from.
        res.CacheExpiryMins = Me.CacheExpiryMins
        res.ExpiryDateTime = Me.ExpiryDateTime
        res.ProcName = Me.ProcName
        res.RootName = Me.RootName
        res.RootDisplayName = Me.RootDisplayName
        res.IsMaxRows = Me.IsMaxRows

        ' Decides whether to filter rows in memory or copy the whole master table.
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            ' Declared outside the Try so the result is still in scope after it.
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                ' Each clause either passes when its criterion is unset or compares the row's
                ' column. For an ID such as ColourID 3, a row with 3 is kept, a row with 5 is
                ' dropped, and a row with DBNull is dropped because the nullable comparison yields
                ' Nothing, which the Where treats as False. Field(Of Boolean) throws on a DBNull
                ' flag column or a missing column, and that error goes to the Catch below.
                filteredRows =
                    From row In Me.MasterData
                    Where (Not res.ColourID.HasValue OrElse (res.ColourID.HasValue AndAlso row.Field(Of Integer?)(Fields.COLOURID) = res.ColourID)) AndAlso
                        (Not res.IsBiodynamic OrElse (res.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC))) AndAlso
                        (Not res.IsFineWine OrElse (res.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE))) AndAlso
                        (Not res.IsOrganic OrElse (res.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC))) AndAlso
                        (Not res.IsSparkling OrElse (res.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING))) AndAlso
                        (Not res.LocationID.HasValue OrElse (res.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = res.LocationID)) AndAlso
                        (Not res.ProducerID.HasValue OrElse (res.ProducerID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCERID) = res.ProducerID)) AndAlso
                        (Not res.ProductCategoryID.HasValue OrElse (res.ProductCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = res.ProductCategoryID)) AndAlso
                        (Not res.ProductID.HasValue OrElse (res.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = res.ProductID)) AndAlso
                        (Not res.ProductSubCategoryID.HasValue OrElse (res.ProductSubCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = res.ProductSubCategoryID)) AndAlso
                        (Not res.ProductTypeID.HasValue OrElse (res.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = res.ProductTypeID)) AndAlso
                        (Not res.PurchaseOrderNo.HasValue OrElse (res.PurchaseOrderNo.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = res.PurchaseOrderNo)) AndAlso
                        (Not res.SupplierID.HasValue OrElse (res.SupplierID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = res.SupplierID)) AndAlso
                        (Not res.Vintage.HasValue OrElse (res.Vintage.HasValue AndAlso row.Field(Of Integer?)(Fields.VINTAGE) = res.Vintage)) AndAlso
                        (Not res.IsVegan OrElse (res.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN))) AndAlso
                        (Not res.IsVegetarian OrElse (res.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN))) AndAlso
                        (Not res.IsAgency OrElse (res.IsAgency AndAlso row.Field(Of Boolean)(Fields.ISAGENCY))) AndAlso
                        (Not res.IsVindies OrElse (res.IsVindies AndAlso row.Field(Of Boolean)(Fields.ISVINDIES))) AndAlso
                        (Not res.IsAgencyOrVindies OrElse (res.IsAgencyOrVindies AndAlso row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES))) AndAlso
                        (Not res.IsNotAgencyAndNotVindies OrElse (res.IsNotAgencyAndNotVindies AndAlso row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES))) AndAlso
                        (Not res.IsNonZeroStock OrElse (res.IsNonZeroStock AndAlso row.Field(Of Boolean)(Fields.ISNONZEROSTOCK)))
                    Select row
                ' ToList runs the deferred query inside the Try; without it any cast or column
                ' error would surface later at Count or CopyToDataTable, outside the wrapping
                ' catch.
                filteredRows = filteredRows.ToList()
            Catch ex As Exception

                ' Keeps the original error as InnerException and names this silo in the message.
                Throw New Exception("Linq filtering exception for BondedStockPurchaseSummary", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so zero matches must take the Clone
            ' path.
            If filteredRows Is Nothing OrElse filteredRows.Count = 0 Then
                'create a table of the right shape and 0 rows
                res.MasterData = Me.MasterData.Clone()
            Else
                ' Builds a new table with the master's columns holding only the matching rows.
                res.MasterData = filteredRows.CopyToDataTable()
            End If
        Else
            'no filters
            res.MasterData = Me.MasterData.Copy()
        End If

        ' The returned item holds its own table, so later changes to its rows do not reach the
        ' cached master data.
        Return res

    End Function

End Class
End Namespace
