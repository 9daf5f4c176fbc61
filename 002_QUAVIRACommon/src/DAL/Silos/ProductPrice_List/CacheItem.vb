' Holds the input values for one product price list procedure call, turns them into SQL
' parameters, and lets an already loaded result be narrowed in memory instead of calling the
' procedure again. The properties mirror the procedure's inputs. SQLParameters reads them into a
' new list on every access, and LinqParameters copies that list. ApplyLinq builds a new item from
' this one, swaps in the caller's filter values, and copies the cache bookkeeping inherited from
' the base item. It then fills the new item's MasterData with the rows of this item's MasterData
' that pass every active filter, so this item's MasterData has to be loaded before ApplyLinq is
' called.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ProductPrice_List

''' <summary>
''' One instance describes one combination of procedure inputs. The inherited framework CacheItem
''' supplies MasterData and the cache fields (CacheItemID, expiry, procedure and root names,
''' IsMaxRows) that ApplyLinq copies onto each filtered result.
''' </summary>
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem


    'THESE ARE THE PARAMETERS FROM THE SILO MASTER PROCEDURE, WE NEED TO ESTABLISH THEM AGAIN HERE

    Public Property DBSearchText As String
    ''' <summary>
    ''' Nothing means ApplyLinq does not filter on client type. When a value is set, rows whose
    ''' CLIENTTYPEID is null do not match, because the nullable comparison does not yield True.
    ''' </summary>
    Public Property ClientTypeID As Nullable(Of Integer)
    ''' <summary>
    ''' For every Is flag, False means no restriction in ApplyLinq and True keeps only rows whose
    ''' matching column is true. The flags cannot ask for rows where a column is false.
    ''' </summary>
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
    ''' <summary>
    ''' The ID properties follow the same rule as ClientTypeID: Nothing skips the filter, and a
    ''' value keeps only rows whose column equals it exactly.
    ''' </summary>
    Public Property ProducerID As Nullable(Of Integer)
    Public Property ProductCategoryID As Nullable(Of Integer)
    Public Property ProductID As Nullable(Of Integer)
    Public Property ProductSubCategoryID As Nullable(Of Integer)
    Public Property ProductTypeID As Nullable(Of Integer)
    Public Property StockTypeID As Nullable(Of Integer)
    'THE FOLLOWING FIELDS ARE ADDED FOR THE MEMBERS PORTAL
    Public Property FilterSupplierID As Nullable(Of Integer)
    ''' <summary>
    ''' FilterSupplierID and both strength bounds are sent to the procedure only. ApplyLinq carries
    ''' them over from this item unchanged and never filters rows on them.
    ''' </summary>
    Public Property MaxProductStrength As Nullable(Of Decimal)
    Public Property MinProductStrength As Nullable(Of Decimal)

    ''' <summary>
    ''' Builds all 21 input parameters in the order the properties are declared, from the current
    ''' property values. A new list is created on every read, so changing the returned list does not
    ''' affect later reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New Generic.List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter(
                "DBSearchText",
                SqlDbType.VarChar,
                ParameterDirection.Input,
                Me.DBSearchText))
            parameters.Add(ParameterHelper.CreateParameter(
                "ClientTypeID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.ClientTypeID))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsAgency",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsAgency))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsAgencyOrVindies",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsAgencyOrVindies))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsBiodynamic",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsBiodynamic))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsFineWine",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsFineWine))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsNotAgencyAndNotVindies",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsNotAgencyAndNotVindies))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsOrganic",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsOrganic))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsSparkling",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsSparkling))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsVegan",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsVegan))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsVegetarian",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsVegetarian))
            parameters.Add(ParameterHelper.CreateParameter(
                "IsVindies",
                SqlDbType.Bit,
                ParameterDirection.Input,
                Me.IsVindies))
            parameters.Add(ParameterHelper.CreateParameter(
                "ProducerID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.ProducerID))
            parameters.Add(ParameterHelper.CreateParameter(
                "ProductCategoryID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.ProductCategoryID))
            parameters.Add(ParameterHelper.CreateParameter(
                "ProductID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.ProductID))
            parameters.Add(ParameterHelper.CreateParameter(
                "ProductSubCategoryID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.ProductSubCategoryID))
            parameters.Add(ParameterHelper.CreateParameter(
                "ProductTypeID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.ProductTypeID))
            parameters.Add(ParameterHelper.CreateParameter(
                "StockTypeID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.StockTypeID))
            'Added for the Member Website
            parameters.Add(ParameterHelper.CreateParameter(
                "FilterSupplierID",
                SqlDbType.Int,
                ParameterDirection.Input,
                Me.FilterSupplierID))
            parameters.Add(ParameterHelper.CreateParameter(
                "MaxProductStrength",
                SqlDbType.Decimal,
                ParameterDirection.Input,
                Me.MaxProductStrength))
            parameters.Add(ParameterHelper.CreateParameter(
                "MinProductStrength",
                SqlDbType.Decimal,
                ParameterDirection.Input,
                Me.MinProductStrength))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the items of one fresh SQLParameters read, so each access
    ''' rebuilds the whole parameter set. ApplyLinq reads this property twice in its guard.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New Generic.List(Of System.Data.SqlClient.SqlParameter)
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves every nullable value and DBSearchText as Nothing and every flag False, so all filters
    ''' start out inactive until properties are set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Argument order matches the property order and the SQLParameters order, so a new input must
    ''' be added in all three places to keep them aligned.
    ''' </summary>
    Public Sub New(
        ByVal DBSearchText As String,
        ByVal ClientTypeID As Nullable(Of Integer),
        ByVal IsAgency As Boolean,
        ByVal IsAgencyOrVindies As Boolean,
        ByVal IsBiodynamic As Boolean,
        ByVal IsFineWine As Boolean,
        ByVal IsNotAgencyAndNotVindies As Boolean,
        ByVal IsOrganic As Boolean,
        ByVal IsSparkling As Boolean,
        ByVal IsVegan As Boolean,
        ByVal IsVegetarian As Boolean,
        ByVal IsVindies As Boolean,
        ByVal ProducerID As Nullable(Of Integer),
        ByVal ProductCategoryID As Nullable(Of Integer),
        ByVal ProductID As Nullable(Of Integer),
        ByVal ProductSubCategoryID As Nullable(Of Integer),
        ByVal ProductTypeID As Nullable(Of Integer),
        ByVal StockTypeID As Nullable(Of Integer),
        ByVal FilterSupplierID As Nullable(Of Integer),
        ByVal MaxProductStrength As Nullable(Of Decimal),
        ByVal MinProductStrength As Nullable(Of Decimal)
        )

        Me.DBSearchText = DBSearchText
        Me.ClientTypeID = ClientTypeID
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
        Me.ProducerID = ProducerID
        Me.ProductCategoryID = ProductCategoryID
        Me.ProductID = ProductID
        Me.ProductSubCategoryID = ProductSubCategoryID
        Me.ProductTypeID = ProductTypeID
        Me.StockTypeID = StockTypeID
        Me.FilterSupplierID = FilterSupplierID
        Me.MaxProductStrength = MaxProductStrength
        Me.MinProductStrength = MinProductStrength
    End Sub


    ''' <summary>
    ''' Returns a new item and leaves this one unchanged. DBSearchText, FilterSupplierID and the
    ''' strength bounds are not parameters here, because the in-memory filter does not use them.
    ''' </summary>
    Public Function ApplyLinq(
        ByVal ClientTypeID As Nullable(Of Integer),
        ByVal IsAgency As Boolean,
        ByVal IsAgencyOrVindies As Boolean,
        ByVal IsBiodynamic As Boolean,
        ByVal IsFineWine As Boolean,
        ByVal IsNotAgencyAndNotVindies As Boolean,
        ByVal IsOrganic As Boolean,
        ByVal IsSparkling As Boolean,
        ByVal IsVegan As Boolean,
        ByVal IsVegetarian As Boolean,
        ByVal IsVindies As Boolean,
        ByVal ProducerID As System.Nullable(Of Integer),
        ByVal ProductCategoryID As System.Nullable(Of Integer),
        ByVal ProductID As System.Nullable(Of Integer),
        ByVal ProductSubCategoryID As System.Nullable(Of Integer),
        ByVal ProductTypeID As System.Nullable(Of Integer),
        ByVal StockTypeID As System.Nullable(Of Integer)
        ) As CacheItem

        ' DBSearchText, FilterSupplierID and the strength bounds resolve to this item's
        ' properties, since no parameter shares those names. The Me values passed for the 17
        ' filter inputs are replaced straight after.
        Dim cac As New CacheItem(DBSearchText, Me.ClientTypeID, Me.IsAgency, Me.IsAgencyOrVindies, Me.IsBiodynamic, Me.IsFineWine, Me.IsNotAgencyAndNotVindies, Me.IsOrganic, Me.IsSparkling, Me.IsVegan, Me.IsVegetarian, Me.IsVindies, Me.ProducerID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.StockTypeID, FilterSupplierID, MaxProductStrength, MinProductStrength)
        ' These assignments make the caller's arguments, not this item's values, decide which rows
        ' the query below keeps.
        cac.ClientTypeID = ClientTypeID
        cac.IsAgency = IsAgency
        cac.IsAgencyOrVindies = IsAgencyOrVindies
        cac.IsBiodynamic = IsBiodynamic
        cac.IsFineWine = IsFineWine
        cac.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
        cac.IsOrganic = IsOrganic
        cac.IsSparkling = IsSparkling
        cac.IsVegan = IsVegan
        cac.IsVegetarian = IsVegetarian
        cac.IsVindies = IsVindies
        cac.ProducerID = ProducerID
        cac.ProductCategoryID = ProductCategoryID
        cac.ProductID = ProductID
        cac.ProductSubCategoryID = ProductSubCategoryID
        cac.ProductTypeID = ProductTypeID
        cac.StockTypeID = StockTypeID

        ' Copying the cache identity, expiry, procedure and root names keeps the filtered item
        ' tied to the same cached source as this one.
        cac.CacheItemID = Me.CacheItemID
        cac.CacheExpiryMins = Me.CacheExpiryMins
        cac.ExpiryDateTime = Me.ExpiryDateTime
        cac.ProcName = Me.ProcName
        cac.RootName = Me.RootName
        cac.RootDisplayName = Me.RootDisplayName
        cac.IsMaxRows = Me.IsMaxRows

        'DO THE LINQ QUERY
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            ' Declared outside the Try so the checks after the Try can use the materialised rows.
            Dim rs As IEnumerable(Of DataRow)
            ' Example: with ProducerID 12, IsOrganic True and every other filter Nothing or False,
            ' a row with PRODUCERID 12 and ISORGANIC true is kept. A row with ISORGANIC false, or
            ' with a null PRODUCERID, is dropped. OrElse short-circuits, so a flag column is read
            ' only when its flag is True. Field(Of Boolean) throws on a DBNull flag, and that
            ' error is wrapped below.
            Try
                ' ToList reads the rows inside this Try, so a filter error is wrapped.
                rs = From row In MasterData
                     Where (cac.ClientTypeID Is Nothing OrElse (row.Field(Of Integer?)(Fields.CLIENTTYPEID) = cac.ClientTypeID)) AndAlso
                         (Not cac.IsAgency OrElse row.Field(Of Boolean)(Fields.ISAGENCY)) AndAlso
                         (Not cac.IsAgencyOrVindies OrElse row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES)) AndAlso
                         (Not cac.IsBiodynamic OrElse row.Field(Of Boolean)(Fields.ISBIODYNAMIC)) AndAlso
                         (Not cac.IsFineWine OrElse row.Field(Of Boolean)(Fields.ISFINEWINE)) AndAlso
                         (Not cac.IsNotAgencyAndNotVindies OrElse row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES)) AndAlso
                         (Not cac.IsOrganic OrElse row.Field(Of Boolean)(Fields.ISORGANIC)) AndAlso
                         (Not cac.IsSparkling OrElse row.Field(Of Boolean)(Fields.ISSPARKLING)) AndAlso
                         (Not cac.IsVegan OrElse row.Field(Of Boolean)(Fields.ISVEGAN)) AndAlso
                         (Not cac.IsVegetarian OrElse row.Field(Of Boolean)(Fields.ISVEGETARIAN)) AndAlso
                         (Not cac.IsVindies OrElse row.Field(Of Boolean)(Fields.ISVINDIES)) AndAlso
                         (cac.ProducerID Is Nothing OrElse (row.Field(Of Integer?)(Fields.PRODUCERID) = cac.ProducerID)) AndAlso
                         (cac.ProductCategoryID Is Nothing OrElse (row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = cac.ProductCategoryID)) AndAlso
                         (cac.ProductID Is Nothing OrElse (row.Field(Of Integer?)(Fields.PRODUCTID) = cac.ProductID)) AndAlso
                         (cac.ProductSubCategoryID Is Nothing OrElse (row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = cac.ProductSubCategoryID)) AndAlso
                         (cac.ProductTypeID Is Nothing OrElse (row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = cac.ProductTypeID)) AndAlso
                         (cac.StockTypeID Is Nothing OrElse (row.Field(Of Integer?)(Fields.STOCKTYPEID) = cac.StockTypeID))
                     Select row
                rs = rs.ToList()
            Catch ex As Exception
                ' Wraps the failure with the original exception as InnerException, so the cause
                ' stays available to callers.
                Throw New Exception("Linq filtering exception for ProductPrice_List", ex)
            End Try
            ' rs is already a list at this point, so Count and CopyToDataTable work on the stored
            ' rows and do not run the filter again.
            If rs IsNot Nothing AndAlso rs.Count > 0 Then
                ' CopyToDataTable builds a new table from the matching rows, so later edits to the
                ' filtered item's rows do not change the source table.
                cac.MasterData = rs.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches, a
                ' schema-only Clone is used. Callers then get a table with the same columns and no
                ' rows, never Nothing.
                cac.MasterData = MasterData.Clone()
            End If
        Else
            ' Copy brings over both the schema and every row, so the new item gets the full,
            ' unfiltered data in a table of its own.
            cac.MasterData = MasterData.Copy
        End If

        ' The returned item has a complete parameter set, so its SQLParameters still describe the
        ' full procedure call, including the values this query did not filter on.
        Return cac
    End Function

End Class
End Namespace
