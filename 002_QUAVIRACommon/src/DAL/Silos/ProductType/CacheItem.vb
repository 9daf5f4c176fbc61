' Holds one cached result set for product types, keyed by a nullable ProductTypeID, on top of the
' framework CacheItem. SQLParameters turns the key into the stored procedure input. ApplyLinq
' turns a cached item into a new one that shares its metadata but holds its own table, so the
' returned item never shares the cached MasterData. For example, ApplyLinq(5) keeps the rows whose
' PRODUCTTYPEID is 5, while ApplyLinq(Nothing) keeps every row.
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Code
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos.ProductType

Namespace DAL.Silos.ProductType
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

  Public Overloads Property ProductTypeID As Int32?

  Public Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
      Return parameters
    End Get
  End Property

  Public Overloads ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      ' Holds the same single parameter, so the count is one and ApplyLinq always takes its
      ' filtering branch.
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(
   ProductTypeID As Int32?)

    Me.ProductTypeID = ProductTypeID

  End Sub

#Region " LINQ Runtime API "

  Public Overloads Function ApplyLinq(
   ProductTypeID As Int32?) As CacheItem

    Dim newcacheItem As CacheItem

    ' The constructor's key is replaced on the next line, so the returned key and the filter value
    ' come from the argument, not from this cached item.
    newcacheItem = New CacheItem(Me.ProductTypeID)
    newcacheItem.ProductTypeID = ProductTypeID 'second ID is original search key
    newcacheItem.CacheItemID = CacheItemID
    newcacheItem.CacheExpiryMins = CacheExpiryMins
    newcacheItem.ExpiryDateTime = ExpiryDateTime
    newcacheItem.ProcName = ProcName
    newcacheItem.RootName = RootName
    newcacheItem.RootDisplayName = RootDisplayName
    newcacheItem.IsMaxRows = IsMaxRows

    If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

      '***************************************
      'Edit / add LINQ Query here
      '***************************************

      Dim rows As IEnumerable(Of DataRow)
      Try

        ' Nothing keeps every row. ToList runs the row reads inside this Try.
        rows = MasterData.AsEnumerable.Where(Function(row) (Nothing Is newcacheItem.ProductTypeID OrElse
    (row.Field(Of Int32?)(Fields.PRODUCTTYPEID) = newcacheItem.ProductTypeID)) _
   ).Select(Function(row) row)
        rows = rows.ToList()

      Catch ex As Exception
        Throw New Exception("Linq filtering exception for ProductType", ex)

      End Try

      ' CopyToDataTable throws on an empty sequence, so when nothing matches the result falls back
      ' to Clone, which has the same columns and no rows.
      If Not rows Is Nothing AndAlso rows.Count > 0 Then
        newcacheItem.MasterData = rows.CopyToDataTable
      Else
        newcacheItem.MasterData = MasterData.Clone
      End If

    Else
      newcacheItem.MasterData = MasterData.Copy
    End If

    Return newcacheItem

  End Function

#End Region

End Class
End Namespace
