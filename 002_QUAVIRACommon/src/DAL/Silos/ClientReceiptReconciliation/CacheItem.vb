' Holds the filter criteria for a client receipt reconciliation query and turns them into SQL
' parameters for the stored procedure named in the inherited cache data. ApplyLinq starts from an
' item whose MasterData is already loaded. It returns a new item narrowed in memory by client,
' location, payment method, sales order and agency flags. The cache bookkeeping is carried across
' so the result can stand in for a fresh query. Column names for the in-memory filter come from
' the Fields module.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.ClientReceiptReconciliation
  Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property DateFrom As Date? = Nothing
    Public Property DateTo As Date? = Nothing
    Public Property ClientID As Integer? = Nothing
    Public Property LocationID As Integer? = Nothing
    Public Property PaymentMethodID As Integer? = Nothing
    Public Property SalesOrderID As Integer? = Nothing
    Public Property IsNotWWAgency As Boolean = False
    Public Property IsWWAgency As Boolean = False

    ''' <summary>
    ''' Builds a new list on each read, with one input parameter per criterion in a fixed order.
    ''' Nullable criteria are passed as they stand, so an unset filter goes through as Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
        parameters.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
        parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        parameters.Add(ParameterHelper.CreateParameter("PaymentMethodID", SqlDbType.Int, ParameterDirection.Input, PaymentMethodID))
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        parameters.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsNotWWAgency))
        parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsWWAgency))
        Return parameters
      End Get
    End Property
    ''' <summary>
    ''' Returns a separate list holding the same parameter objects. ApplyLinq uses its count to
    ''' decide whether to filter.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property
    Public Sub New()
      'simple constructor for setting only fields as required
    End Sub
    Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal ClientID As Integer?, ByVal LocationID As Integer?, ByVal PaymentMethodID As Integer?, ByVal SalesOrderID As Integer?, ByVal IsNotWWAgency As Boolean, ByVal IsWWAgency As Boolean)
      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
      Me.ClientID = ClientID
      Me.LocationID = LocationID
      Me.PaymentMethodID = PaymentMethodID
      Me.SalesOrderID = SalesOrderID
      Me.IsNotWWAgency = IsNotWWAgency
      Me.IsWWAgency = IsWWAgency
    End Sub
    ''' <summary>
    ''' The date range is kept from this item, since MasterData was fetched for that range. The six
    ''' given criteria replace this item's own. This item and its MasterData are left unchanged.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal LocationID As Integer?, ByVal PaymentMethodID As Integer?, ByVal SalesOrderID As Integer?, ByVal IsNotWWAgency As Boolean, ByVal IsWWAgency As Boolean) As CacheItem
      Dim newCacheItem As New CacheItem(DateFrom, DateTo, Me.ClientID, Me.LocationID, Me.PaymentMethodID, Me.SalesOrderID, Me.IsNotWWAgency, Me.IsWWAgency)
      newCacheItem.ClientID = ClientID
      newCacheItem.LocationID = LocationID
      newCacheItem.PaymentMethodID = PaymentMethodID
      newCacheItem.SalesOrderID = SalesOrderID
      newCacheItem.IsNotWWAgency = IsNotWWAgency
      newCacheItem.IsWWAgency = IsWWAgency
      ' Carries over identity, expiry, procedure and root details so the narrowed item describes
      ' the same cached query as this one.
      newCacheItem.CacheItemID = Me.CacheItemID
      newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      newCacheItem.ProcName = Me.ProcName
      newCacheItem.RootName = Me.RootName
      newCacheItem.RootDisplayName = Me.RootDisplayName
      newCacheItem.IsMaxRows = Me.IsMaxRows

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' A criterion left as Nothing matches every row, while a set one needs an equal value in
          ' the row's column. The agency flags work differently: False admits every row, and True
          ' keeps only rows whose column is True. Example: with ClientID 12, the other IDs Nothing
          ' and both flags False, only rows with CLIENTID 12 remain.
          rows = (From row In Me.MasterData
                          Where (newCacheItem.ClientID Is Nothing OrElse If(newCacheItem.ClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTID) = newCacheItem.ClientID)) _
                                                                                                                AndAlso (newCacheItem.LocationID Is Nothing OrElse If(newCacheItem.LocationID Is Nothing, False, row.Field(Of Integer?)(Fields.LOCATIONID) = newCacheItem.LocationID)) _
                                                                                                                AndAlso (newCacheItem.PaymentMethodID Is Nothing OrElse If(newCacheItem.PaymentMethodID Is Nothing, False, row.Field(Of Integer?)(Fields.PAYMENTMETHODID) = newCacheItem.PaymentMethodID)) _
                                                                                                                AndAlso (newCacheItem.SalesOrderID Is Nothing OrElse If(newCacheItem.SalesOrderID Is Nothing, False, row.Field(Of Integer?)(Fields.SALESORDERID) = newCacheItem.SalesOrderID)) _
                                                                                                                AndAlso (If(newCacheItem.IsNotWWAgency = True, If(newCacheItem.IsNotWWAgency = True, row.Field(Of Boolean)(Fields.ISNOTWWAGENCY), False), True)) _
                                                                                                                AndAlso (If(newCacheItem.IsWWAgency = True, If(newCacheItem.IsWWAgency = True, row.Field(Of Boolean)(Fields.ISWWAGENCY), False), True))
                          Select row)
          ' ToList forces the deferred query to run here, inside the Try. A failing row read, such
          ' as a null agency column read as Boolean, is then wrapped below rather than surfacing
          ' later.
          rows = rows.ToList()
        Catch ex As Exception
          ' Keeps the original error as the inner exception and adds the silo name.
          Throw New Exception("Linq filtering exception for ClientReceiptReconciliation", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no matches give Clone instead: the
        ' same columns with no rows.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          newCacheItem.MasterData = rows.CopyToDataTable
        Else
          newCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates both schema and rows, so the new item never shares a table with this
        ' one.
        newCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return newCacheItem
    End Function
  End Class
End Namespace
