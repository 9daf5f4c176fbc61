' Holds one cached set of supplier-quote rows together with the five filter values that produced
' or narrow it. SQLParameters turns those values into stored-procedure input parameters. ApplyLinq
' builds a new item from one that is already loaded by filtering its MasterData rows in memory,
' with no new query. The new item takes the cache metadata of the source item and its filter
' values from the arguments. It always gets its own DataTable, so changes to it leave the source
' table untouched.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SupplierQuote
Public Class CacheItem : Inherits Framework.CacheItem

    Public Property CurrencyID As Integer?
    Public Property IsActive As Boolean
    Public Property StockTypeID As Integer?
    Public Property SupplierID As Integer?
    Public Property SupplierQuoteID As Integer?

    ''' <summary>
    ''' Built anew on each read, in the fixed order CurrencyID, IsActive, StockTypeID, SupplierID,
    ''' SupplierQuoteID; a filter value of Nothing is handed to CreateParameter as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            parameters.Add(ParameterHelper.CreateParameter("SupplierQuoteID", SqlDbType.Int, ParameterDirection.Input, SupplierQuoteID))

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' A new list holding the same five parameters as SQLParameters, so a caller can change it
    ''' without affecting any other read.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(CurrencyID As Integer?,
                   IsActive As Boolean,
                   StockTypeID As Integer?,
                   SupplierID As Integer?,
                   SupplierQuoteID As Integer?)
        Me.CurrencyID = CurrencyID
        Me.IsActive = IsActive
        Me.StockTypeID = StockTypeID
        Me.SupplierID = SupplierID
        Me.SupplierQuoteID = SupplierQuoteID
    End Sub

    ''' <summary>
    ''' The arguments, not this item's values, become the filters. A Nothing ID or an IsActive of
    ''' False puts no limit on that column. Example: CurrencyID 3, IsActive True and the rest
    ''' Nothing keep only rows whose CURRENCYID is 3 and whose ISACTIVE is True.
    ''' </summary>
    Public Overloads Function ApplyLinq(CurrencyID As Integer?,
                                        IsActive As Boolean,
                                        StockTypeID As Integer?,
                                        SupplierID As Integer?,
                                        SupplierQuoteID As Integer?) As CacheItem
        Dim Result As New CacheItem(Me.CurrencyID, Me.IsActive, Me.StockTypeID, Me.SupplierID, Me.SupplierQuoteID)
        Result.CurrencyID = CurrencyID
        Result.IsActive = IsActive
        Result.StockTypeID = StockTypeID
        Result.SupplierID = SupplierID
        Result.SupplierQuoteID = SupplierQuoteID
        Result.CacheItemID = CacheItemID
        Result.CacheExpiryMins = CacheExpiryMins
        Result.ExpiryDateTime = ExpiryDateTime
        Result.ProcName = ProcName
        Result.RootName = RootName
        Result.RootDisplayName = RootDisplayName
        Result.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim FilteredDataTable As IEnumerable(Of DataRow)
            Try
                FilteredDataTable = MasterData.AsEnumerable.Where(Function(row)
                                                                      Return (Not Result.CurrencyID.HasValue OrElse (Result.CurrencyID.HasValue AndAlso row.Field(Of Integer?)(Fields.CURRENCYID) = Result.CurrencyID)) AndAlso
                                                                             (Not Result.IsActive OrElse (Result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = Result.IsActive)) AndAlso
                                                                             (Not Result.StockTypeID.HasValue OrElse (Result.StockTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.STOCKTYPEID) = Result.StockTypeID)) AndAlso
                                                                             (Not Result.SupplierID.HasValue OrElse (Result.SupplierID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = Result.SupplierID)) AndAlso
                                                                             (Not Result.SupplierQuoteID.HasValue OrElse (Result.SupplierQuoteID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERQUOTEID) = Result.SupplierQuoteID))
                                                                  End Function).Select(Function(row) row)
                ' Forces the deferred Where to run inside the Try, so a missing column or a bad
                ' cast while reading rows is wrapped as a SupplierQuote filtering exception.
                FilteredDataTable = FilteredDataTable.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SupplierQuote", ex)
            End Try
            If FilteredDataTable IsNot Nothing AndAlso FilteredDataTable.Count > 0 Then
                Result.MasterData = FilteredDataTable.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' gets a clone with the same columns and no rows.
                Result.MasterData = MasterData.Clone
            End If
        Else
            Result.MasterData = MasterData.Copy
        End If
        Return Result
    End Function

End Class
End Namespace
