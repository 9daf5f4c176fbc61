' Describes one BrokingBondedStock query: its four optional keys, the stored-procedure parameters
' built from them, and the rows it returned. API.Get caches these items and calls ApplyLinq on the
' chosen one to cut its rows down to the caller's keys. ApplyLinq produces a new item with its own
' table, so the cached table is left unchanged.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BrokingBondedStock
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property BrokingBondedStockID As Integer?
        Public Property ClientID As Integer?
        Public Property LocationID As Integer?
        Public Property ProductID As Integer?

        ''' <summary>
        ''' Builds new parameter objects on every read, one for each key in a fixed order. Keys left
        ''' as Nothing are passed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("BrokingBondedStockID", SqlDbType.Int, ParameterDirection.Input, BrokingBondedStockID))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Holds the same parameters as SQLParameters, in a list of its own.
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

        ''' <summary>
        ''' Sets the four keys that API.Get compares against later requests.
        ''' </summary>
        Public Sub New(BrokingBondedStockID As Integer?,
                       ClientID As Integer?,
                       LocationID As Integer?,
                       ProductID As Integer?)

            Me.BrokingBondedStockID = BrokingBondedStockID
            Me.ClientID = ClientID
            Me.LocationID = LocationID
            Me.ProductID = ProductID

        End Sub

        ''' <summary>
        ''' Returns a copy of this item narrowed to the given keys, where a key given as Nothing
        ''' keeps every row for that column. Example: a cached item holding every row for client 5,
        ''' asked for client 5 and product 9, yields only the rows whose PRODUCTID is 9.
        ''' </summary>
        Public Function ApplyLinq(BrokingBondedStockID As Integer?,
                                  ClientID As Integer?,
                                  LocationID As Integer?,
                                  ProductID As Integer?) As CacheItem

            ' The keys are first copied from this item and then replaced by the requested ones, so
            ' the new item describes the request rather than the cached query.
            Dim item As New CacheItem(Me.BrokingBondedStockID, Me.ClientID, Me.LocationID, Me.ProductID)
            item.BrokingBondedStockID = BrokingBondedStockID
            item.ClientID = ClientID
            item.LocationID = LocationID
            item.ProductID = ProductID
            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim Rows As IEnumerable(Of DataRow)
                Try
                    Rows = MasterData.AsEnumerable.Where(Function(row) (If(item.BrokingBondedStockID IsNot Nothing, item.BrokingBondedStockID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.BROKINGBONDEDSTOCKID) = item.BrokingBondedStockID, True)) AndAlso
                                                                       (If(item.ClientID IsNot Nothing, item.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = item.ClientID, True)) AndAlso
                                                                       (If(item.LocationID IsNot Nothing, item.LocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = item.LocationID, True)) AndAlso
                                                                       (If(item.ProductID IsNot Nothing, item.ProductID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = item.ProductID, True))).Select(Function(row) row)
                    ' ToList forces the filter to run here. A missing or mistyped column therefore
                    ' fails inside this Try and is wrapped with the BrokingBondedStock message.
                    Rows = Rows.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for BrokingBondedStock", ex)
                End Try
                If Rows IsNot Nothing AndAlso Rows.Count > 0 Then
                    item.MasterData = Rows.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so when nothing matches the
                    ' result is a Clone: the same columns and no rows.
                    item.MasterData = MasterData.Clone()
                End If
            Else
                item.MasterData = MasterData.Copy
            End If

            Return item
        End Function

    End Class
End Namespace
