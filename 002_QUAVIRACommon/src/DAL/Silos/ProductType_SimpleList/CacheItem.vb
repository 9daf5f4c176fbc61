' Holds one cached result set for the product type simple list, keyed by the IsNotSelection flag,
' on top of the framework CacheItem. SQLParameters sends the flag to the stored procedure as a
' bit. ApplyLinq builds a new item that carries the cached metadata plus a fresh filtered table.
' With False every row is kept. With True only rows whose ISNOTSELECTION column is True remain, so
' a True request can be served from a table that was cached under False.
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Code
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos.ProductType_SimpleList

Namespace DAL.Silos.ProductType_SimpleList
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

  Public Overloads Property IsNotSelection As Boolean

  Public Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.Add(ParameterHelper.CreateParameter("IsNotSelection", SqlDbType.Bit, ParameterDirection.Input, IsNotSelection))
      Return parameters
    End Get
  End Property

  Public Overloads ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      ' Copies the one SQL parameter, so the count is one and the filtering branch below always
      ' runs.
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(
   IsNotSelection As Boolean)

    Me.IsNotSelection = IsNotSelection

  End Sub

#Region " LINQ Runtime API "

  Public Overloads Function ApplyLinq(
   IsNotSelection As Boolean) As CacheItem

    Dim newcacheItem As CacheItem

    newcacheItem = New CacheItem(Me.IsNotSelection)
    newcacheItem.IsNotSelection = IsNotSelection 'second ID is original search key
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

        ' Field(Of Boolean) throws on a DBNull value, and the Catch wraps that error with the silo
        ' name.
        rows = MasterData.AsEnumerable.Where(Function(row) (Not newcacheItem.IsNotSelection _
     OrElse (newcacheItem.IsNotSelection _
     AndAlso row.Field(Of Boolean)(Fields.ISNOTSELECTION)))).Select(Function(row) row)
        rows = rows.ToList()

      Catch ex As Exception
        Throw New Exception("Linq filtering exception for ProductType_SimpleList", ex)

      End Try

      If Not rows Is Nothing AndAlso rows.Count > 0 Then
        newcacheItem.MasterData = rows.CopyToDataTable
      Else
        ' When no rows match, this gives an empty table with the same columns, because
        ' CopyToDataTable rejects an empty sequence.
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
