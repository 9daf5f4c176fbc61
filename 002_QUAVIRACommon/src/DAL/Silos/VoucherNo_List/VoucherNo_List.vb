' Holds the filter values for one cached voucher list query. It turns them into a list of
' SqlParameter objects, and ApplyLinq builds a new cache item by filtering this item's loaded
' MasterData in memory. The new item keeps this item's cache metadata, and the Fields module
' supplies the column names the filter reads from each row.
Imports System.Data.SqlClient

Namespace DAL.Silos.VoucherNo_List

  Public Class CacheItem

    Inherits DAL.Framework.CacheItem

#Region " ----- Properties ----- "

    ''' <summary>
    ''' In ApplyLinq a Nothing ClientID or VoucherNo places no filter on that column, while the two
    ''' Boolean flags filter only when True.
    ''' </summary>
    Public Property ClientID As Int32?
    Public Property HasValueRemaining As Boolean
    Public Property IsDispatched As Boolean
    Public Property VoucherNo As Int32?
    ''' <summary>
    ''' This value is sent as a SQL parameter but is never tested by the in-memory filter; ApplyLinq
    ''' keeps this item's value unchanged.
    ''' </summary>
    Public Property WooCommerceVoucherNo As String

#End Region

#Region " ----- SQL Parameters ----- "

    ''' <summary>
    ''' Builds a new list on every read, in the fixed order ClientID, HasValueRemaining,
    ''' IsDispatched, VoucherNo, WooCommerceVoucherNo.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)

      Get

        Dim parameters = New List(Of SqlParameter)
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("HasValueRemaining", SqlDbType.Bit, ParameterDirection.Input, HasValueRemaining))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsDispatched", SqlDbType.Bit, ParameterDirection.Input, IsDispatched))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VoucherNo", SqlDbType.Int, ParameterDirection.Input, VoucherNo))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WooCommerceVoucherNo", SqlDbType.VarChar, ParameterDirection.Input, WooCommerceVoucherNo))

        Return parameters

      End Get

    End Property

#End Region

#Region " ----- LINQ Parameters ----- "

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)

      Get

        Dim parameters = New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)

        Return parameters

      End Get

    End Property

#End Region

#Region " ----- Constructors ----- "

    Public Sub New()
    End Sub

    Public Sub New(ClientID As Int32?, HasValueRemaining As Boolean, IsDispatched As Boolean, VoucherNo As Int32?, WooCommerceVoucherNo As String)

      Me.ClientID = ClientID
      Me.HasValueRemaining = HasValueRemaining
      Me.IsDispatched = IsDispatched
      Me.VoucherNo = VoucherNo
      Me.WooCommerceVoucherNo = WooCommerceVoucherNo

    End Sub

#End Region

#Region " ----- Methods ----- "

    ''' <summary>
    ''' Returns a new item that takes its four filter values from the arguments and its WooCommerce
    ''' number and cache metadata from this item; its MasterData is the matching subset of this
    ''' item's table, and this item is not modified.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Int32?, HasValueRemaining As Boolean, IsDispatched As Boolean, VoucherNo As Int32?) As CacheItem

      Dim item = New CacheItem(Me.ClientID, Me.HasValueRemaining, Me.IsDispatched, Me.VoucherNo, Me.WooCommerceVoucherNo)

      item.ClientID = ClientID
      item.HasValueRemaining = HasValueRemaining
      item.IsDispatched = IsDispatched
      item.VoucherNo = VoucherNo
      item.CacheItemID = CacheItemID
      item.CacheExpiryMins = CacheExpiryMins
      item.ExpiryDateTime = ExpiryDateTime
      item.ProcName = ProcName
      item.RootName = RootName
      item.RootDisplayName = RootDisplayName
      item.IsMaxRows = IsMaxRows

      If Not (LinqParameters Is Nothing) AndAlso LinqParameters.Count > 0 Then

        Dim results As IEnumerable(Of DataRow)

        Try

          ' A Nothing or False filter passes every row, and a set value must match. Example:
          ' ClientID 12, HasValueRemaining True, IsDispatched False and VoucherNo Nothing keep
          ' rows with CLIENTID 12 and HASVALUEREMAINING true, whatever their dispatch state or
          ' voucher number.
          results = From row As DataRow In MasterData Where
                    (Not item.ClientID.HasValue OrElse (item.ClientID.HasValue AndAlso row.Field(Of Int32?)(Fields.CLIENTID) = item.ClientID)) AndAlso
                    (Not item.HasValueRemaining OrElse (item.HasValueRemaining AndAlso row.Field(Of Boolean)(Fields.HASVALUEREMAINING) = True)) AndAlso
                    (Not item.IsDispatched OrElse (item.IsDispatched AndAlso row.Field(Of Boolean)(Fields.ISDISPATCHED) = True)) AndAlso
                    (Not item.VoucherNo.HasValue OrElse (item.VoucherNo.HasValue AndAlso row.Field(Of Int32?)(Fields.VOUCHERNO) = item.VoucherNo))
                    Select row
          ' The query runs lazily, so forcing it here keeps errors inside the Try, where they are
          ' wrapped with this silo's name; examples are a missing column or a DBNull read as
          ' Boolean.
          results = results.ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for VoucherNo_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches the item gets an
        ' empty clone that keeps the source columns.
        If Not (results Is Nothing) AndAlso results.Count > 0 Then
          item.MasterData = results.CopyToDataTable()
        Else
          item.MasterData = MasterData.Clone()
        End If

      Else

        item.MasterData = MasterData.Copy()

      End If

      Return item

    End Function

#End Region

  End Class

  ''' <summary>
  ''' Column names read by row.Field in ApplyLinq; Field throws if the table lacks the named column.
  ''' </summary>
  Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public HASVALUEREMAINING As String = "HASVALUEREMAINING"
    Public ISDISPATCHED As String = "ISDISPATCHED"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public SALESORDERID As String = "SALESORDERID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public VALUEREMAINING As String = "VALUEREMAINING"
    Public VOUCHERNO As String = "VOUCHERNO"
    Public VOUCHERNOTEXT As String = "VOUCHERNOTEXT"
    Public VOUCHERVALUE As String = "VOUCHERVALUE"
    Public WOOCOMMERCEVOUCHERNO As String = "WOOCOMMERCEVOUCHERNO"

  End Module

End Namespace
