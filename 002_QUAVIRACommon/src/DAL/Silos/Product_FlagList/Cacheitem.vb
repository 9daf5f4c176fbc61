' Holds one set of product flag-list search criteria together with the cached result table
' inherited from the framework cache item, and derives narrower result sets from that table in
' memory. The criteria are also exposed as an ordered list of stored-procedure parameters, and
' LinqParameters reuses that list. ApplyLinq builds a new item that keeps this item's date, text,
' tag, variety, region and supplier criteria and its cache settings, and takes the other criteria
' from its arguments. It fills the new item's MasterData by filtering this item's MasterData rows,
' leaving the source table as it was.
#Region "Imports"

Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

#End Region ' Imports

Namespace DAL.Silos.Product_FlagList

#Region "Cacheitem"

    ''' <summary>
    ''' Extends the framework cache item, whose MasterData, CacheItemID, expiry and procedure-name
    ''' members are read and copied in ApplyLinq; the properties below are the criteria this
    ''' subclass adds.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Properties"

        ''' <summary>
        ''' A nullable criterion holding Nothing places no restriction; in ApplyLinq a set ID or
        ''' Vintage must equal the row's column exactly.
        ''' </summary>
        Public Property AddedDateFrom As Date?
        Public Property DBSearchText As String
        Public Property ColourID As Integer?
        Public Property ExciseCodeID As Integer?
        ''' <summary>
        ''' Boolean flags only narrow a search in ApplyLinq: False leaves rows unfiltered on that
        ''' column, and True keeps rows whose column is True, so no flag can ask for rows where the
        ''' column is False.
        ''' </summary>
        Public Property HasStock As Boolean
        Public Property IsActive As Boolean
        Public Property IsAgency As Boolean
        Public Property IsAgencyOrVindies As Boolean
        Public Property IsBiodynamic As Boolean
        Public Property IsFineWine As Boolean
        Public Property IsNotAgencyAndNotVindies As Boolean
        Public Property IsNotSelection As Boolean
        Public Property IsOrganic As Boolean
        Public Property IsPending As Boolean
        Public Property IsSparkling As Boolean
        Public Property IsVegan As Boolean
        Public Property IsVegetarian As Boolean
        Public Property IsVindies As Boolean
        Public Property IsWebAlways As Boolean
        Public Property IsWebBonded As Boolean
        Public Property IsWebDutyPaid As Boolean
        Public Property IsWebIfStock As Boolean
        Public Property ProducerID As Integer?
        Public Property ProductCategoryID As Integer?
        Public Property ProductSubCategoryID As Integer?
        Public Property ProductTagID As Integer?
        Public Property ProductTypeID As Integer?
        Public Property ProductVarietyID As Integer?
        Public Property SearchRegionID As Integer?
        Public Property SupplierID As Integer?
        Public Property Vintage As Integer?

        ''' <summary>
        ''' Builds a new list on every read, with one input parameter per criterion in declaration
        ''' order, 31 in total, each named after its property and typed Date, VarChar, Bit or Int to
        ''' match it. Nullable values are handed to ParameterHelper.CreateParameter as they are, so
        ''' how Nothing reaches the procedure is decided by that helper.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("AddedDateFrom", SqlDbType.Date, ParameterDirection.Input, AddedDateFrom))
                parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, ColourID))
                parameters.Add(ParameterHelper.CreateParameter("ExciseCodeID", SqlDbType.Int, ParameterDirection.Input, ExciseCodeID))
                ' Flags are always sent as Bit, including when False, whereas the nullable IDs and
                ' Vintage may be passed as Nothing.
                parameters.Add(ParameterHelper.CreateParameter("HasStock", SqlDbType.Bit, ParameterDirection.Input, HasStock))
                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, IsAgency))
                parameters.Add(ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, IsAgencyOrVindies))
                parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
                parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
                parameters.Add(ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, IsNotAgencyAndNotVindies))
                parameters.Add(ParameterHelper.CreateParameter("IsNotSelection", SqlDbType.Bit, ParameterDirection.Input, IsNotSelection))
                parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
                parameters.Add(ParameterHelper.CreateParameter("IsPending", SqlDbType.Bit, ParameterDirection.Input, IsPending))
                parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
                parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
                parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
                parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, IsVindies))
                parameters.Add(ParameterHelper.CreateParameter("IsWebAlways", SqlDbType.Bit, ParameterDirection.Input, IsWebAlways))
                parameters.Add(ParameterHelper.CreateParameter("IsWebBonded", SqlDbType.Bit, ParameterDirection.Input, IsWebBonded))
                parameters.Add(ParameterHelper.CreateParameter("IsWebDutyPaid", SqlDbType.Bit, ParameterDirection.Input, IsWebDutyPaid))
                parameters.Add(ParameterHelper.CreateParameter("IsWebIfStock", SqlDbType.Bit, ParameterDirection.Input, IsWebIfStock))
                parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
                parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, ProductTagID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
                parameters.Add(ParameterHelper.CreateParameter("ProductVarietyID", SqlDbType.Int, ParameterDirection.Input, ProductVarietyID))
                parameters.Add(ParameterHelper.CreateParameter("SearchRegionID", SqlDbType.Int, ParameterDirection.Input, SearchRegionID))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Vintage))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a fresh list filled from SQLParameters, so it holds the same 31 parameters;
        ''' ApplyLinq only checks that it is non-empty before filtering, and each read rebuilds both
        ''' lists.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

#End Region ' Properties

#Region "Constructors"

        ''' <summary>
        ''' Leaves every criterion at its default, Nothing for nullable and string values and False
        ''' for flags, so none of them restricts anything.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets all 31 criteria in the same order as the properties and SQLParameters; ApplyLinq
        ''' passes this item's values to it by position, so adding or reordering a parameter means
        ''' changing that call too.
        ''' </summary>
        Public Sub New( _
           ByVal AddedDateFrom As Date?, _
           ByVal DBSearchText As String, _
           ByVal ColourID As Integer?, _
           ByVal ExciseCodeID As Integer?, _
           ByVal HasStock As Boolean, _
           ByVal IsActive As Boolean, _
           ByVal IsAgency As Boolean, _
           ByVal IsAgencyOrVindies As Boolean, _
           ByVal IsBiodynamic As Boolean, _
           ByVal IsFineWine As Boolean, _
           ByVal IsNotAgencyAndNotVindies As Boolean, _
           ByVal IsNotSelection As Boolean, _
           ByVal IsOrganic As Boolean, _
           ByVal IsPending As Boolean, _
           ByVal IsSparkling As Boolean, _
           ByVal IsVegan As Boolean, _
           ByVal IsVegetarian As Boolean, _
           ByVal IsVindies As Boolean, _
           ByVal IsWebAlways As Boolean, _
           ByVal IsWebBonded As Boolean, _
           ByVal IsWebDutyPaid As Boolean, _
           ByVal IsWebIfStock As Boolean, _
           ByVal ProducerID As Integer?, _
           ByVal ProductCategoryID As Integer?, _
           ByVal ProductSubCategoryID As Integer?, _
           ByVal ProductTagID As Integer?, _
           ByVal ProductTypeID As Integer?, _
           ByVal ProductVarietyID As Integer?, _
           ByVal SearchRegionID As Integer?, _
           ByVal SupplierID As Integer?, _
           ByVal Vintage As Integer?)
            Me.AddedDateFrom = AddedDateFrom
            Me.DBSearchText = DBSearchText
            Me.ColourID = ColourID
            Me.ExciseCodeID = ExciseCodeID
            Me.HasStock = HasStock
            Me.IsActive = IsActive
            Me.IsAgency = IsAgency
            Me.IsAgencyOrVindies = IsAgencyOrVindies
            Me.IsBiodynamic = IsBiodynamic
            Me.IsFineWine = IsFineWine
            Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
            Me.IsNotSelection = IsNotSelection
            Me.IsOrganic = IsOrganic
            Me.IsPending = IsPending
            Me.IsSparkling = IsSparkling
            Me.IsVegan = IsVegan
            Me.IsVegetarian = IsVegetarian
            Me.IsVindies = IsVindies
            Me.IsWebAlways = IsWebAlways
            Me.IsWebBonded = IsWebBonded
            Me.IsWebDutyPaid = IsWebDutyPaid
            Me.IsWebIfStock = IsWebIfStock
            Me.ProducerID = ProducerID
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductSubCategoryID = ProductSubCategoryID
            Me.ProductTagID = ProductTagID
            Me.ProductTypeID = ProductTypeID
            Me.ProductVarietyID = ProductVarietyID
            Me.SearchRegionID = SearchRegionID
            Me.SupplierID = SupplierID
            Me.Vintage = Vintage
        End Sub

#End Region ' Constructors

#Region "Methods"

        ''' <summary>
        ''' Returns a new item whose MasterData is the subset of this item's MasterData that matches
        ''' the given criteria; the filtering runs over the rows already held, with no database
        ''' access in this method. The 25 arguments cover every criterion except AddedDateFrom,
        ''' DBSearchText, ProductTagID, ProductVarietyID, SearchRegionID and SupplierID, which keep
        ''' this item's values and are not tested by the filter.
        ''' </summary>
        Public Function ApplyLinq( _
           ByVal ColourID As Integer?, _
           ByVal ExciseCodeID As Integer?, _
           ByVal HasStock As Boolean, _
           ByVal IsActive As Boolean, _
           ByVal IsAgency As Boolean, _
           ByVal IsAgencyOrVindies As Boolean, _
           ByVal IsBiodynamic As Boolean, _
           ByVal IsFineWine As Boolean, _
           ByVal IsNotAgencyAndNotVindies As Boolean, _
           ByVal IsNotSelection As Boolean, _
           ByVal IsOrganic As Boolean, _
           ByVal IsPending As Boolean, _
           ByVal IsSparkling As Boolean, _
           ByVal IsVegan As Boolean, _
           ByVal IsVegetarian As Boolean, _
           ByVal IsVindies As Boolean, _
           ByVal IsWebAlways As Boolean, _
           ByVal IsWebBonded As Boolean, _
           ByVal IsWebDutyPaid As Boolean, _
           ByVal IsWebIfStock As Boolean, _
           ByVal ProducerID As Integer?, _
           ByVal ProductCategoryID As Integer?, _
           ByVal ProductSubCategoryID As Integer?, _
           ByVal ProductTypeID As Integer?, _
           ByVal Vintage As Integer?) As CacheItem

            ' Starts from a copy of this item's criteria so that the six criteria not passed in
            ' carry over unchanged.
            Dim result As CacheItem = New CacheItem( _
              Me.AddedDateFrom, Me.DBSearchText, Me.ColourID, Me.ExciseCodeID, Me.HasStock, Me.IsActive, Me.IsAgency, Me.IsAgencyOrVindies, Me.IsBiodynamic, Me.IsFineWine, Me.IsNotAgencyAndNotVindies, Me.IsNotSelection, Me.IsOrganic, Me.IsPending, Me.IsSparkling, Me.IsVegan, Me.IsVegetarian, Me.IsVindies, Me.IsWebAlways, Me.IsWebBonded, Me.IsWebDutyPaid, Me.IsWebIfStock, Me.ProducerID, Me.ProductCategoryID, Me.ProductSubCategoryID, Me.ProductTagID, Me.ProductTypeID, Me.ProductVarietyID, Me.SearchRegionID, Me.SupplierID, Me.Vintage _
            )
            ' The arguments replace this item's values rather than combining with them, so a False
            ' flag argument drops a restriction this item had; the filter below reads only
            ' result's values.
            result.ColourID = ColourID
            result.ExciseCodeID = ExciseCodeID
            result.HasStock = HasStock
            result.IsActive = IsActive
            result.IsAgency = IsAgency
            result.IsAgencyOrVindies = IsAgencyOrVindies
            result.IsBiodynamic = IsBiodynamic
            result.IsFineWine = IsFineWine
            result.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
            result.IsNotSelection = IsNotSelection
            result.IsOrganic = IsOrganic
            result.IsPending = IsPending
            result.IsSparkling = IsSparkling
            result.IsVegan = IsVegan
            result.IsVegetarian = IsVegetarian
            result.IsVindies = IsVindies
            result.IsWebAlways = IsWebAlways
            result.IsWebBonded = IsWebBonded
            result.IsWebDutyPaid = IsWebDutyPaid
            result.IsWebIfStock = IsWebIfStock
            result.ProducerID = ProducerID
            result.ProductCategoryID = ProductCategoryID
            result.ProductSubCategoryID = ProductSubCategoryID
            result.ProductTypeID = ProductTypeID
            result.Vintage = Vintage
            ' Cache identity, expiry and procedure settings come across unchanged, so the derived
            ' item reports the same cache entry and expiry as its source.
            result.CacheItemID = Me.CacheItemID
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName
            result.RootDisplayName = Me.RootDisplayName
            result.IsMaxRows = Me.IsMaxRows

            ' Do the linq filtering
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                ' ToList reads the rows once, inside the Try, before Count and
                ' CopyToDataTable use them.
                Dim filteredQuery As IEnumerable(Of DataRow)

                Try
                    ' Each clause passes when its criterion is unset and otherwise checks the row,
                    ' and the inner If is lazy, so a column is read only for criteria that are
                    ' set. Example: ColourID 3 and IsVegan True with everything else unset keeps
                    ' the rows whose colour column is 3 and whose vegan column is True. For a set
                    ' ID, a null column makes the comparison Nothing and the row is dropped, while
                    ' a null in a Boolean column read through Field(Of Boolean) throws. The
                    ' non-short-circuit And evaluates every clause for each row.
                    filteredQuery = From row As DataRow In Me.MasterData Where _
                           (If(result.ColourID.HasValue = False, True, If(result.ColourID Is Nothing, False, row.Field(Of Integer?)(Fields.COLOURID) = result.ColourID))) And _
                           (If(result.ExciseCodeID.HasValue = False, True, If(result.ExciseCodeID Is Nothing, False, row.Field(Of Integer?)(Fields.EXCISECODEID) = result.ExciseCodeID))) And _
                           (If(result.HasStock = False, True, If(result.HasStock = False, False, row.Field(Of Boolean)(Fields.HASSTOCK)))) And _
                           (If(result.IsActive = False, True, If(result.IsActive = False, False, row.Field(Of Boolean)(Fields.ISACTIVE)))) And _
                           (If(result.IsAgency = False, True, If(result.IsAgency = False, False, row.Field(Of Boolean)(Fields.ISAGENCY)))) And _
                           (If(result.IsAgencyOrVindies = False, True, If(result.IsAgencyOrVindies = False, False, row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES)))) And _
                           (If(result.IsBiodynamic = False, True, If(result.IsBiodynamic = False, False, row.Field(Of Boolean)(Fields.ISBIODYNAMIC)))) And _
                           (If(result.IsFineWine = False, True, If(result.IsFineWine = False, False, row.Field(Of Boolean)(Fields.ISFINEWINE)))) And _
                           (If(result.IsNotAgencyAndNotVindies = False, True, If(result.IsNotAgencyAndNotVindies = False, False, row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES)))) And _
                           (If(result.IsNotSelection = False, True, If(result.IsNotSelection = False, False, row.Field(Of Boolean)(Fields.ISNOTSELECTION)))) And _
                           (If(result.IsOrganic = False, True, If(result.IsOrganic = False, False, row.Field(Of Boolean)(Fields.ISORGANIC)))) And _
                           (If(result.IsPending = False, True, If(result.IsPending = False, False, row.Field(Of Boolean)(Fields.ISPENDING)))) And _
                           (If(result.IsSparkling = False, True, If(result.IsSparkling = False, False, row.Field(Of Boolean)(Fields.ISSPARKLING)))) And _
                           (If(result.IsVegan = False, True, If(result.IsVegan = False, False, row.Field(Of Boolean)(Fields.ISVEGAN)))) And _
                           (If(result.IsVegetarian = False, True, If(result.IsVegetarian = False, False, row.Field(Of Boolean)(Fields.ISVEGETARIAN)))) And _
                           (If(result.IsVindies = False, True, If(result.IsVindies = False, False, row.Field(Of Boolean)(Fields.ISVINDIES)))) And _
                           (If(result.IsWebAlways = False, True, If(result.IsWebAlways = False, False, row.Field(Of Boolean)(Fields.ISWEBALWAYS)))) And _
                           (If(result.IsWebBonded = False, True, If(result.IsWebBonded = False, False, row.Field(Of Boolean)(Fields.ISWEBBONDED)))) And _
                           (If(result.IsWebDutyPaid = False, True, If(result.IsWebDutyPaid = False, False, row.Field(Of Boolean)(Fields.ISWEBDUTYPAID)))) And _
                           (If(result.IsWebIfStock = False, True, If(result.IsWebIfStock = False, False, row.Field(Of Boolean)(Fields.ISWEBIFSTOCK)))) And _
                           (If(result.ProducerID.HasValue = False, True, If(result.ProducerID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCERID) = result.ProducerID))) And _
                           (If(result.ProductCategoryID.HasValue = False, True, If(result.ProductCategoryID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = result.ProductCategoryID))) And _
                           (If(result.ProductSubCategoryID.HasValue = False, True, If(result.ProductSubCategoryID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = result.ProductSubCategoryID))) And _
                           (If(result.ProductTypeID.HasValue = False, True, If(result.ProductTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = result.ProductTypeID))) And _
                           (If(result.Vintage.HasValue = False, True, If(result.Vintage Is Nothing, False, row.Field(Of Integer?)(Fields.VINTAGE) = result.Vintage))) _
                           Select row
                    filteredQuery = filteredQuery.ToList()
                Catch ex As Exception
                    ' Any failure while reading rows, such as a null Boolean column or a column
                    ' missing from MasterData, is rethrown with the original as InnerException and
                    ' a message naming this list.
                    Throw New Exception("Linq filtering exception for Product_FlagList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so zero matches take the Clone path
                ' instead.
                If filteredQuery IsNot Nothing AndAlso filteredQuery.Count > 0 Then
                    ' CopyToDataTable builds a new table with new rows, so the result does not
                    ' share DataRow objects with this item's table.
                    result.MasterData = filteredQuery.CopyToDataTable()
                Else
                    ' Clone copies the schema without any rows, giving callers an empty table with
                    ' the same columns instead of Nothing.
                    result.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Without parameters the whole table, schema and rows, is duplicated, so edits to
                ' the result's table do not reach this item's table.
                result.MasterData = Me.MasterData.Copy()
            End If

            ' The caller receives a separate item; this item's criteria and MasterData are not
            ' modified by this method.
            Return result
        End Function

#End Region ' Methods

    End Class

#End Region ' Cacheitem

End Namespace
