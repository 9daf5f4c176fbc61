' Holds one cached producer list, with the search text and active flag it was loaded with and the
' parameters sent to the stored procedure. ApplyLinq builds a new item from the full MasterData,
' filtered by the caller's active flag, so a cached unfiltered table can answer an active-only
' request. Fields names the result columns; ISACTIVE is the one the filter reads.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Producer_List

  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property DBSearchText As String
    Public Property IsActive As Boolean

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        Return parameters
      End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(DBSearchText As String, IsActive As Boolean)
      MyBase.New()
      Me.DBSearchText = DBSearchText
      Me.IsActive = IsActive
    End Sub

    ''' <summary>
    ''' Copies the cache metadata into a new item that carries the requested IsActive; the cached
    ''' item and its table are left unchanged.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem
      Dim oCacheItem As New CacheItem(Me.DBSearchText, Me.IsActive)
      oCacheItem.IsActive = IsActive
      oCacheItem.CacheItemID = Me.CacheItemID
      oCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      oCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      oCacheItem.ProcName = Me.ProcName
      oCacheItem.RootName = Me.RootName
      oCacheItem.RootDisplayName = Me.RootDisplayName
      oCacheItem.IsMaxRows = Me.IsMaxRows

      'MasterData has the full list, so always apply linq to that so we have the full linq filtered list 
      '(and not just applying new linq to the initial linq filtered list)

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim oEmployeesLinq As IEnumerable(Of DataRow)
        Try
          ' With IsActive False every row passes; with True, only rows whose ISACTIVE column is
          ' True pass. A null in that column makes Field(Of Boolean) throw, and the Catch below
          ' wraps that error.
          oEmployeesLinq = (From row In Me.MasterData
                            Where (oCacheItem.IsActive = False OrElse (oCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                            )
                            Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Producer_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no row matches the result is a
        ' Clone, which has the same columns and no rows.
        If oEmployeesLinq IsNot Nothing AndAlso oEmployeesLinq.Count > 0 Then
          oCacheItem.MasterData = oEmployeesLinq.CopyToDataTable
        Else
          oCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy keeps the rows as well as the schema.
        oCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return oCacheItem
    End Function
  End Class

  Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public SHORTNOTES As String = "SHORTNOTES"
    Public ACTIVEPRODUCTCOUNT As String = "ACTIVEPRODUCTCOUNT"
  End Module
End Namespace
