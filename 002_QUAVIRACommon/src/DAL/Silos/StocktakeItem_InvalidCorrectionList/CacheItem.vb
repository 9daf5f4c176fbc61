' Holds one request's criteria for the invalid-correction list together with the cached result
' table. It builds the stored-procedure parameters from those criteria and makes filtered copies
' for callers. API.Get sends SQLParameters to the database and stores the item in its cache. It
' then calls ApplyLinq on whichever item it uses, to cut the rows down to the requested product.
Imports System.CodeDom
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.StocktakeItem_InvalidCorrectionList
    Public Class CacheItem
        Inherits Framework.CacheItem


        ''' <summary>
        ''' Nothing means all products, so a cached item without a ProductID can answer a request
        ''' for any single product in its stocktake.
        ''' </summary>
        Public Property ProductID As Integer?
        ''' <summary>
        ''' Never filtered in ApplyLinq, so a cached item is reused only for the same StocktakeID.
        ''' </summary>
        Public Property StocktakeID As Integer?


        ''' <summary>
        ''' Builds a new list on every read, ProductID first and StocktakeID second.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' A copy of SQLParameters, so it always has two entries here.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property


        ''' <summary>
        ''' Leaves both criteria Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ProductID As Integer?, StocktakeID As Integer?)
            Me.ProductID = ProductID
            Me.StocktakeID = StocktakeID
        End Sub


        ''' <summary>
        ''' Called on the reused or newly queried item; the requested ProductID may be narrower than
        ''' the one the item was built for.
        ''' </summary>
        Public Function ApplyLinq(ProductID As Integer?) As CacheItem
            ' ==================================================================
            ' apply Linq to filter MasterData, based on Parameters 
            ' (return a new CacheItem)
            ' ==================================================================

            ' ----------------------------------------------------------------
            ' set up a result CacheItem that is cloned as much as required
            ' ----------------------------------------------------------------
            Dim result As New CacheItem(Me.ProductID, StocktakeID)
            ' The requested ProductID replaces the cached one, while StocktakeID stays as cached
            ' because reuse required it to match. CacheItemID and ExpiryDateTime carry over, so
            ' the copy still points at its cache entry.
            With result
                .ProductID = ProductID
                .CacheItemID = CacheItemID
                .CacheExpiryMins = CacheExpiryMins
                .ExpiryDateTime = ExpiryDateTime
                .ProcName = ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = IsMaxRows
            End With

            If LinqParameters IsNot Nothing AndAlso
                    LinqParameters.Count > 0 Then

                ' ----------------------------------------------------------------
                ' apply Linq filters for the required overload
                ' ----------------------------------------------------------------
                Dim rowCollection As IEnumerable(Of DataRow)
                Try
                    rowCollection = MasterData.AsEnumerable _
                        .Where(Function(row)
                                   ' Nothing keeps every row; otherwise, for example, a request
                                   ' for 12 keeps only rows whose PRODUCTID is 12.
                                   Return (result.ProductID Is Nothing OrElse (result.ProductID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = result.ProductID))
                               End Function) _
                        .Select(Function(row) row)
                    ' ToList forces the deferred query to run inside this Try, so filter errors
                    ' get the wrapping message instead of surfacing later at Count or
                    ' CopyToDataTable.
                    rowCollection = rowCollection.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for StocktakeItem_InvalidCorrectionList", ex)
                End Try

                ' ----------------------------------------------------------------
                ' apply filtered resultset to result MasterData
                ' ----------------------------------------------------------------
                If rowCollection IsNot Nothing AndAlso
                        rowCollection.Count > 0 Then
                    ' Reached only with at least one row, as CopyToDataTable throws on an empty
                    ' sequence.
                    result.MasterData = rowCollection.CopyToDataTable
                Else
                    ' No matching rows gives an empty table with the original columns.
                    result.MasterData = MasterData.Clone
                End If
            Else
                ' Copy gives the caller its own table rather than the cached one.
                result.MasterData = MasterData.Copy
            End If

            Return result
        End Function

    End Class
End Namespace
