' Holds one cached stock target result together with the six filter values that produced it. The
' constructor stores the filters, SQLParameters turns them into procedure parameters, and
' ApplyLinq builds a new item whose table holds only the cached rows matching a requested set of
' location, producer and product filters. CacheExpiry has no members.
Namespace DAL.Silos.StockTarget_List
Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Properties"
    ''' <summary>
    ''' These six values are both the stored procedure arguments and the key that the API matches
    ''' requests against.
    ''' </summary>
    Public Property DBSearchText As String
    Public Property DefaultStockLocationID As Integer?
    Public Property LocationID As Integer?
    Public Property ProducerID As Integer?
    Public Property ProductID As Integer?
    Public Property SupplierID As Integer?
#End Region

#Region "Readonly properties"
    ''' <summary>
    ''' Builds a new list on every read: always six input parameters in the same order, each
    ''' carrying its property value, which may be Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, DBSearchText))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DefaultStockLocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DefaultStockLocationID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, LocationID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProducerID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ProducerID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ProductID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, SupplierID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Copies the SQL parameter list, so it always holds six entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
#End Region

    Sub New()

    End Sub

    Sub New(ByVal DBSearchText As String, ByVal DefaultStockLocationID As Integer?, ByVal LocationID As Integer?, ByVal ProducerID As Integer?, ByVal ProductID As Integer?, ByVal SupplierID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.DefaultStockLocationID = DefaultStockLocationID
        Me.LocationID = LocationID
        Me.ProducerID = ProducerID
        Me.ProductID = ProductID
        Me.SupplierID = SupplierID

    End Sub

    ''' <summary>
    ''' Returns a new item and leaves this one and its table unchanged. The four arguments replace
    ''' the stored filters, while DBSearchText, SupplierID and the identity and expiry fields come
    ''' from this item. MaxRows, QueryTimeout and Parameters are not carried over.
    ''' </summary>
    Public Function ApplyLinq(ByVal DefaultStockLocationID As Integer?, ByVal LocationID As Integer?, ByVal ProducerID As Integer?, ByVal ProductID As Integer?) As Silos.StockTarget_List.CacheItem
        Dim newCacheitem As New CacheItem(Me.DBSearchText, Me.DefaultStockLocationID, Me.LocationID, Me.ProducerID, Me.ProductID, Me.SupplierID)
        newCacheitem.DefaultStockLocationID = DefaultStockLocationID
        newCacheitem.LocationID = LocationID
        newCacheitem.ProducerID = ProducerID
        newCacheitem.ProductID = ProductID
        newCacheitem.CacheItemID = Me.CacheItemID
        newCacheitem.CacheExpiryMins = Me.CacheExpiryMins
        newCacheitem.ExpiryDateTime = Me.ExpiryDateTime
        newCacheitem.ProcName = Me.ProcName
        newCacheitem.RootName = Me.RootName
        newCacheitem.RootDisplayName = Me.RootDisplayName
        newCacheitem.IsMaxRows = Me.IsMaxRows
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A filter left as Nothing keeps every row. A DBNull column reads as Nothing, and
                ' comparing Nothing with a value gives Nothing, which Where treats as False, so
                ' that row is dropped whenever the filter is set. With LocationID 7, only rows
                ' whose LOCATIONID is 7 remain.
                rows = (From row In Me.MasterData
                       Where _
                        (Not newCacheitem.DefaultStockLocationID.HasValue OrElse row.Field(Of Integer?)(Fields.DEFAULTSTOCKLOCATIONID) = newCacheitem.DefaultStockLocationID) AndAlso _
                        (Not newCacheitem.LocationID.HasValue OrElse row.Field(Of Integer?)(Fields.LOCATIONID) = newCacheitem.LocationID) AndAlso _
                        (Not newCacheitem.ProducerID.HasValue OrElse row.Field(Of Integer?)(Fields.PRODUCERID) = newCacheitem.ProducerID) AndAlso _
                        (Not newCacheitem.ProductID.HasValue OrElse row.Field(Of Integer?)(Fields.PRODUCTID) = newCacheitem.ProductID)
                       Select row)
                ' Forces the query to run inside the Try, so a missing or non-integer column
                ' surfaces here as the wrapped exception rather than later.
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for StockTarget_List", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so the empty case
            ' takes the other branch.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                newCacheitem.MasterData = rows.CopyToDataTable
            Else
                ' Clone copies only the columns, giving an empty table with the cached schema.
                newCacheitem.MasterData = Me.MasterData.Clone
            End If
        Else
            newCacheitem.MasterData = Me.MasterData.Copy
        End If

        Return newCacheitem
    End Function

End Class
End Namespace
