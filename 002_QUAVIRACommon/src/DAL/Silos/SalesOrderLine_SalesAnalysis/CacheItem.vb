' Holds one set of sales-analysis filter criteria together with the cached result rows inherited
' from the framework cache item. SQLParameters turns every criterion into a named input parameter
' for a database query. ApplyLinq derives a new item from an existing one by replacing a subset of
' the criteria and filtering the already loaded MasterData in memory, without going back to the
' database. The full constructor fixes a positional order of forty arguments, and ApplyLinq
' depends on that order when it copies the current item. The derived item never shares a DataTable
' with its source, because each branch of ApplyLinq gives it a new table from Clone, Copy or
' CopyToDataTable.
Namespace DAL.Silos.SalesOrderLine_SalesAnalysis

  Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' The date range is sent as SqlDbType.Date parameters. ApplyLinq carries these values over
    ''' unchanged and never tests them against rows, so the date range cannot be narrowed through
    ''' ApplyLinq.
    ''' </summary>
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    ''' <summary>
    ''' Sent as a VarChar parameter only. ApplyLinq copies it to the derived item but does not use
    ''' it to filter rows.
    ''' </summary>
    Public Property DBSearchText As String

    ''' <summary>
    ''' For each nullable ID filter, Nothing means no restriction on that column. ProductTagID,
    ''' RegionID, SupplierID and VarietyID are not parameters of ApplyLinq, so a derived item keeps
    ''' the source values for them and they are not applied in memory.
    ''' </summary>
    Public Property AccountManagerUID As Integer?
    Public Property ClientID As Integer?
    Public Property ClientPriceGroupID As Integer?
    Public Property ClientTypeID As Integer?
    Public Property ColourID As Integer?
    ''' <summary>
    ''' Flag filters work in one direction only. True requires the matching row column to be True in
    ''' ApplyLinq, while False places no restriction at all. For example, IsSparkling = False keeps
    ''' sparkling and non-sparkling rows alike; it does not select rows where the column is False.
    ''' </summary>
    Public Property IsBiodynamic As Boolean
    Public Property IsCredit As Boolean
    Public Property IsFineWine As Boolean
    Public Property IsOrganic As Boolean
    Public Property IsSparkling As Boolean
    Public Property PaymentMethodID As Integer?
    Public Property ProducerID As Integer?
    Public Property ProductCategoryID As Integer?
    Public Property ProductID As Integer?
    Public Property ProductSubCategoryID As Integer?
    Public Property ProductTagID As Integer?
    Public Property ProductTypeID As Integer?
    Public Property RegionID As Integer?
    Public Property SaleByUID As Integer?
    Public Property StockTypeID As Integer?
    Public Property SupplierID As Integer?
    Public Property VarietyID As Integer?

    ''' <summary>
    ''' These two filters are sent to the database only. ApplyLinq neither takes them as arguments
    ''' nor tests them, so the derived item inherits the source values.
    ''' </summary>
    Public Property FilterOrderStatusID As Integer?
    Public Property FilterSaleLocationID As Integer?

    Public Property IsAgency As Boolean
    Public Property IsVegan As Boolean
    Public Property IsVegetarian As Boolean
    Public Property IsVindies As Boolean

    ''' <summary>
    ''' The combined and negated conditions are separate columns in the row data and are not worked
    ''' out here from IsAgency, IsVindies or IsDelivery. If ApplyLinq receives True for both
    ''' IsDelivery and IsNotDelivery, it keeps only rows where both of those columns are True.
    ''' </summary>
    Public Property IsAgencyOrVindies As Boolean
    Public Property IsNotAgencyAndNotVindies As Boolean
    Public Property IsDelivery As Boolean
    Public Property IsNotDelivery As Boolean
    Public Property DeliveryMethodID As Integer?

    ''' <summary>
    ''' The strength bounds go only to the database as SqlDbType.Decimal parameters. ApplyLinq does
    ''' not filter on them; a derived item inherits them unchanged.
    ''' </summary>
    Public Property MaxProductStrength As Decimal?
    Public Property MinProductStrength As Decimal?

    Public Property DispatchLocationID As Integer?
    Public Property IsTilburyDispatch As Boolean

    ''' <summary>
    ''' A new list is built on every read, with one input parameter per criterion (forty in all), in
    ''' the same order the properties are declared and named after them. Null values are passed
    ''' straight to CreateParameter, and that helper decides how they reach the database.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, Me.AccountManagerUID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, Me.ClientPriceGroupID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ClientTypeID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, Me.ColourID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsCredit", SqlDbType.Bit, ParameterDirection.Input, Me.IsCredit))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PaymentMethodID", SqlDbType.Int, ParameterDirection.Input, Me.PaymentMethodID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, Me.ProducerID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductCategoryID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductSubCategoryID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTagID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, Me.RegionID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SaleByUID", SqlDbType.Int, ParameterDirection.Input, Me.SaleByUID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, Me.StockTypeID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VarietyID", SqlDbType.Int, ParameterDirection.Input, Me.VarietyID))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("FilterOrderStatusID", SqlDbType.Int, ParameterDirection.Input, Me.FilterOrderStatusID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("FilterSaleLocationID", SqlDbType.Int, ParameterDirection.Input, Me.FilterSaleLocationID))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsAgency))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsVindies))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsAgencyOrVindies))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotAgencyAndNotVindies))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsDelivery", SqlDbType.Bit, ParameterDirection.Input, Me.IsDelivery))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotDelivery", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotDelivery))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, Me.DeliveryMethodID))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MaxProductStrength", SqlDbType.Decimal, ParameterDirection.Input, Me.MaxProductStrength))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MinProductStrength", SqlDbType.Decimal, ParameterDirection.Input, Me.MinProductStrength))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, Me.DispatchLocationID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsTilburyDispatch", SqlDbType.Bit, ParameterDirection.Input, Me.IsTilburyDispatch))

        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the parameters from one fresh read of SQLParameters. Because
    ''' every read creates new SqlParameter objects, two reads never share instances, so the list
    ''' can be attached to a command without clashing with another list. ApplyLinq reads it only to
    ''' check that it is non-empty before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)

        parameters.AddRange(SQLParameters)

        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Leaves every criterion at its default value: nullable IDs and dates are Nothing, flags are
    ''' False and the search text is Nothing. As a result, no filter is active.
    ''' </summary>
    Public Sub New()

      MyBase.New()
    End Sub

    ''' <summary>
    ''' The argument order matches both the property order and the order used in SQLParameters.
    ''' ApplyLinq passes values by position, so adding or reordering an argument here needs the same
    ''' change in ApplyLinq. Otherwise values of the same type land silently in the wrong
    ''' properties, and the compiler gives no error.
    ''' </summary>
    Public Sub New(
    ByVal DateFrom As Date?,
    ByVal DateTo As Date?,
    ByVal DBSearchText As String,
    ByVal AccountManagerUID As Integer?,
    ByVal ClientID As Integer?,
    ByVal ClientPriceGroupID As Integer?,
    ByVal ClientTypeID As Integer?,
    ByVal ColourID As Integer?,
    ByVal IsBiodynamic As Boolean,
    ByVal IsCredit As Boolean,
    ByVal IsFineWine As Boolean,
    ByVal IsOrganic As Boolean,
    ByVal IsSparkling As Boolean,
    ByVal PaymentMethodID As Integer?,
    ByVal ProducerID As Integer?,
    ByVal ProductCategoryID As Integer?,
    ByVal ProductID As Integer?,
    ByVal ProductSubCategoryID As Integer?,
    ByVal ProductTagID As Integer?,
    ByVal ProductTypeID As Integer?,
    ByVal RegionID As Integer?,
    ByVal SaleByUID As Integer?,
    ByVal StockTypeID As Integer?,
    ByVal SupplierID As Integer?,
    ByVal VarietyID As Integer?,
    ByVal FilterOrderStatusID As Integer?,
    ByVal FilterSaleLocationID As Integer?,
    ByVal IsAgency As Boolean,
    ByVal IsVegan As Boolean,
    ByVal IsVegetarian As Boolean,
    ByVal IsVindies As Boolean,
    ByVal IsAgencyOrVindies As Boolean,
    ByVal IsNotAgencyAndNotVindies As Boolean,
    ByVal IsDelivery As Boolean,
    ByVal IsNotDelivery As Boolean,
    ByVal DeliveryMethodID As Integer?,
    ByVal MaxProductStrength As Decimal?,
    ByVal MinProductStrength As Decimal?,
    ByVal DispatchLocationID As Integer?,
    ByVal IsTilburyDispatch As Boolean
    )

      ' Runs the parameterless constructor, and through it the base framework constructor, before
      ' any criterion is assigned.
      Me.New()

      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
      Me.DBSearchText = DBSearchText
      Me.AccountManagerUID = AccountManagerUID
      Me.ClientID = ClientID
      Me.ClientPriceGroupID = ClientPriceGroupID
      Me.ClientTypeID = ClientTypeID
      Me.ColourID = ColourID
      Me.IsBiodynamic = IsBiodynamic
      Me.IsCredit = IsCredit
      Me.IsFineWine = IsFineWine
      Me.IsOrganic = IsOrganic
      Me.IsSparkling = IsSparkling
      Me.PaymentMethodID = PaymentMethodID
      Me.ProducerID = ProducerID
      Me.ProductCategoryID = ProductCategoryID
      Me.ProductID = ProductID
      Me.ProductSubCategoryID = ProductSubCategoryID
      Me.ProductTagID = ProductTagID
      Me.ProductTypeID = ProductTypeID
      Me.RegionID = RegionID
      Me.SaleByUID = SaleByUID
      Me.StockTypeID = StockTypeID
      Me.SupplierID = SupplierID
      Me.VarietyID = VarietyID

      Me.FilterOrderStatusID = FilterOrderStatusID
      Me.FilterSaleLocationID = FilterSaleLocationID

      Me.IsAgency = IsAgency
      Me.IsVegan = IsVegan
      Me.IsVegetarian = IsVegetarian
      Me.IsVindies = IsVindies
      Me.IsAgencyOrVindies = IsAgencyOrVindies
      Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
      Me.IsDelivery = IsDelivery
      Me.IsNotDelivery = IsNotDelivery
      Me.DeliveryMethodID = DeliveryMethodID

      Me.MaxProductStrength = MaxProductStrength
      Me.MinProductStrength = MinProductStrength
      Me.DispatchLocationID = DispatchLocationID
      Me.IsTilburyDispatch = IsTilburyDispatch

    End Sub

    ''' <summary>
    ''' Returns a new item whose criteria copy this item's, with the supplied subset replaced. Its
    ''' MasterData holds only those rows of this item's MasterData that pass the replaced criteria.
    ''' Criteria missing from the argument list keep this item's values and are not tested. This
    ''' item's MasterData is only read, never changed, and it is expected to be loaded before the
    ''' call.
    ''' </summary>
    Public Function ApplyLinq(
    ByVal AccountManagerUID As Integer?,
    ByVal ClientID As Integer?,
    ByVal ClientPriceGroupID As Integer?,
    ByVal ClientTypeID As Integer?,
    ByVal ColourID As Integer?,
    ByVal IsBiodynamic As Boolean,
    ByVal IsCredit As Boolean,
    ByVal IsFineWine As Boolean,
    ByVal IsOrganic As Boolean,
    ByVal IsSparkling As Boolean,
    ByVal PaymentMethodID As Integer?,
    ByVal ProducerID As Integer?,
    ByVal ProductCategoryID As Integer?,
    ByVal ProductID As Integer?,
    ByVal ProductSubCategoryID As Integer?,
    ByVal ProductTypeID As Integer?,
    ByVal SaleByUID As Integer?,
    ByVal StockTypeID As Integer?,
    ByVal IsAgency As Boolean,
    ByVal IsVegan As Boolean,
    ByVal IsVegetarian As Boolean,
    ByVal IsVindies As Boolean,
    ByVal IsAgencyOrVindies As Boolean,
    ByVal IsNotAgencyAndNotVindies As Boolean,
    ByVal IsDelivery As Boolean,
    ByVal IsNotDelivery As Boolean,
    ByVal DeliveryMethodID As Integer?,
    ByVal DispatchLocationID As Integer?,
    ByVal IsTilburyDispatch As Boolean
  ) As CacheItem

      ' Copies every criterion by position into the new item, so the assignments below can then
      ' overwrite only the subset that ApplyLinq controls.
      Dim ci As New CacheItem(
          Me.DateFrom,
          Me.DateTo,
          Me.DBSearchText,
          Me.AccountManagerUID,
          Me.ClientID,
          Me.ClientPriceGroupID,
          Me.ClientTypeID,
          Me.ColourID,
          Me.IsBiodynamic,
          Me.IsCredit,
          Me.IsFineWine,
          Me.IsOrganic,
          Me.IsSparkling,
          Me.PaymentMethodID,
          Me.ProducerID,
          Me.ProductCategoryID,
          Me.ProductID,
          Me.ProductSubCategoryID,
          Me.ProductTagID,
          Me.ProductTypeID,
          Me.RegionID,
          Me.SaleByUID,
          Me.StockTypeID,
          Me.SupplierID,
          Me.VarietyID,
          Me.FilterOrderStatusID,
          Me.FilterSaleLocationID,
          Me.IsAgency,
          Me.IsVegan,
          Me.IsVegetarian,
          Me.IsVindies,
          Me.IsAgencyOrVindies,
          Me.IsNotAgencyAndNotVindies,
          Me.IsDelivery,
          Me.IsNotDelivery,
          Me.DeliveryMethodID,
          Me.MaxProductStrength,
          Me.MinProductStrength,
          Me.DispatchLocationID,
          Me.IsTilburyDispatch)

      ' Each supplied value replaces the copied one, including Nothing and False, so passing
      ' Nothing clears a filter instead of keeping this item's value. For example, if the source
      ' has ClientID 12 and the argument is Nothing, the derived item has no client filter and its
      ' rows are not restricted by client.
      ci.AccountManagerUID = AccountManagerUID
      ci.ClientID = ClientID
      ci.ClientPriceGroupID = ClientPriceGroupID
      ci.ClientTypeID = ClientTypeID
      ci.ColourID = ColourID
      ci.IsBiodynamic = IsBiodynamic
      ci.IsCredit = IsCredit
      ci.IsFineWine = IsFineWine
      ci.IsOrganic = IsOrganic
      ci.IsSparkling = IsSparkling
      ci.PaymentMethodID = PaymentMethodID
      ci.ProducerID = ProducerID
      ci.ProductCategoryID = ProductCategoryID
      ci.ProductID = ProductID
      ci.ProductSubCategoryID = ProductSubCategoryID
      ci.ProductTypeID = ProductTypeID
      ci.SaleByUID = SaleByUID
      ci.StockTypeID = StockTypeID
      ci.IsAgency = IsAgency
      ci.IsVegan = IsVegan
      ci.IsVegetarian = IsVegetarian
      ci.IsVindies = IsVindies
      ci.IsAgencyOrVindies = IsAgencyOrVindies
      ci.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
      ci.IsDelivery = IsDelivery
      ci.IsNotDelivery = IsNotDelivery
      ci.DeliveryMethodID = DeliveryMethodID
      ci.DispatchLocationID = DispatchLocationID
      ci.IsTilburyDispatch = IsTilburyDispatch

      ' The constructor copies criteria only, so the framework cache metadata has to be carried
      ' over by hand here. Without these lines the derived item would hold default values for its
      ' ID, expiry, procedure name, root names and IsMaxRows.
      ci.CacheItemID = Me.CacheItemID
      ci.CacheExpiryMins = Me.CacheExpiryMins
      ci.ExpiryDateTime = Me.ExpiryDateTime
      ci.ProcName = Me.ProcName
      ci.RootName = Me.RootName
      ci.RootDisplayName = Me.RootDisplayName
      ci.IsMaxRows = Me.IsMaxRows

      ' LinqParameters is rebuilt on each of the two reads in this condition. Filtering runs only
      ' when it has entries; otherwise the whole table is copied below.
      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim results As IEnumerable(Of DataRow)
        Try
          ' The predicates read the replaced criteria from ci, not from Me. Each clause passes
          ' when its filter is inactive. An active ID filter keeps a row only when the column
          ' equals the filter value; for example, ClientID 5 rejects a row with client 7. Flag
          ' columns are read as non-nullable Boolean, and only when that flag filter is on,
          ' because If evaluates just the chosen branch. A DBNull in such a column therefore makes
          ' Field throw during the query.
          results =
          From row In Me.MasterData
          Where _
            (ci.AccountManagerUID Is Nothing OrElse (ci.AccountManagerUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = ci.AccountManagerUID)) AndAlso
            (ci.ClientID Is Nothing OrElse (ci.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = ci.ClientID)) AndAlso
            (ci.ClientPriceGroupID Is Nothing OrElse (ci.ClientPriceGroupID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTPRICEGROUPID) = ci.ClientPriceGroupID)) AndAlso
            (ci.ClientTypeID Is Nothing OrElse (ci.ClientTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTTYPEID) = ci.ClientTypeID)) AndAlso
            (ci.ColourID Is Nothing OrElse (ci.ColourID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.COLOURID) = ci.ColourID)) AndAlso
            (If(ci.IsBiodynamic = True, row.Field(Of Boolean)(Fields.ISBIODYNAMIC) = True, True)) AndAlso
            (If(ci.IsCredit = True, row.Field(Of Boolean)(Fields.ISCREDIT) = True, True)) AndAlso
            (If(ci.IsFineWine = True, row.Field(Of Boolean)(Fields.ISFINEWINE) = True, True)) AndAlso
            (If(ci.IsOrganic = True, row.Field(Of Boolean)(Fields.ISORGANIC) = True, True)) AndAlso
            (If(ci.IsSparkling = True, row.Field(Of Boolean)(Fields.ISSPARKLING) = True, True)) AndAlso
            (ci.PaymentMethodID Is Nothing OrElse (ci.PaymentMethodID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PAYMENTMETHODID) = ci.PaymentMethodID)) AndAlso
            (ci.ProducerID Is Nothing OrElse (ci.ProducerID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCERID) = ci.ProducerID)) AndAlso
            (ci.ProductCategoryID Is Nothing OrElse (ci.ProductCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = ci.ProductCategoryID)) AndAlso
            (ci.ProductID Is Nothing OrElse (ci.ProductID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = ci.ProductID)) AndAlso
            (ci.ProductSubCategoryID Is Nothing OrElse (ci.ProductSubCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = ci.ProductSubCategoryID)) AndAlso
            (ci.ProductTypeID Is Nothing OrElse (ci.ProductTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = ci.ProductTypeID)) AndAlso
            (ci.SaleByUID Is Nothing OrElse (ci.SaleByUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SALEBYUID) = ci.SaleByUID)) AndAlso
            (ci.StockTypeID Is Nothing OrElse (ci.StockTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTYPEID) = ci.StockTypeID)) AndAlso
            (If(ci.IsAgency = True, row.Field(Of Boolean)(Fields.ISAGENCY) = True, True)) AndAlso
            (If(ci.IsVegan = True, row.Field(Of Boolean)(Fields.ISVEGAN) = True, True)) AndAlso
            (If(ci.IsVegetarian = True, row.Field(Of Boolean)(Fields.ISVEGETARIAN) = True, True)) AndAlso
            (If(ci.IsVindies = True, row.Field(Of Boolean)(Fields.ISVINDIES) = True, True)) AndAlso
            (If(ci.IsAgencyOrVindies = True, row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES) = True, True)) AndAlso
            (If(ci.IsNotAgencyAndNotVindies = True, row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES) = True, True)) AndAlso
            (If(ci.IsDelivery = True, row.Field(Of Boolean)(Fields.ISDELIVERY) = True, True)) AndAlso
            (If(ci.IsNotDelivery = True, row.Field(Of Boolean)(Fields.ISNOTDELIVERY) = True, True)) AndAlso
            (ci.DeliveryMethodID Is Nothing OrElse (ci.DeliveryMethodID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DELIVERYMETHODID) = ci.DeliveryMethodID)) AndAlso
            (ci.DispatchLocationID Is Nothing OrElse (ci.DispatchLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DISPATCHLOCATIONID) = ci.DispatchLocationID)) AndAlso
            (If(ci.IsTilburyDispatch = True, row.Field(Of Boolean)(Fields.ISTILBURYDISPATCH) = True, True))
          Select row
          ' The query is deferred, so ToList runs it here, inside the Try. Column and cast errors
          ' therefore appear now and are wrapped below, rather than appearing later during Count
          ' or CopyToDataTable.
          results = results.ToList()

        Catch ex As Exception
          ' Wraps any failure in a message naming this silo and keeps the original exception as
          ' InnerException.
          Throw New Exception("Linq filtering exception for SalesOrderLine_SalesAnalysis", ex)
        End Try

        ' CopyToDataTable throws when the sequence is empty. An empty match therefore uses Clone
        ' instead, which gives the same columns and no rows.
        If results Is Nothing OrElse results.Count < 1 Then
          ci.MasterData = Me.MasterData.Clone
        Else
          ci.MasterData = results.CopyToDataTable
        End If

      Else
        ' Copy duplicates both the structure and all rows, so the derived item owns a separate
        ' table even though nothing was filtered.
        ci.MasterData = Me.MasterData.Copy
      End If

      Return ci

    End Function

  End Class

End Namespace
