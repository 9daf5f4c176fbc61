' Holds the search arguments and fetched rows for one cached client balance list, inheriting
' MasterData, CacheItemID and the expiry fields from the framework cache item. SQLParameters turns
' the eleven properties into stored-procedure arguments. ApplyLinq takes an already filled item
' and new values for seven of the filters and returns a separate item. That item's MasterData
' holds only the rows of this item's table that pass those filters, so narrowing a cached result
' needs no further fetch.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientReceipt_BalanceList
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

  ' Property holders for parameters
  Public Property DBSearchText As String
  Public Property LastUnallocatedInvoiceDateFrom As Date?
  Public Property LastUnallocatedInvoiceDateTo As Date?
  Public Property AccountManagerUID As Integer?
  Public Property ClientTypeID As Integer?
  Public Property FilterDirectDebitScheduleTypeID As Integer?
  Public Property IsActive As Boolean
  Public Property IsNotReconciled As Boolean
  Public Property IsNotWWAgency As Boolean
  Public Property IsWWAgency As Boolean
  Public Property LastSaleLocationID As Integer?

  ''' <summary>
  ''' Rebuilt on every read in a fixed order, one entry per property. Nullable properties are handed
  ''' to ParameterHelper as they stand, so Nothing reaches the helper unchanged.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
      parameters.Add(ParameterHelper.CreateParameter("LastUnallocatedInvoiceDateFrom", SqlDbType.Date, ParameterDirection.Input, Me.LastUnallocatedInvoiceDateFrom))
      parameters.Add(ParameterHelper.CreateParameter("LastUnallocatedInvoiceDateTo", SqlDbType.Date, ParameterDirection.Input, Me.LastUnallocatedInvoiceDateTo))
      parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, Me.AccountManagerUID))
      parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ClientTypeID))
      parameters.Add(ParameterHelper.CreateParameter("FilterDirectDebitScheduleTypeID", SqlDbType.Int, ParameterDirection.Input, Me.FilterDirectDebitScheduleTypeID))
      parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
      parameters.Add(ParameterHelper.CreateParameter("IsNotReconciled", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotReconciled))
      parameters.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotWWAgency))
      parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsWWAgency))
      parameters.Add(ParameterHelper.CreateParameter("LastSaleLocationID", SqlDbType.Int, ParameterDirection.Input, Me.LastSaleLocationID))
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      ' A new list filled from a fresh SQLParameters call, so changing it never alters the
      ' parameters built for the stored procedure.
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(Me.SQLParameters)
      Return parameters
    End Get
  End Property

#Region "Constructors"

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Sets all eleven argument properties in declaration order. ApplyLinq uses it to clone an item
  ''' before overriding the filters.
  ''' </summary>
  Public Sub New(DBSearchText As String, LastUnallocatedInvoiceDateFrom As Date?, LastUnallocatedInvoiceDateTo As Date?, AccountManagerUID As Integer?, ClientTypeID As Integer?, FilterDirectDebitScheduleTypeID As Integer?, IsActive As Boolean, IsNotReconciled As Boolean, IsNotWWAgency As Boolean, IsWWAgency As Boolean, LastSaleLocationID As Integer?)
    MyBase.New()
    Me.DBSearchText = DBSearchText
    Me.LastUnallocatedInvoiceDateFrom = LastUnallocatedInvoiceDateFrom
    Me.LastUnallocatedInvoiceDateTo = LastUnallocatedInvoiceDateTo
    Me.AccountManagerUID = AccountManagerUID
    Me.ClientTypeID = ClientTypeID
    Me.FilterDirectDebitScheduleTypeID = FilterDirectDebitScheduleTypeID
    Me.IsActive = IsActive
    Me.IsNotReconciled = IsNotReconciled
    Me.IsNotWWAgency = IsNotWWAgency
    Me.IsWWAgency = IsWWAgency
    Me.LastSaleLocationID = LastSaleLocationID
  End Sub
#End Region

#Region "LINQ Filtering"

  ''' <summary>
  ''' Copy the CacheItem and apply LINQ filtering, then return the new CacheItem
  ''' </summary>
  ''' <returns>CacheItem with filtered LINQ populated</returns>
  Public Function ApplyLinq(AccountManagerUID As Integer?, ClientTypeID As Integer?, IsActive As Boolean, IsNotReconciled As Boolean, IsNotWWAgency As Boolean, IsWWAgency As Boolean, LastSaleLocationID As Integer?) As CacheItem

    ' Starts from this item's values, so DBSearchText, the invoice date range and
    ' FilterDirectDebitScheduleTypeID keep what this item holds. The next seven lines then replace
    ' the seven filters passed in.
    Dim item As New CacheItem(Me.DBSearchText, Me.LastUnallocatedInvoiceDateFrom, Me.LastUnallocatedInvoiceDateTo, Me.AccountManagerUID, Me.ClientTypeID, Me.FilterDirectDebitScheduleTypeID, Me.IsActive, Me.IsNotReconciled, Me.IsNotWWAgency, Me.IsWWAgency, Me.LastSaleLocationID)
    item.AccountManagerUID = AccountManagerUID
    item.ClientTypeID = ClientTypeID
    item.IsActive = IsActive
    item.IsNotReconciled = IsNotReconciled
    item.IsNotWWAgency = IsNotWWAgency
    item.IsWWAgency = IsWWAgency
    item.LastSaleLocationID = LastSaleLocationID
    ' Identity, expiry and naming are copied so the filtered item is tied to the same cached
    ' fetch. For example, it keeps the same ExpiryDateTime and IsMaxRows flag.
    item.CacheItemID = Me.CacheItemID
    item.CacheExpiryMins = Me.CacheExpiryMins
    item.ExpiryDateTime = Me.ExpiryDateTime
    item.ProcName = Me.ProcName
    item.RootName = Me.RootName
    item.RootDisplayName = Me.RootDisplayName
    item.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        ' Each nullable filter left as Nothing lets every row through; otherwise the row's column
        ' must equal it. Each Boolean filter left False is ignored, and when True the row's column
        ' must be True. Example: ClientTypeID 3, IsActive True and all other filters off keeps
        ' only rows with CLIENTTYPEID 3 and ISACTIVE True. The query reads MasterData but never
        ' changes it.
        rows = From row In MasterData
               Where (IsNothing(item.AccountManagerUID) OrElse (Not IsNothing(item.AccountManagerUID) AndAlso Not IsNothing(item.AccountManagerUID) AndAlso row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = item.AccountManagerUID)) _
            AndAlso (IsNothing(item.ClientTypeID) OrElse (Not IsNothing(item.ClientTypeID) AndAlso Not IsNothing(item.ClientTypeID) AndAlso row.Field(Of Integer?)(Fields.CLIENTTYPEID) = item.ClientTypeID)) _
            AndAlso (item.IsActive = False OrElse (item.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = item.IsActive)) _
            AndAlso (item.IsNotReconciled = False OrElse (item.IsNotReconciled = True AndAlso row.Field(Of Boolean)(Fields.ISNOTRECONCILED) = item.IsNotReconciled)) _
            AndAlso (item.IsNotWWAgency = False OrElse (item.IsNotWWAgency = True AndAlso row.Field(Of Boolean)(Fields.ISNOTWWAGENCY) = item.IsNotWWAgency)) _
            AndAlso (item.IsWWAgency = False OrElse (item.IsWWAgency = True AndAlso row.Field(Of Boolean)(Fields.ISWWAGENCY) = item.IsWWAgency)) _
            AndAlso (IsNothing(item.LastSaleLocationID) OrElse (Not IsNothing(item.LastSaleLocationID) AndAlso Not IsNothing(item.LastSaleLocationID) AndAlso row.Field(Of Integer?)(Fields.LASTSALELOCATIONID) = item.LastSaleLocationID))
               Select row
        ' The query is deferred, so ToList forces it to run here, inside the Try. Without this, a
        ' bad column name or a DBNull read through Field(Of Boolean) would throw later, at the
        ' Count check, outside the handler.
        rows = rows.ToList()
      Catch ex As Exception
        ' Wraps any failure in a message naming this silo and keeps the original as
        ' InnerException.
        Throw New Exception("Linq filtering exception for ClientReceipt_BalanceList", ex)
      End Try

      ' CopyToDataTable throws on a sequence with no rows. So when nothing matches, Clone gives an
      ' empty table with the same columns instead.
      If Not rows Is Nothing AndAlso rows.Count > 0 Then
        item.MasterData = rows.CopyToDataTable
      Else
        item.MasterData = Me.MasterData.Clone
      End If
    Else
      ' Copy duplicates both schema and rows, so the new item never shares a table with the cached
      ' one.
      item.MasterData = Me.MasterData.Copy
    End If

    Return item
  End Function

#End Region

End Class
End Namespace
