Imports QUAVIRA.Common.DAL.Helpers.ParameterHelper

Namespace DAL.Silos.PurchaseOrderStatus

''' <summary>
''' Cache entry for status lookups, keyed on IsUserOption. ApplyLinq derives per-request filtered
''' copies from it.
''' </summary>
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem


#Region " CacheKey Properties "

  ''' <summary>
  ''' Cache key, also sent to the procedure as a bit parameter.
  ''' </summary>
  Public Property IsUserOption As Boolean

#End Region

#Region " Parameters "

  Public ReadOnly Property SQLParameters As List(Of Data.SqlClient.SqlParameter)
    Get
      Dim pp As New List(Of Data.SqlClient.SqlParameter)
      pp.Add(CreateParameter("IsUserOption", SqlDbType.Bit, ParameterDirection.Input, IsUserOption))
      Return pp
    End Get
  End Property

  ''' <summary>
  ''' Always holds one entry, so ApplyLinq always takes the filtering branch and never the plain
  ''' copy.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of Data.SqlClient.SqlParameter)
    Get
      Dim pp As New List(Of Data.SqlClient.SqlParameter)
      pp.AddRange(SQLParameters)
      Return pp
    End Get
  End Property

#End Region

  Public Sub New()
    ' Empty constructor used to create not-constructed object
  End Sub

  Public Sub New(IsUserOption As Boolean)
    Me.IsUserOption = IsUserOption
  End Sub

  ''' <summary>
  ''' Returns a new item holding the rows for the requested option. The cached item is left
  ''' unchanged.
  ''' </summary>
  Public Function ApplyLinq(IsUserOption As Boolean) As CacheItem

    Dim ci As New CacheItem(Me.IsUserOption)

    '---------------------------------------------------------------------------------------------------------
    ' Populate cache key fields on every cache item returned
    '  IsUserOption = IsUserOption        ... replace the Cache Key values with the specific value 
    '---------------------------------------------------------------------------------------------------------
    '

    ci.IsUserOption = IsUserOption

    '-----------------------------------------------------------------------------------------------------------------------
    ' Carry over everything known from the current cache item - to avoid re-executing on DB until cache expired/flushed
    '-----------------------------------------------------------------------------------------------------------------------
    '
    ci.CacheItemID = CacheItemID
    ' QueryTimeout, MaxRows and Parameters are not carried over onto the returned item.
    ci.CacheExpiryMins = CacheExpiryMins
    ci.ExpiryDateTime = ExpiryDateTime
    ci.ProcName = ProcName
    ci.RootName = RootName
    ci.RootDisplayName = RootDisplayName
    ci.IsMaxRows = IsMaxRows

    '-----------------------------------------------------------------------------------------------------------
    ' Process the row-filtering for this cache item, according to the data requirements on this occasion
    '  IF there are no filters, replicate the original cache items, ELSE, filter the base cache in the list
    '-----------------------------------------------------------------------------------------------------------
    '
    If LinqParameters IsNot Nothing AndAlso
        LinqParameters.Count > 0 Then

      Dim qry As IEnumerable(Of DataRow)
      Try
        ' False keeps every row. True keeps only rows whose ISUSEROPTION is True. For example, 10
        ' rows with 3 flagged gives 3 rows.
        qry = (From row In MasterData
               Where (Not ci.IsUserOption _
                      OrElse (ci.IsUserOption AndAlso row.Field(Of Boolean)(Fields.ISUSEROPTION)))
               Select row)
        qry = qry.ToList()

      Catch ex As Exception
        Throw New Exception("Linq filtering exception for PurchaseOrderStatus", ex)

      End Try

      '--------------------------------------------------------------------------------------------------------------------------
      ' Copy the rows that remain, OTHERWISE create an empty copy - to avoid clearing the cache list - return just the DataItem
      '--------------------------------------------------------------------------------------------------------------------------
      '
      If qry IsNot Nothing AndAlso
          qry.Count > 0 Then
        ' CopyToDataTable throws on an empty sequence, hence the count check.
        ci.MasterData = qry.CopyToDataTable
      Else
        ' Same columns, no rows, so callers still get the schema.
        ci.MasterData = MasterData.Clone
      End If

    Else
      ' An independent copy, so changes made by the caller never reach the cached table.
      ci.MasterData = MasterData.Copy

    End If

    Return ci

  End Function

End Class

End Namespace
