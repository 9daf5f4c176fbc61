Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockSaleSummary_Search

    ''' <summary>
    ''' A cached item holds the master rows for its arguments. ApplyLinq derives a filtered copy of
    ''' it for each request.
    ''' </summary>
    Public Class CacheItem : Inherits Framework.CacheItem

        Public Property DBSearchText As String
        Public Property ClientID As Integer?
        Public Property LocationID As Integer?
        Public Property ProductID As Integer?
        Public Property SalesOrderLineID As Integer?

        ''' <summary>
        ''' Gets the Master Data SQL Parameters
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Each read builds a new list from the current property values. The names must
                ' match the procedure's parameter names.
                Dim parameters As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText),
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
                    ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID),
                    ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderLineID)
                   }
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Gets all the LINQ SQL Parameters
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Parameterised Constructor
        ''' </summary>
        ''' <param name="DBSearchText"></param>
        ''' <param name="ClientID"></param>
        ''' <param name="LocationID"></param>
        ''' <param name="ProductID"></param>
        ''' <param name="SalesOrderLineID"></param>
        Public Sub New(DBSearchText As String, ClientID As Integer?, LocationID As Integer?, ProductID As Integer?, SalesOrderLineID As Integer?)
            ' A null criterion means the procedure is not restricted by that value.
            MyBase.New()
            Me.DBSearchText = DBSearchText
            Me.ClientID = ClientID
            Me.LocationID = LocationID
            Me.ProductID = ProductID
            Me.SalesOrderLineID = SalesOrderLineID
        End Sub

        ''' <summary>
        ''' Creates a filtered cache item from a master cache item
        ''' </summary>
        Public Function ApplyLinq(ClientID As Integer?, LocationID As Integer?, ProductID As Integer?, SalesOrderLineID As Integer?) As CacheItem

            ' Create New CacheItem based on Master Data Criteria
            Dim cacheItem As New CacheItem(DBSearchText, Me.ClientID, Me.LocationID, Me.ProductID, Me.SalesOrderLineID) With {
                .ClientID = ClientID,
                .LocationID = LocationID,
                .ProductID = ProductID,
                .SalesOrderLineID = SalesOrderLineID}

            ' Copy properties from Master Data Cache Item to Display Data
            cacheItem.CacheItemID = Me.CacheItemID
            ' Expiry is copied from the master, so the result reports when its source leaves the
            ' cache.
            cacheItem.CacheExpiryMins = Me.CacheExpiryMins
            cacheItem.ExpiryDateTime = Me.ExpiryDateTime
            cacheItem.ProcName = Me.ProcName
            cacheItem.RootName = Me.RootName
            cacheItem.RootDisplayName = Me.RootDisplayName
            ' Carried over so the caller sees that the filtered rows came from a capped set.
            cacheItem.IsMaxRows = Me.IsMaxRows

            ' Set LINQ Parameters
            If LinqParameters IsNot Nothing AndAlso
                LinqParameters.Count > 0 Then
                Dim ROWS As IEnumerable(Of DataRow)

                ' A null criterion matches every row. A row whose column is NULL never matches a
                ' set criterion, because the nullable comparison yields Nothing, which Where
                ' treats as false.
                Try

                    ' Apply Filter
                    ROWS = From row In Me.MasterData Where
                           (((cacheItem.ClientID Is Nothing OrElse (row.Field(Of Integer?)(Fields.CLIENTID) = cacheItem.ClientID))) AndAlso
                            ((cacheItem.LocationID Is Nothing OrElse (row.Field(Of Integer?)(Fields.LOCATIONID) = cacheItem.LocationID))) AndAlso
                            ((cacheItem.ProductID Is Nothing OrElse (row.Field(Of Integer?)(Fields.PRODUCTID) = cacheItem.ProductID))) AndAlso
                            ((cacheItem.SalesOrderLineID Is Nothing OrElse (row.Field(Of Integer?)(Fields.SALESORDERLINEID) = cacheItem.SalesOrderLineID)))) Select row
                    ROWS = ROWS.ToList()

                Catch ex As Exception

                    ' If there is an error with the filter (bad parameter value, no records)
                    ' throw new exception
                    Throw New Exception("Linq filtering exception for BondedStockSaleSummary_Search", ex)

                End Try

                ' Copy the filtered rows into the MasterData property
                If ROWS IsNot Nothing AndAlso ROWS.Count > 0 Then
                    ' CopyToDataTable requires at least one row. With zero matches, Clone keeps
                    ' the columns but no rows, so callers still get the schema.
                    cacheItem.MasterData = ROWS.CopyToDataTable
                Else
                    cacheItem.MasterData = Me.MasterData.Clone
                End If

            Else

                ' Copy all Master Data Rows into the Filtered Data
                cacheItem.MasterData = Me.MasterData.Copy()

            End If

            ' Return the Cache Item
            Return cacheItem

        End Function

    End Class

End Namespace
