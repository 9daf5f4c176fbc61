' Holds one stock-type query: its six filter values, the SQL parameters built from them and the
' rows loaded for them. A cached item loaded with broad filters can serve a narrower request.
' ApplyLinq re-filters its MasterData in memory against the caller's values and returns a new
' item, leaving the cached rows unchanged.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.StockType
Public Class CacheItem
  Inherits Framework.CacheItem

  ''' <summary>
  ''' The parameterless constructor leaves every flag False and StockTypeID Nothing, the same values
  ''' as a call with no filters.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Sub New(IsNotBrokingBonded As Boolean, IsNotDutyOnly As Boolean, IsPurchaseOrder As Boolean, StockTypeID As Integer?, IsNotBondedInBondDelivery As Boolean, IsDutyPaidOrBonded As Boolean)
    Me.IsNotBrokingBonded = IsNotBrokingBonded
    Me.IsNotDutyOnly = IsNotDutyOnly
    Me.IsPurchaseOrder = IsPurchaseOrder
    Me.StockTypeID = StockTypeID
    Me.IsNotBondedInBondDelivery = IsNotBondedInBondDelivery
    Me.IsDutyPaidOrBonded = IsDutyPaidOrBonded
  End Sub

  ''' <summary>
  ''' In ApplyLinq, each True flag keeps only rows whose matching column is True, while a False flag
  ''' places no restriction.
  ''' </summary>
  Public Property IsNotBrokingBonded As Boolean
  Public Property IsNotDutyOnly As Boolean
  Public Property IsPurchaseOrder As Boolean
  ''' <summary>
  ''' Nothing means any stock type, and a value keeps only rows with that ID.
  ''' </summary>
  Public Property StockTypeID As Integer?
  Public Property IsNotBondedInBondDelivery As Boolean
  Public Property IsDutyPaidOrBonded As Boolean

  ''' <summary>
  ''' Builds a new list on each read, with one input parameter per filter named as the stored
  ''' procedure expects. StockTypeID is the only Int and the only one that can be Nothing.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      ' create the parameters to pass to stored procedures, query etc
      ' generally in the order the sql uses them
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotBrokingBonded", SqlDbType.Bit, ParameterDirection.Input, IsNotBrokingBonded))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotDutyOnly", SqlDbType.Bit, ParameterDirection.Input, IsNotDutyOnly))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsPurchaseOrder", SqlDbType.Bit, ParameterDirection.Input, IsPurchaseOrder))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotBondedInBondDelivery", SqlDbType.Bit, ParameterDirection.Input, IsNotBondedInBondDelivery))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsDutyPaidOrBonded", SqlDbType.Bit, ParameterDirection.Input, IsDutyPaidOrBonded))
      Return parameters
    End Get
  End Property

  ''' <summary>
  ''' Copies SQLParameters into its own list, giving ApplyLinq the same six filters that the query
  ''' used.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

  ''' <summary>
  ''' Returns a new item whose rows are this item's MasterData narrowed by the caller's filters. For
  ''' example, a cached item loaded with all flags False and called with IsPurchaseOrder True and
  ''' StockTypeID 5 keeps only rows with ISPURCHASEORDER True and STOCKTYPEID 5.
  ''' </summary>
  Public Function ApplyLinq(IsNotBrokingBonded As Boolean, IsNotDutyOnly As Boolean, IsPurchaseOrder As Boolean, StockTypeID As Integer?, IsNotBondedInBondDelivery As Boolean, IsDutyPaidOrBonded As Boolean) As StockType.CacheItem
    Dim item = New StockType.CacheItem(Me.IsNotBrokingBonded, Me.IsNotDutyOnly, Me.IsPurchaseOrder, Me.StockTypeID, Me.IsNotBondedInBondDelivery, Me.IsDutyPaidOrBonded)
    ' The caller's values replace the copied ones, so the result describes the rows it returns
    ' rather than the broader query that loaded them.
    item.IsNotBrokingBonded = IsNotBrokingBonded
    item.IsNotDutyOnly = IsNotDutyOnly
    item.IsPurchaseOrder = IsPurchaseOrder
    item.StockTypeID = StockTypeID
    item.IsNotBondedInBondDelivery = IsNotBondedInBondDelivery
    item.IsDutyPaidOrBonded = IsDutyPaidOrBonded
    ' Identity, expiry and max-rows state come from the cached item, so the returned copy reports
    ' the same cache entry, and its MasterData is set below.
    item.CacheItemID = CacheItemID
    item.CacheExpiryMins = CacheExpiryMins
    item.ExpiryDateTime = ExpiryDateTime
    item.ProcName = ProcName
    item.RootName = RootName
    item.RootDisplayName = RootDisplayName
    item.IsMaxRows = IsMaxRows
    ' filter the local data if parameters were passed in, otherwise return the full set of data
    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      ' ok now that we have some parameters we can use memory to load from the cache
      Dim data As IEnumerable(Of DataRow)
      ' A DBNull in a Boolean column makes Field throw, and that error is wrapped below with the
      ' silo name.
      Try
        ' ToList reads the rows inside the Try, so field errors are wrapped.
        data = Me.MasterData.AsEnumerable.Where(Function(row) (Not item.IsNotBrokingBonded OrElse (item.IsNotBrokingBonded AndAlso row.Field(Of Boolean)(Fields.ISNOTBROKINGBONDED))) AndAlso
                                                                            (Not item.IsNotDutyOnly OrElse (item.IsNotDutyOnly AndAlso row.Field(Of Boolean)(Fields.ISNOTDUTYONLY))) AndAlso
                                                                            (Not item.IsPurchaseOrder OrElse (item.IsPurchaseOrder AndAlso row.Field(Of Boolean)(Fields.ISPURCHASEORDER))) AndAlso
                                                                        (If(item.StockTypeID Is Nothing, True, (Not item.StockTypeID Is Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTYPEID) = item.StockTypeID))) AndAlso
                                                                            (Not item.IsNotBondedInBondDelivery OrElse (item.IsNotBondedInBondDelivery AndAlso row.Field(Of Boolean)(Fields.ISNOTBONDEDINBONDDELIVERY))) AndAlso
                                                                            (Not item.IsDutyPaidOrBonded OrElse (item.IsDutyPaidOrBonded AndAlso row.Field(Of Boolean)(Fields.ISDUTYPAIDORBONDED))))
        data = data.ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for StockType", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so when no rows match the result is a Clone
      ' with the same columns and zero rows.
      If data IsNot Nothing AndAlso data.Count > 0 Then item.MasterData = data.CopyToDataTable() Else item.MasterData = MasterData.Clone
    Else
      ' Copy duplicates the rows as well as the schema, so the caller can change the result
      ' without altering the cached table.
      item.MasterData = MasterData.Copy()
    End If
    Return item
  End Function

End Class
End Namespace
