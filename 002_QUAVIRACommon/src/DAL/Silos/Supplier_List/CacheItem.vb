' Holds one cached supplier-list result: the four request values that key it, the stored-procedure
' parameters built from them, and the rows kept in the inherited framework item. API.Get stores
' these entries in its shared collection. On each successful lookup it calls ApplyLinq on the
' chosen entry, which produces a separate item whose rows match the requested filters while the
' cached rows stay untouched.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Supplier_List

  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property DBSearchText As String
    Public Property IsActive As Boolean
    Public Property SupplierTypeID As Integer?
    Public Property CurrencyID As Integer?

    ''' <summary>
    ''' Rebuilds the four procedure inputs from the current property values on each read, so later
    ''' property changes show up in the next list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        parameters.Add(ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.Input, SupplierTypeID))
        parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
        Return parameters
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub

    Public Sub New(DBSearchText As String,
                   IsActive As Boolean,
                   SupplierTypeID As Integer?,
                   CurrencyID As Integer?)
      MyBase.New
      Me.DBSearchText = DBSearchText
      Me.IsActive = IsActive
      Me.SupplierTypeID = SupplierTypeID
      Me.CurrencyID = CurrencyID
    End Sub

    Public Function ApplyLinq(IsActive As Boolean, SupplierTypeID As Integer?, CurrencyID As Integer?) As CacheItem
      ' Cache metadata is copied across, but the filters are replaced by the requested ones.
      ' DBSearchText is kept as it is because a cache match already requires it to be equal.
      Dim newCacheItem As New CacheItem(DBSearchText, Me.IsActive, Me.SupplierTypeID, Me.CurrencyID)
      newCacheItem.IsActive = IsActive
      newCacheItem.SupplierTypeID = SupplierTypeID
      newCacheItem.CurrencyID = CurrencyID
      newCacheItem.CacheItemID = CacheItemID
      newCacheItem.CacheExpiryMins = CacheExpiryMins
      newCacheItem.ExpiryDateTime = ExpiryDateTime
      newCacheItem.ProcName = ProcName
      newCacheItem.RootName = RootName
      newCacheItem.RootDisplayName = RootDisplayName
      newCacheItem.IsMaxRows = IsMaxRows

      'Filter the data using linq.
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim rows As IEnumerable(Of DataRow)

        Try
          ' An IsActive of False or a Nothing ID turns off that filter, and otherwise the row
          ' value must match. For example, (True, 3, Nothing) keeps active rows of supplier type 3
          ' in any currency.
          rows = From row In MasterData
                 Where (newCacheItem.IsActive = False OrElse newCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)) _
                       AndAlso (newCacheItem.SupplierTypeID Is Nothing OrElse newCacheItem.SupplierTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERTYPEID) = newCacheItem.SupplierTypeID) _
                       AndAlso (newCacheItem.CurrencyID Is Nothing OrElse newCacheItem.CurrencyID.HasValue AndAlso row.Field(Of Integer?)(Fields.CURRENCYID) = newCacheItem.CurrencyID)
                 Select row
          ' Forces evaluation here, so errors raised by row.Field, such as a missing column or a
          ' type mismatch, surface inside the Try and get wrapped.
          rows = rows.ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Supplier_List", ex)
        End Try

        'Create the new table from those remaining.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          ' CopyToDataTable throws on an empty sequence, so the empty case takes the branch below
          ' instead.
          newCacheItem.MasterData = rows.CopyToDataTable
        Else
          'Cloning the table gives us a table with the same columns but no rows.
          newCacheItem.MasterData = MasterData.Clone()
        End If

      Else
        newCacheItem.MasterData = MasterData.Copy
      End If

      ' Only MasterData is read from this item and nothing in it is changed, so the cached entry
      ' stays reusable for other filters.
      Return newCacheItem
    End Function

  End Class

End Namespace
