' Holds the four filter values for the locations-by-stock-type stored procedure and turns them
' into SQL input parameters. ApplyLinq derives a new cache item from a cached one. It copies the
' cache metadata and keeps only the MasterData rows that the requested active flag allows.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.Location_ByStockType

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Property InBondDelivery As Boolean
    Property StockTypeID As Integer?
    Property IsActive As Boolean
    Property CanDutyPaidDispatchFromBond As Boolean
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)()
        ' All four parameters are always added, so SQLParameters, and therefore LinqParameters,
        ' always has four entries.
        parameters.Add(ParameterHelper.CreateParameter("InBondDelivery", SqlDbType.Bit, ParameterDirection.Input, InBondDelivery))
        parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
        parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        parameters.Add(ParameterHelper.CreateParameter("CanDutyPaidDispatchFromBond", SqlDbType.Bit, ParameterDirection.Input, CanDutyPaidDispatchFromBond))
        Return parameters
      End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)()
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(InBondDelivery As Boolean, StockTypeID As Integer?, IsActive As Boolean, CanDutyPaidDispatchFromBond As Boolean)
      Me.InBondDelivery = InBondDelivery
      Me.StockTypeID = StockTypeID
      Me.IsActive = IsActive
      Me.CanDutyPaidDispatchFromBond = CanDutyPaidDispatchFromBond
    End Sub
#Region "Cache Filtering"
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem

      ' The With block runs after the constructor, so the copy carries the requested IsActive
      ' rather than this item's own flag.
      Dim lci As CacheItem = New CacheItem(Me.InBondDelivery, Me.StockTypeID, Me.IsActive, Me.CanDutyPaidDispatchFromBond) With {.IsActive = IsActive, .CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' When the requested IsActive is False every row passes; when True only rows whose
          ' ISACTIVE column is True survive, and a DBNull there makes Field(Of Boolean) throw.
          rows = From row In Me.MasterData Where (Not lci.IsActive OrElse (lci.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) Select row
          ' ToList runs the deferred query inside the Try, so row read errors surface here and get
          ' wrapped.
          rows = rows.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Location_ByStockType", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so a filter that keeps nothing falls back
        ' to Clone, which gives the same columns with no rows.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          lci.MasterData = rows.CopyToDataTable()
        Else
          lci.MasterData = Me.MasterData.Clone()
        End If
      Else
        lci.MasterData = Me.MasterData.Copy()
      End If
      Return lci
    End Function
    'KEEP THIS AT BOTTOM OF CLASS
#End Region
  End Class
End Namespace
