' Holds one SalesOrderLine_Search request and its result: the search text and three optional IDs.
' The API uses it both as the query description and as the cache entry. SQLParameters turns the
' request into procedure parameters, and ApplyLinq makes the per-caller copy that the API returns.
Namespace DAL.Silos.SalesOrderLine_Search
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property DBSearchText As String
    Public Property ClientID As Integer?
    Public Property SalesOrderLineID As Integer?
    Public Property StockTypeID As Integer?


    ''' <summary>
    ''' Builds a new list on every read, so Get can store one set in Parameters and attach another
    ''' to the command, since a SqlParameter can belong to only one command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            parameters.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            parameters.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
            parameters.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))

            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(parameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(DBSearchText As String, ClientID As Integer?, SalesOrderLineID As Integer?, StockTypeID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.ClientID = ClientID
        Me.SalesOrderLineID = SalesOrderLineID
        Me.StockTypeID = StockTypeID
    End Sub

    ''' <summary>
    ''' Returns a new item, never Me, so the cached MasterData is only read here.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?, SalesOrderLineID As Integer?, StockTypeID As Integer?) As CacheItem
        ' The constructor takes the cached IDs, but the With block overwrites them with the
        ' caller's, so a cached ClientID of Nothing served for ClientID 5 comes back as 5;
        ' DBSearchText stays the cached one.
        Dim fcCacheItem As New CacheItem(DBSearchText, Me.ClientID, Me.SalesOrderLineID, Me.StockTypeID) With {
            .ClientID = ClientID,
            .SalesOrderLineID = SalesOrderLineID,
            .StockTypeID = StockTypeID,
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows}

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            '---
            Dim dataRows As IEnumerable(Of DataRow)
            ' Each ID filter that is Nothing lets every row through; a set ID keeps only rows
            ' whose column of that name equals it, and all three filters must hold.
            Try
                ' ToList runs the query inside this Try.
                dataRows = From row In Me.MasterData
                           Where (fcCacheItem.ClientID Is Nothing OrElse
                                 (fcCacheItem.ClientID IsNot Nothing AndAlso (row.Field(Of Integer?)(Fields.CLIENTID) = fcCacheItem.ClientID))) AndAlso
                                 (fcCacheItem.SalesOrderLineID Is Nothing OrElse
                                 (fcCacheItem.SalesOrderLineID IsNot Nothing AndAlso (row.Field(Of Integer?)(Fields.SALESORDERLINEID) = fcCacheItem.SalesOrderLineID))) AndAlso
                                 (fcCacheItem.StockTypeID Is Nothing OrElse
                                 (fcCacheItem.StockTypeID IsNot Nothing AndAlso (row.Field(Of Integer?)(Fields.STOCKTYPEID) = fcCacheItem.StockTypeID)))
                           Select row
                dataRows = dataRows.ToList()
            Catch ex As Exception
                ' Wraps any row-reading error, such as a missing column or a column of the wrong
                ' type, with the search name.
                Throw New Exception("Linq filtering exception for SalesOrderLine_Search", ex)
            End Try
            '---
            If dataRows IsNot Nothing AndAlso dataRows.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so the no-match case instead clones
                ' the schema with no rows.
                fcCacheItem.MasterData = dataRows.CopyToDataTable
            Else
                fcCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates schema and rows, so the caller still gets a table separate from the
            ' cache.
            fcCacheItem.MasterData = Me.MasterData.Copy
        End If
        '---
        Return fcCacheItem
    End Function
End Class
End Namespace
