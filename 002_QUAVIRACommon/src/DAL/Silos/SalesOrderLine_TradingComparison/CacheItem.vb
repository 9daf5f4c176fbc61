' Holds the filter values for sales order line trading comparison data: four dates, optional IDs
' and Boolean flags. SQLParameters turns every value into an input SqlParameter, and
' LinqParameters wraps a copy of that list. ApplyLinq derives a new item from one whose MasterData
' is already loaded. It keeps this item's dates, ProductTagID, FilterSaleLocationID and cache
' settings, takes new ID and flag filters from its arguments, and narrows the rows in memory. The
' source item's MasterData is only read, and the result always gets a table of its own.
Imports System.ComponentModel.DataAnnotations
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Enums
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison.Fields

Namespace DAL.Silos.SalesOrderLine_TradingComparison
''' <summary>
''' Each property is one filter value. Nullable IDs and dates use Nothing for "not set", and flags
''' use False.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Constructors"
    ''' <summary>
    ''' Leaves every Nullable property Nothing and every flag False. Values are then set through the
    ''' properties.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Assigns each argument to the property of the same name. Many neighbouring arguments share a
    ''' type, so a swapped position still compiles and silently moves a filter. Callers such as
    ''' ApplyLinq must keep this exact order.
    ''' </summary>
    Public Sub New(FromDate1 As Date?, FromDate2 As Date?, ToDate1 As Date?, ToDate2 As Date?, AccountManagerUID As Integer?, ClientID As Integer?, ClientTypeID As Integer?, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, ProductCategoryID As Integer?, ProductID As Integer?, ProductSubCategoryID As Integer?, ProductTagID As Integer?, ProductTypeID As Integer?, ProducerID As Integer?, FilterSaleLocationID As Integer?, IsAgency As Boolean, IsVegan As Boolean, IsVegetarian As Boolean, IsVindies As Boolean, IsAgencyOrVindies As Boolean, IsNotAgencyAndNotVindies As Boolean)
        Me.FromDate1 = FromDate1
        Me.FromDate2 = FromDate2
        Me.ToDate1 = ToDate1
        Me.ToDate2 = ToDate2
        Me.AccountManagerUID = AccountManagerUID
        Me.ClientID = ClientID
        Me.ClientTypeID = ClientTypeID
        Me.IsBiodynamic = IsBiodynamic
        Me.IsFineWine = IsFineWine
        Me.IsOrganic = IsOrganic
        Me.IsSparkling = IsSparkling
        Me.ProductCategoryID = ProductCategoryID
        Me.ProductID = ProductID
        Me.ProductSubCategoryID = ProductSubCategoryID
        Me.ProductTagID = ProductTagID
        Me.ProductTypeID = ProductTypeID
        Me.ProducerID = ProducerID
        Me.FilterSaleLocationID = FilterSaleLocationID
        Me.IsAgency = IsAgency
        Me.IsVegan = IsVegan
        Me.IsVegetarian = IsVegetarian
        Me.IsVindies = IsVindies
        Me.IsAgencyOrVindies = IsAgencyOrVindies
        Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies

    End Sub
#End Region

#Region "Parameters"

    ''' <summary>
    ''' The four dates only go to SQL. ApplyLinq copies them unchanged and never filters rows by
    ''' date.
    ''' </summary>
    Public Property FromDate1 As Date?

    Public Property FromDate2 As Date?

    Public Property ToDate1 As Date?

    Public Property ToDate2 As Date?

    Public Property AccountManagerUID As Integer?

    Public Property ClientID As Integer?

    Public Property ClientTypeID As Integer?

    Public Property IsBiodynamic As Boolean

    Public Property IsFineWine As Boolean

    Public Property IsOrganic As Boolean

    Public Property IsSparkling As Boolean

    Public Property ProductCategoryID As Integer?

    Public Property ProductID As Integer?

    Public Property ProductSubCategoryID As Integer?

    ''' <summary>
    ''' Like FilterSaleLocationID, this goes to SQL but ApplyLinq keeps it as is. ApplyLinq takes no
    ''' argument for it and does not filter on it.
    ''' </summary>
    Public Property ProductTagID As Integer?

    Public Property ProductTypeID As Integer?

    Public Property ProducerID As Integer?

    Public Property FilterSaleLocationID As Integer?

    Public Property IsAgency As Boolean

    Public Property IsVegan As Boolean

    Public Property IsVegetarian As Boolean

    Public Property IsVindies As Boolean

    ''' <summary>
    ''' ApplyLinq tests this flag against its own row column; it is not computed from IsAgency and
    ''' IsVindies. Setting it together with IsNotAgencyAndNotVindies keeps only rows where both of
    ''' those columns are True.
    ''' </summary>
    Public Property IsAgencyOrVindies As Boolean

    Public Property IsNotAgencyAndNotVindies As Boolean

#End Region

#Region "Other"


    ''' <summary>
    ''' Builds a new list on each read, so changing the returned list does not affect later reads.
    ''' It adds one input parameter per property, in declaration order, named exactly as the
    ''' property. Dates map to SqlDbType.Date, IDs to Int and flags to Bit. Nothing values are
    ''' handed to ParameterHelper.CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("FromDate1", SqlDbType.Date, ParameterDirection.Input, FromDate1))
            parameters.Add(ParameterHelper.CreateParameter("FromDate2", SqlDbType.Date, ParameterDirection.Input, FromDate2))
            parameters.Add(ParameterHelper.CreateParameter("ToDate1", SqlDbType.Date, ParameterDirection.Input, ToDate1))
            parameters.Add(ParameterHelper.CreateParameter("ToDate2", SqlDbType.Date, ParameterDirection.Input, ToDate2))
            parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
            parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
            parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
            parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
            parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
            parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
            parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, ProductTagID))
            parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
            parameters.Add(ParameterHelper.CreateParameter("FilterSaleLocationID", SqlDbType.Int, ParameterDirection.Input, FilterSaleLocationID))
            parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, IsAgency))
            parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
            parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
            parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, IsVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, IsAgencyOrVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, IsNotAgencyAndNotVindies))

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh list holding the same parameter objects that a new read of SQLParameters
    ''' produces. Each access rebuilds both lists.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides the base member of the same name, so a call through a Framework.CacheItem
    ''' reference reaches the base version instead. The arguments replace this item's ID and flag
    ''' filters in the result, and the rows kept are those of this item's MasterData that match
    ''' them. Example: with ClientID = 5, IsOrganic = True and every other argument Nothing or
    ''' False, only rows whose client column is 5 and whose organic column is True survive.
    ''' </summary>
    Public Shadows Function ApplyLinq(AccountManagerUID As Integer?, ClientID As Integer?, ClientTypeID As Integer?, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, ProductCategoryID As Integer?, ProductID As Integer?, ProductSubCategoryID As Integer?, ProductTypeID As Integer?, ProducerID As Integer?, IsAgency As Boolean, IsVegan As Boolean, IsVegetarian As Boolean, IsVindies As Boolean, IsAgencyOrVindies As Boolean, IsNotAgencyAndNotVindies As Boolean) As CacheItem
        ' Starts as a full copy of this item's filters. The next block overwrites every value that
        ' has an argument, so only the four dates, ProductTagID and FilterSaleLocationID really
        ' come from Me.
        Dim ToReturn As New CacheItem(FromDate1, FromDate2, ToDate1, ToDate2, Me.AccountManagerUID, Me.ClientID, Me.ClientTypeID, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, ProductTagID, Me.ProductTypeID, Me.ProducerID, FilterSaleLocationID, Me.IsAgency, Me.IsVegan, Me.IsVegetarian, Me.IsVindies, Me.IsAgencyOrVindies, Me.IsNotAgencyAndNotVindies)

        ToReturn.AccountManagerUID = AccountManagerUID
        ToReturn.ClientID = ClientID
        ToReturn.ClientTypeID = ClientTypeID
        ToReturn.IsBiodynamic = IsBiodynamic
        ToReturn.IsFineWine = IsFineWine
        ToReturn.IsOrganic = IsOrganic
        ToReturn.IsSparkling = IsSparkling
        ToReturn.ProductCategoryID = ProductCategoryID
        ToReturn.ProductID = ProductID
        ToReturn.ProductSubCategoryID = ProductSubCategoryID
        ToReturn.ProductTypeID = ProductTypeID
        ToReturn.ProducerID = ProducerID
        ToReturn.IsAgency = IsAgency
        ToReturn.IsVegan = IsVegan
        ToReturn.IsVegetarian = IsVegetarian
        ToReturn.IsVindies = IsVindies
        ToReturn.IsAgencyOrVindies = IsAgencyOrVindies
        ToReturn.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies

        ' Copies the base cache settings so the filtered item carries the same ID, procedure and
        ' root names and row-limit state. Because ExpiryDateTime is copied as a value, the derived
        ' item expires at the same moment as its source rather than counting CacheExpiryMins from
        ' now.
        ToReturn.CacheItemID = CacheItemID
        ToReturn.CacheExpiryMins = CacheExpiryMins
        ToReturn.ExpiryDateTime = ExpiryDateTime
        ToReturn.ProcName = ProcName
        ToReturn.RootName = RootName
        ToReturn.RootDisplayName = RootDisplayName
        ToReturn.IsMaxRows = IsMaxRows

        ' Tests the parameters of this item, not of ToReturn. Each mention of LinqParameters
        ' rebuilds the list, so this condition builds it twice.
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim Rows As IEnumerable(Of DataRow)
            Try
                ' ToList reads the rows once, inside this Try. A null or unset filter passes every
                ' row, and a False flag never excludes a row; flags can only narrow. When an ID
                ' filter is set, rows whose column is null compare to Nothing and are dropped.
                ' Field(Of Boolean) throws on a DBNull flag column.
                Rows = From row In MasterData
                  Where (Not ToReturn.AccountManagerUID.HasValue OrElse (ToReturn.AccountManagerUID.HasValue AndAlso row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = ToReturn.AccountManagerUID)) AndAlso
                        (Not ToReturn.ClientID.HasValue OrElse (ToReturn.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = ToReturn.ClientID)) AndAlso
                        (Not ToReturn.ClientTypeID.HasValue OrElse (ToReturn.ClientTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTTYPEID) = ToReturn.ClientTypeID)) AndAlso
                        (Not ToReturn.IsBiodynamic OrElse (ToReturn.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC))) AndAlso
                        (Not ToReturn.IsFineWine OrElse (ToReturn.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE))) AndAlso
                        (Not ToReturn.IsOrganic OrElse (ToReturn.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC))) AndAlso
                        (Not ToReturn.IsSparkling OrElse (ToReturn.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING))) AndAlso
                        (Not ToReturn.ProductCategoryID.HasValue OrElse (ToReturn.ProductCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = ToReturn.ProductCategoryID)) AndAlso
                        (Not ToReturn.ProductID.HasValue OrElse (ToReturn.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = ToReturn.ProductID)) AndAlso
                        (Not ToReturn.ProductSubCategoryID.HasValue OrElse (ToReturn.ProductSubCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = ToReturn.ProductSubCategoryID)) AndAlso
                        (Not ToReturn.ProductTypeID.HasValue OrElse (ToReturn.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = ToReturn.ProductTypeID)) AndAlso
                        (Not ToReturn.ProducerID.HasValue OrElse (ToReturn.ProducerID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCERID) = ToReturn.ProducerID)) AndAlso
                        (Not ToReturn.IsAgency OrElse (ToReturn.IsAgency AndAlso row.Field(Of Boolean)(Fields.ISAGENCY))) AndAlso
                        (Not ToReturn.IsVegan OrElse (ToReturn.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN))) AndAlso
                        (Not ToReturn.IsVegetarian OrElse (ToReturn.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN))) AndAlso
                        (Not ToReturn.IsVindies OrElse (ToReturn.IsVindies AndAlso row.Field(Of Boolean)(Fields.ISVINDIES))) AndAlso
                        (Not ToReturn.IsAgencyOrVindies OrElse (ToReturn.IsAgencyOrVindies AndAlso row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES))) AndAlso
                        (Not ToReturn.IsNotAgencyAndNotVindies OrElse (ToReturn.IsNotAgencyAndNotVindies AndAlso row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES)))
                  Select row
                Rows = Rows.ToList()
            Catch ex As Exception
                ' Wraps any failure during filtering, such as a flag column holding DBNull. The
                ' original exception is kept as InnerException, so the cause is not lost.
                Throw New Exception("Linq filtering exception for SalesOrderLine_TradingComparison", ex)
            End Try
            ' CopyToDataTable throws when the sequence is empty. This check routes an empty result
            ' to the schema-only branch instead.
            If Not Rows Is Nothing AndAlso Rows.Count > 0 Then
                ToReturn.MasterData = Rows.CopyToDataTable
            Else
                ' DataTable.Clone copies the columns but no rows. A filter that matches nothing
                ' therefore yields an empty table with the same shape, not Nothing.
                ToReturn.MasterData = MasterData.Clone
            End If
        Else
            'No need for Linq when there are no Linq Parameters
            ToReturn.MasterData = MasterData.Copy
        End If

        Return ToReturn
    End Function

#End Region

End Class
End Namespace
