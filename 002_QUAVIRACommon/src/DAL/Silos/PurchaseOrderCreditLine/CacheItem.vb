' Holds a cached table of purchase order credit lines together with the two optional keys used to
' fetch it, and turns those keys into stored-procedure parameters. SQLParameters builds two Int
' input parameters from the current key values each time it is read. LinqParameters returns a new
' list holding those same parameters. ApplyLinq derives a new cache item from this one: it copies
' this item's cache settings and filters this item's MasterData rows in memory by the new keys. A
' narrower request can therefore be answered from a table already loaded, without going back to
' the database.
Namespace DAL.Silos.PurchaseOrderCreditLine

Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property PurchaseOrderCreditLineID As Integer?
    Public Property PurchaseOrderID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' A new list is built on every read, so the parameters always match the current
            ' property values; a Nothing key is handed to CreateParameter as it is.
            Dim parameters = New List(Of SqlClient.SqlParameter)
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderCreditLineID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            ' This is a separate list, so a caller can add to it or change it without touching the
            ' list that SQLParameters built.
            Dim parameters = New List(Of SqlClient.SqlParameter)
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

    Sub New()
        MyBase.New()
    End Sub

    Sub New(PurchaseOrderCreditLineID As Integer?, PurchaseOrderID As Integer?)
        MyBase.New()
        Me.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID
        Me.PurchaseOrderID = PurchaseOrderID
    End Sub

    Public Function ApplyLinq(PurchaseOrderCreditLineID As Integer?, PurchaseOrderID As Integer?) As CacheItem
        ' The constructor values are overwritten on the next two lines, so the new item ends up
        ' with the keys passed in. Only the cache settings are taken from this item.
        Dim obj = New CacheItem(Me.PurchaseOrderCreditLineID, Me.PurchaseOrderID)
        obj.PurchaseOrderCreditLineID = PurchaseOrderCreditLineID
        obj.PurchaseOrderID = PurchaseOrderID
        obj.CacheItemID = Me.CacheItemID
        obj.CacheExpiryMins = Me.CacheExpiryMins
        obj.ExpiryDateTime = Me.ExpiryDateTime
        obj.ProcName = Me.ProcName
        obj.RootName = Me.RootName
        obj.RootDisplayName = Me.RootDisplayName
        obj.IsMaxRows = Me.IsMaxRows

        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing key matches every row; otherwise the row's column must equal the key.
                ' For example, keys (Nothing, 7) keep every row whose PurchaseOrderID is 7,
                ' whatever its credit line ID. A row with a null column never matches a
                ' non-Nothing key, because the comparison gives Nothing, which counts as False.
                rows = Me.MasterData.AsEnumerable() _
                   .Where(Function(row) (obj.PurchaseOrderCreditLineID Is Nothing OrElse (obj.PurchaseOrderCreditLineID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERCREDITLINEID) = obj.PurchaseOrderCreditLineID)) _
                                      AndAlso (obj.PurchaseOrderID Is Nothing OrElse (obj.PurchaseOrderID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERID) = obj.PurchaseOrderID))) _
                   .Select(Function(row) row)
                ' Calling ToList inside the Try forces the query to run here, so an error raised
                ' while reading a field is wrapped with the silo name instead of surfacing later.
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for PurchaseOrderCreditLine", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no match yields an empty Clone
            ' with the same columns.
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                obj.MasterData = rows.CopyToDataTable()
            Else
                obj.MasterData = Me.MasterData.Clone
            End If
        Else
            obj.MasterData = Me.MasterData.Copy
        End If

        Return obj
    End Function

End Class

End Namespace
