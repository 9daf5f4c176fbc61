' Holds the filter values for a supplier price list query, turns them into stored procedure
' parameters, and cuts an already loaded MasterData table down to the rows that match a given set
' of filters. SQLParameters feeds both the database call and LinqParameters. ApplyLinq builds a
' new CacheItem that keeps this item's search text and cache metadata but takes new filter values,
' then fills its MasterData from this item's rows. The Fields module supplies the column names
' that the filtering reads.
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SupplierPrice_List

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Sent to the database as a parameter, but ApplyLinq's row filter never uses it; ApplyLinq
        ''' carries this value over unchanged to the item it returns.
        ''' </summary>
        Public Property DBSearchText As String
        Public Property BatchSize As Integer?
        ''' <summary>
        ''' A plain Boolean, so it has no unset state: ApplyLinq treats False as no filter and True
        ''' as active rows only.
        ''' </summary>
        Public Property IsActive As Boolean
        Public Property ProducerID As Integer?
        Public Property ProductID As Integer?
        Public Property ProductTypeID As Integer?
        Public Property StockTypeID As Integer?
        Public Property SupplierID As Integer?
        Public Property SupplierQuoteID As Integer?

        ''' <summary>
        ''' Built fresh on every read, always with the same nine input parameters in this order; a
        ''' Nothing filter value is handed to ParameterHelper.CreateParameter as it is.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, BatchSize))
                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
                parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                parameters.Add(ParameterHelper.CreateParameter("SupplierQuoteID", SqlDbType.Int, ParameterDirection.Input, SupplierQuoteID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' A new list holding the same parameters as SQLParameters, which rebuilds them on each
        ''' read, so it always has nine entries.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal DBSearchText As String, ByVal BatchSize As Integer?, ByVal IsActive As Boolean, ByVal ProducerID As Integer?, ByVal ProductID As Integer?, ByVal ProductTypeID As Integer?, ByVal StockTypeID As Integer?, ByVal SupplierID As Integer?, ByVal SupplierQuoteID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.BatchSize = BatchSize
            Me.IsActive = IsActive
            Me.ProducerID = ProducerID
            Me.ProductID = ProductID
            Me.ProductTypeID = ProductTypeID
            Me.StockTypeID = StockTypeID
            Me.SupplierID = SupplierID
            Me.SupplierQuoteID = SupplierQuoteID
        End Sub

        ''' <summary>
        ''' Returns a new item and leaves this one unchanged. DBSearchText comes from this item and
        ''' the eight filters from the arguments. ID, expiry, procedure, root names and IsMaxRows
        ''' are copied across, so the result stands in for this item narrowed to the new filters.
        ''' </summary>
        Public Function ApplyLinq(ByVal BatchSize As Integer?, ByVal IsActive As Boolean, ByVal ProducerID As Integer?, ByVal ProductID As Integer?, ByVal ProductTypeID As Integer?, ByVal StockTypeID As Integer?, ByVal SupplierID As Integer?, ByVal SupplierQuoteID As Integer?) As CacheItem
            Dim item As New CacheItem(Me.DBSearchText, Me.BatchSize, Me.IsActive, Me.ProducerID, Me.ProductID, Me.ProductTypeID, Me.StockTypeID, Me.SupplierID, Me.SupplierQuoteID)
            item.BatchSize = BatchSize
            item.IsActive = IsActive
            item.ProducerID = ProducerID
            item.ProductID = ProductID
            item.ProductTypeID = ProductTypeID
            item.StockTypeID = StockTypeID
            item.SupplierID = SupplierID
            item.SupplierQuoteID = SupplierQuoteID
            item.CacheItemID = Me.CacheItemID
            item.CacheExpiryMins = Me.CacheExpiryMins
            item.ExpiryDateTime = Me.ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' Each filter that is Nothing, or IsActive False, yields True and lets every
                    ' row through. A filter that is set keeps only rows whose column equals it; a
                    ' null column gives Nothing from the comparison, which Where treats as no
                    ' match. For example, ProductID 7 with everything else unset and IsActive
                    ' False keeps every row whose PRODUCTID is 7, active or not.
                    Dim results = From row In MasterData Where _
                        (If(item.BatchSize IsNot Nothing, row.Field(Of Integer?)(Fields.BATCHSIZE) = item.BatchSize, True)) AndAlso _
                        (If(item.IsActive = True, row.Field(Of Boolean)(Fields.ISACTIVE) = item.IsActive, True)) AndAlso _
                        (If(item.ProducerID IsNot Nothing, row.Field(Of Integer?)(Fields.PRODUCERID) = item.ProducerID, True)) AndAlso _
                        (If(item.ProductID IsNot Nothing, row.Field(Of Integer?)(Fields.PRODUCTID) = item.ProductID, True)) AndAlso _
                        (If(item.ProductTypeID IsNot Nothing, row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = item.ProductTypeID, True)) AndAlso _
                        (If(item.StockTypeID IsNot Nothing, row.Field(Of Integer?)(Fields.STOCKTYPEID) = item.StockTypeID, True)) AndAlso _
                        (If(item.SupplierID IsNot Nothing, row.Field(Of Integer?)(Fields.SUPPLIERID) = item.SupplierID, True)) AndAlso _
                        (If(item.SupplierQuoteID IsNot Nothing, row.Field(Of Integer?)(Fields.SUPPLIERQUOTEID) = item.SupplierQuoteID, True)) _
                        Select row
                    filteredRows = results
                    ' ToList forces the deferred query to run here, inside the Try. A failure
                    ' while reading rows, such as a column missing from MasterData, is then
                    ' wrapped by the Catch below instead of surfacing later.
                    filteredRows = filteredRows.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for SupplierPrice_List", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches a Clone is
                ' used instead: the same columns with no rows.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    item.MasterData = filteredRows.CopyToDataTable
                Else
                    item.MasterData = MasterData.Clone
                End If
            Else ' return ALL items
                ' Copy takes both the schema and all rows of MasterData.
                item.MasterData = MasterData.Copy
            End If
            Return item
        End Function

    End Class

    ''' <summary>
    ''' Column names of the rows in MasterData. ApplyLinq reads its filter columns through these,
    ''' and callers can use them to read the other columns.
    ''' </summary>
    Public Module Fields
        Public BATCHPRICE As String = "BATCHPRICE"
        Public BATCHSIZE As String = "BATCHSIZE"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public ISACTIVE As String = "ISACTIVE"
        Public PRODUCERID As String = "PRODUCERID"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
        Public STOCKTYPEID As String = "STOCKTYPEID"
        Public STOCKTYPENAME As String = "STOCKTYPENAME"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public SUPPLIERPRICEID As String = "SUPPLIERPRICEID"
        Public SUPPLIERQUOTEID As String = "SUPPLIERQUOTEID"
        Public SUPPLIERQUOTENAME As String = "SUPPLIERQUOTENAME"
    End Module

End Namespace
