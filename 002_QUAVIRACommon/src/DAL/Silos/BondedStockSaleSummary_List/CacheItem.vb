' Holds the filter values for one BondedStockSaleSummary_List result and turns them into
' stored-procedure parameters and an in-memory row filter. A CacheItem built with the full
' constructor supplies SQLParameters to the code that runs the procedure, and the returned rows
' sit in MasterData, inherited from the framework CacheItem. ApplyLinq clones the item, swaps in a
' new set of filter values and narrows a copy of MasterData with a LINQ predicate. The new filters
' are applied to the cached rows in memory, and ApplyLinq only reads the original item's
' MasterData.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.BondedStockSaleSummary_List
        ''' <summary>
        ''' Adds the list's filter fields to the framework CacheItem; expiry, naming and MasterData
        ''' come from the base class and are carried across by ApplyLinq.
        ''' </summary>
        Public Class CacheItem
            Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Filter Properties"
            ''' <summary>
            ''' Sent only as a procedure parameter; ApplyLinq keeps the cached value and never
            ''' filters rows by it.
            ''' </summary>
            Public Property DBSearchText As String
            ''' <summary>
            ''' For each nullable ID below, Nothing means no constraint in ApplyLinq, and a value
            ''' means the row's matching column must equal it.
            ''' </summary>
            Public Property ClientID As Integer?
            Public Property ColourID As Integer?
            ''' <summary>
            ''' Like DBSearchText, FilterRegionID and FilterVarietyID are not ApplyLinq arguments,
            ''' so a clone always keeps the values of the item it was made from.
            ''' </summary>
            Public Property FilterRegionID As Integer?
            Public Property FilterVarietyID As Integer?
            ''' <summary>
            ''' For each Boolean flag, False means no constraint in ApplyLinq, and True means the
            ''' row's matching column must be True; a flag can narrow the rows but never exclude
            ''' rows whose column is True.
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
            Public Property SalesOrderNo As Integer?
            ''' <summary>
            ''' IsNotWWAgency and IsWWAgency are tested independently, so setting both to True keeps
            ''' only rows where both columns are True.
            ''' </summary>
            Public Property IsNotWWAgency As Boolean
            Public Property IsWWAgency As Boolean
            Public Property IsVegan As Boolean
            Public Property IsVegetarian As Boolean
            ''' <summary>
            ''' The WooCommerce pair behaves like the agency pair: each True flag adds its own
            ''' required column, and the two are not exclusive.
            ''' </summary>
            Public Property IsNotWooCommerce As Boolean
            Public Property IsWooCommerce As Boolean
            Public Property IsNonZeroStock As Boolean

#End Region

            ''' <summary>
            ''' *Procedure: BondedStockSaleSummary_List
            ''' *Comment: Stock Items
            ''' *Created: 23/08/2008
            '''  -- CHANGELOG --
            ''' *Modified: 6/04/2018 : Added additional search string to cover the Onhold text to search comments. This will get searched by one item with words
            ''' *Modified: 09/04/2018 : Added var to count first word in string
            ''' *Modified: 16/06/2018 : Added venue and internal pickup to lookup searchoption id's
            ''' *Modified: 04/06/2019 : Added sparkling option
            ''' The calling function uses the result of this sproc when calling sqlexecutereader. It expects a single row.
            ''' </summary>
            Public ReadOnly Property SQLParameters As List(Of SqlParameter)
                Get
                    ' Builds a new list on every read, one Input parameter per filter property,
                    ' named after the property; the names must match the procedure's parameter
                    ' names.
                    Dim parameters As New List(Of SqlParameter)
                    parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
                    parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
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
                    parameters.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderNo))
                    parameters.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotWWAgency))
                    parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsWWAgency))
                    parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
                    parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
                    parameters.Add(ParameterHelper.CreateParameter("IsNotWooCommerce", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotWooCommerce))
                    parameters.Add(ParameterHelper.CreateParameter("IsWooCommerce", SqlDbType.Bit, ParameterDirection.Input, Me.IsWooCommerce))
                    parameters.Add(ParameterHelper.CreateParameter("IsNonZeroStock", SqlDbType.Bit, ParameterDirection.Input, Me.IsNonZeroStock))
                    ' The caller owns the returned list; changes to it do not reach this item,
                    ' because the next read rebuilds it from the properties.
                    Return parameters
                End Get
            End Property

            ''' <summary>
            ''' Holds the same entries as SQLParameters, in the same order, rebuilt on each read;
            ''' ApplyLinq runs its row filter only when this list has entries.
            ''' </summary>
            Public ReadOnly Property LinqParameters As List(Of SqlParameter)
                Get
                    Dim parameters As New List(Of SqlParameter)
                    parameters.AddRange(Me.SQLParameters)
                    Return parameters
                End Get
            End Property

            ''' <summary>
            ''' Leaves every nullable ID as Nothing and every flag as False, which is the
            ''' no-constraint value for each filter in ApplyLinq.
            ''' </summary>
            Public Sub New()
            End Sub

            ''' <summary>Use this constructor, passing literal values, when you want a sensible <b>CacheItemID</b> to be created for you.</summary>
            Public Sub New(ByVal DBSearchText As String, ByVal ClientID As Integer?, ByVal ColourID As Integer?, ByVal FilterRegionID As Integer?, ByVal FilterVarietyID As Integer?, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal LocationID As Integer?, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal PurchaseOrderNo As Integer?, ByVal SalesOrderNo As Integer?, ByVal IsNotWWAgency As Boolean, ByVal IsWWAgency As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsNotWooCommerce As Boolean, ByVal IsWooCommerce As Boolean, ByVal IsNonZeroStock As Boolean)
                ' Copies each argument onto the property of the same name; Me is needed because
                ' the parameters shadow the properties.
                Me.DBSearchText = DBSearchText
                Me.ClientID = ClientID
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
                Me.SalesOrderNo = SalesOrderNo
                Me.IsNotWWAgency = IsNotWWAgency
                Me.IsWWAgency = IsWWAgency
                Me.IsVegan = IsVegan
                Me.IsVegetarian = IsVegetarian
                Me.IsNotWooCommerce = IsNotWooCommerce
                Me.IsWooCommerce = IsWooCommerce
                Me.IsNonZeroStock = IsNonZeroStock
            End Sub

            ''' <summary>Clone this CacheItem and apply real filtering to produce e.g. a WebPageItem for one page of a Listing.</summary>
            Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal ColourID As Integer?, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal LocationID As Integer?, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal PurchaseOrderNo As Integer?, ByVal SalesOrderNo As Integer?, ByVal IsNotWWAgency As Boolean, ByVal IsWWAgency As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsNotWooCommerce As Boolean, ByVal IsWooCommerce As Boolean, ByVal IsNonZeroStock As Boolean) As CacheItem
                ' Starts from a full copy of this item's filters so that DBSearchText,
                ' FilterRegionID and FilterVarietyID, which have no arguments here, keep their
                ' cached values.
                Dim result As New CacheItem(Me.DBSearchText, Me.ClientID, Me.ColourID, Me.FilterRegionID, Me.FilterVarietyID, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.LocationID, Me.ProducerID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.PurchaseOrderNo, Me.SalesOrderNo, Me.IsNotWWAgency, Me.IsWWAgency, Me.IsVegan, Me.IsVegetarian, Me.IsNotWooCommerce, Me.IsWooCommerce, Me.IsNonZeroStock)
                ' These lines overwrite every other filter with the arguments, so the clone's
                ' filters describe the narrowed rows and not the rows first fetched.
                result.ClientID = ClientID
                result.ColourID = ColourID
                result.IsBiodynamic = IsBiodynamic
                result.IsFineWine = IsFineWine
                result.IsOrganic = IsOrganic
                result.IsSparkling = IsSparkling
                result.LocationID = LocationID
                result.ProducerID = ProducerID
                result.ProductCategoryID = ProductCategoryID
                result.ProductID = ProductID
                result.ProductSubCategoryID = ProductSubCategoryID
                result.ProductTypeID = ProductTypeID
                result.PurchaseOrderNo = PurchaseOrderNo
                result.SalesOrderNo = SalesOrderNo
                result.IsNotWWAgency = IsNotWWAgency
                result.IsWWAgency = IsWWAgency
                result.IsVegan = IsVegan
                result.IsVegetarian = IsVegetarian
                result.IsNotWooCommerce = IsNotWooCommerce
                result.IsWooCommerce = IsWooCommerce
                result.IsNonZeroStock = IsNonZeroStock
                ' Copies the cache identity and expiry details, so the filtered clone reports the
                ' same CacheItemID, expiry and procedure as the master item it came from.
                result.CacheItemID = Me.CacheItemID
                result.CacheExpiryMins = Me.CacheExpiryMins
                result.ExpiryDateTime = Me.ExpiryDateTime
                result.ProcName = Me.ProcName
                result.RootName = Me.RootName
                result.RootDisplayName = Me.RootDisplayName
                result.IsMaxRows = Me.IsMaxRows

                ' When there are parameters, rows are filtered; otherwise the clone receives a
                ' full copy of the master rows.
                If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                    Dim rows As IEnumerable(Of DataRow)
                    Try
                        ' Each clause either passes when its filter is unset or requires a match.
                        ' For example, ClientID = 5, IsVegan = True and every other filter unset
                        ' keeps a row only if its CLIENTID is 5 and ISVEGAN is True. A DBNull in a
                        ' flag column makes Field(Of Boolean) throw, and that exception surfaces
                        ' wrapped by the Catch below.
                        rows = Me.MasterData.AsEnumerable.Where(Function(row As DataRow) _
                                                                    (result.ClientID.HasValue = False OrElse (result.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID)) _
                                                                AndAlso (result.ColourID.HasValue = False OrElse (result.ColourID.HasValue AndAlso row.Field(Of Integer?)(Fields.COLOURID) = result.ColourID)) _
                                                                AndAlso (result.IsBiodynamic = False OrElse (result.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC))) _
                                                                AndAlso (result.IsFineWine = False OrElse (result.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE))) _
                                                                AndAlso (result.IsOrganic = False OrElse (result.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC))) _
                                                                AndAlso (result.IsSparkling = False OrElse (result.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING))) _
                                                                AndAlso (result.LocationID.HasValue = False OrElse (result.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = result.LocationID)) _
                                                                AndAlso (result.ProducerID.HasValue = False OrElse (result.ProducerID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCERID) = result.ProducerID)) _
                                                                AndAlso (result.ProductCategoryID.HasValue = False OrElse (result.ProductCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = result.ProductCategoryID)) _
                                                                AndAlso (result.ProductID.HasValue = False OrElse (result.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = result.ProductID)) _
                                                                AndAlso (result.ProductSubCategoryID.HasValue = False OrElse (result.ProductSubCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = result.ProductSubCategoryID)) _
                                                                AndAlso (result.ProductTypeID.HasValue = False OrElse (result.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = result.ProductTypeID)) _
                                                                AndAlso (result.PurchaseOrderNo.HasValue = False OrElse (result.PurchaseOrderNo.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = result.PurchaseOrderNo)) _
                                                                AndAlso (result.SalesOrderNo.HasValue = False OrElse (result.SalesOrderNo.HasValue AndAlso row.Field(Of Integer?)(Fields.SALESORDERNO) = result.SalesOrderNo)) _
                                                                AndAlso (result.IsNotWWAgency = False OrElse (result.IsNotWWAgency AndAlso row.Field(Of Boolean)(Fields.ISNOTWWAGENCY))) _
                                                                AndAlso (result.IsWWAgency = False OrElse (result.IsWWAgency AndAlso row.Field(Of Boolean)(Fields.ISWWAGENCY))) _
                                                                AndAlso (result.IsVegan = False OrElse (result.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN))) _
                                                                AndAlso (result.IsVegetarian = False OrElse (result.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN))) _
                                                                AndAlso (result.IsNotWooCommerce = False OrElse (result.IsNotWooCommerce AndAlso row.Field(Of Boolean)(Fields.ISNOTWOOCOMMERCE))) _
                                                                AndAlso (result.IsWooCommerce = False OrElse (result.IsWooCommerce AndAlso row.Field(Of Boolean)(Fields.ISWOOCOMMERCE))) _
                                                                AndAlso (result.IsNonZeroStock = False OrElse (result.IsNonZeroStock AndAlso row.Field(Of Boolean)(Fields.ISNONZEROSTOCK))) _
                                                                   ).Select(Function(row) row)
                        ' The Where is deferred, so without ToList any exception from the
                        ' predicate would escape later, at Count or CopyToDataTable, outside this
                        ' Try and without the wrapping message.
                        rows = rows.ToList()
                    Catch ex As Exception
                        ' Rethrows with the list name and keeps the original exception as
                        ' InnerException, so the column or cast that failed can still be traced.
                        Throw New Exception("Linq filtering exception for BondedStockSaleSummary_List", ex)
                    End Try
                    ' ToList ran the filter once, inside the Try above.
                    If rows IsNot Nothing AndAlso rows.Count > 0 Then
                        ' CopyToDataTable builds a new table from the matching rows, so the
                        ' clone's MasterData is separate from the master table's rows.
                        result.MasterData = rows.CopyToDataTable
                    Else
                        ' CopyToDataTable throws on an empty sequence, so no matches yield Clone,
                        ' which copies the table's columns but no rows; callers get an empty table
                        ' with the same schema, not Nothing.
                        result.MasterData = Me.MasterData.Clone
                    End If
                Else
                    ' Copy duplicates both the schema and every row, so later changes to the
                    ' clone's table do not touch the cached master table.
                    result.MasterData = Me.MasterData.Copy
                End If
                ' The returned item is new; this item's filters and MasterData are left as they
                ' were.
                Return result
            End Function

        End Class

End Namespace
