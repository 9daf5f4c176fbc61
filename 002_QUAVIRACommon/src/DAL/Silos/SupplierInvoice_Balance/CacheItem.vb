' Holds the filter values for one cached supplier balance query and turns them into
' stored-procedure parameters and in-memory row filters. SQLParameters builds the seven input
' parameters from the properties, and LinqParameters returns a new list with the same entries.
' ApplyLinq derives a new item from a loaded one. It keeps the text search and date range, swaps
' in four new filter values, copies the cache metadata, and narrows MasterData to the matching
' rows without querying the database.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SupplierInvoice_Balance
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

  Public Property DBSearchText() As String
  Public Property IsNotReconcilled() As Boolean
  Public Property SupplierID() As Integer?
  Public Property SupplierTypeID() As Integer?
  Public Property IsActive() As Boolean
  Public Property LastUnallocatedPurchaseOrderDateFrom() As Date?
  Public Property LastUnallocatedPurchaseOrderDateTo() As Date?

  ''' <summary>
  ''' Builds a new list on every read, with one input parameter per filter property in a fixed
  ''' order; nullable IDs and dates are handed to ParameterHelper as they are.
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      'Create parameters
      Dim parameters As New List(Of SqlParameter)

      parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
      parameters.Add(ParameterHelper.CreateParameter("IsNotReconcilled", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotReconcilled))
      parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
      parameters.Add(ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierTypeID))
      parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
      parameters.Add(ParameterHelper.CreateParameter("LastUnallocatedPurchaseOrderDateFrom", SqlDbType.Date, ParameterDirection.Input, Me.LastUnallocatedPurchaseOrderDateFrom))
      parameters.Add(ParameterHelper.CreateParameter("LastUnallocatedPurchaseOrderDateTo", SqlDbType.Date, ParameterDirection.Input, Me.LastUnallocatedPurchaseOrderDateTo))
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)

      'Add properties SQLParameters
      parameters.AddRange(Me.SQLParameters)

      Return parameters
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal DBSearchText As String, ByVal IsNotReconcilled As Boolean, ByVal SupplierID As Integer?, ByVal SupplierTypeID As Integer?, ByVal IsActive As Boolean, ByVal LastUnallocatedPurchaseOrderDateFrom As Date?, ByVal LastUnallocatedPurchaseOrderDateTo As Date?)

    Me.DBSearchText = DBSearchText
    Me.IsNotReconcilled = IsNotReconcilled
    Me.SupplierID = SupplierID
    Me.SupplierTypeID = SupplierTypeID
    Me.IsActive = IsActive
    Me.LastUnallocatedPurchaseOrderDateFrom = LastUnallocatedPurchaseOrderDateFrom
    Me.LastUnallocatedPurchaseOrderDateTo = LastUnallocatedPurchaseOrderDateTo

  End Sub

  ''' <summary>
  ''' DBSearchText and the date range are carried over from Me rather than taken as arguments, so
  ''' only the four flag and ID filters can differ from the cached query.
  ''' </summary>
  Public Function ApplyLinq(ByVal IsNotReconcilled As Boolean, ByVal SupplierID As Integer?, ByVal SupplierTypeID As Integer?, ByVal IsActive As Boolean) As CacheItem
    Dim ret As New CacheItem(Me.DBSearchText, Me.IsNotReconcilled, Me.SupplierID, Me.SupplierTypeID, Me.IsActive, Me.LastUnallocatedPurchaseOrderDateFrom, Me.LastUnallocatedPurchaseOrderDateTo)
    ret.IsNotReconcilled = IsNotReconcilled
    ret.SupplierID = SupplierID
    ret.SupplierTypeID = SupplierTypeID
    ret.IsActive = IsActive
    'Populate base class properties
    ret.CacheItemID = Me.CacheItemID
    ret.CacheExpiryMins = Me.CacheExpiryMins
    ret.ExpiryDateTime = Me.ExpiryDateTime
    ret.ProcName = Me.ProcName
    ret.RootName = Me.RootName
    ret.RootDisplayName = Me.RootDisplayName
    ret.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        ' Each clause passes when its filter is off. For example, IsNotReconcilled True,
        ' SupplierID 12, SupplierTypeID Nothing and IsActive False keep only rows with
        ' ISNOTRECONCILLED True and SUPPLIERID 12, of any supplier type and active state.
        rows = From row In Me.MasterData.AsEnumerable()
               Where (Not (ret.IsNotReconcilled = True AndAlso row.Field(Of Boolean)(Fields.ISNOTRECONCILLED) = False)) _
                 AndAlso ((Not (ret.SupplierID IsNot Nothing) OrElse (Not (ret.SupplierID Is Nothing) AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = ret.SupplierID))) _
                 AndAlso ((Not (ret.SupplierTypeID IsNot Nothing) OrElse (Not (ret.SupplierTypeID Is Nothing) AndAlso row.Field(Of Integer?)(Fields.SUPPLIERTYPEID) = ret.SupplierTypeID))) _
                 AndAlso (Not (ret.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = False))
               Select row
        ' ToList runs the query here, inside the Try, so errors raised while reading fields, such
        ' as a missing column, are wrapped with the silo name.
        rows = rows.ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for SupplierInvoice_Balance", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so when nothing matches a Clone is used
      ' instead: the same columns with no rows.
      If rows IsNot Nothing AndAlso rows.Count() > 0 Then
        ret.MasterData = rows.CopyToDataTable()
      Else
        ret.MasterData = Me.MasterData.Clone
      End If
    Else
      ' Copy gives ret its own table with all rows, so later changes to either item's data do not
      ' reach the other.
      ret.MasterData = Me.MasterData.Copy
    End If

    Return ret
  End Function


End Class
End Namespace
