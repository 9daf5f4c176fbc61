' Holds one ContactLog_List request's filters and the rows loaded for them, turns the filters into
' stored procedure parameters, and derives filtered copies of cached rows. API.Get builds one per
' request, fills MasterData on a cache miss, caches it and then calls ApplyLinq with the caller's
' ID filters. ApplyLinq returns a fresh item that carries the requested filters and its own table,
' so the cached entry's data is not shared with callers. Dates and search text reach only SQL,
' while the six ID filters are applied both in SQL and in memory.
Imports System.Data.SqlClient

Namespace DAL.Silos.ContactLog_List
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  Public Property AddedDateFrom As Date?
  Public Property AddedDateTo As Date?
  Public Property DBSearchText As String

  Public Property AccountManagerUID As Integer?
  Public Property ActionByUID As Integer?
  Public Property AddedByUID As Integer?
  Public Property ClientID As Integer?
  Public Property ContactLogStatusID As Integer?
  Public Property SupplierID As Integer?

  ''' <summary>
  ''' Builds a new list of nine input parameters on every read, one per filter in constructor order,
  ''' and passes Nothing values on to CreateParameter.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      SQLParameters = New List(Of SqlParameter)
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("AddedDateFrom", SqlDbType.Date, ParameterDirection.Input, AddedDateFrom) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("AddedDateTo", SqlDbType.Date, ParameterDirection.Input, AddedDateTo) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("ContactLogStatusID", SqlDbType.Int, ParameterDirection.Input, ContactLogStatusID) _
          )
      SQLParameters.Add( _
            Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID) _
          )
    End Get
  End Property

  ''' <summary>
  ''' Holds the same nine parameters, freshly built, so its Count is always nine.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      LinqParameters = New List(Of SqlParameter)
      LinqParameters.AddRange(SQLParameters)
    End Get
  End Property

  Public Sub New()
  End Sub
  Public Sub New(
    AddedDateFrom As Date?,
    AddedDateTo As Date?,
    DBSearchText As String,
    AccountManagerUID As Integer?,
    ActionByUID As Integer?,
    AddedByUID As Integer?,
    ClientID As Integer?,
    ContactLogStatusID As Integer?,
    SupplierID As Integer?
    )
    Me.AddedDateFrom = AddedDateFrom
    Me.AddedDateTo = AddedDateTo
    Me.DBSearchText = DBSearchText

    Me.AccountManagerUID = AccountManagerUID
    Me.ActionByUID = ActionByUID
    Me.AddedByUID = AddedByUID
    Me.ClientID = ClientID
    Me.ContactLogStatusID = ContactLogStatusID
    Me.SupplierID = SupplierID
  End Sub

  ''' <summary>
  ''' Narrows this entry's rows by the six requested ID filters; a Nothing filter keeps every row.
  ''' Example: an entry loaded with ClientID Nothing, asked for ClientID 5 and no other filter,
  ''' returns only rows whose CLIENTID is 5.
  ''' </summary>
  Public Function ApplyLinq(
    AccountManagerUID As Integer?,
    ActionByUID As Integer?,
    AddedByUID As Integer?,
    ClientID As Integer?,
    ContactLogStatusID As Integer?,
    SupplierID As Integer?
    ) As CacheItem
    Dim CacheItem As New CacheItem(
          AddedDateFrom, AddedDateTo, DBSearchText,
          Me.AccountManagerUID, Me.ActionByUID, Me.AddedByUID, Me.ClientID, Me.ContactLogStatusID, Me.SupplierID
        )

    ' The constructor above took this entry's filters; these lines replace the six ID filters with
    ' the requested ones, which the query below reads.
    CacheItem.AccountManagerUID = AccountManagerUID
    CacheItem.ActionByUID = ActionByUID
    CacheItem.AddedByUID = AddedByUID
    CacheItem.ClientID = ClientID
    CacheItem.ContactLogStatusID = ContactLogStatusID
    CacheItem.SupplierID = SupplierID

    ' Identity, expiry, names and the truncation flag are carried over so callers see the cached
    ' entry's metadata.
    CacheItem.CacheItemID = Me.CacheItemID
    CacheItem.CacheExpiryMins = Me.CacheExpiryMins
    CacheItem.ExpiryDateTime = Me.ExpiryDateTime
    CacheItem.ProcName = Me.ProcName
    CacheItem.RootName = Me.RootName
    CacheItem.RootDisplayName = Me.RootDisplayName
    CacheItem.IsMaxRows = Me.IsMaxRows

    ' --- Apply Linq
    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim result As IEnumerable(Of DataRow)

      Try
        result = _
          (From row In Me.MasterData _
           Where _
               (Not CacheItem.AccountManagerUID.HasValue OrElse row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = CacheItem.AccountManagerUID) AndAlso
               (Not CacheItem.ActionByUID.HasValue OrElse row.Field(Of Integer?)(Fields.ACTIONBYUID) = CacheItem.ActionByUID) AndAlso
               (Not CacheItem.AddedByUID.HasValue OrElse row.Field(Of Integer?)(Fields.ADDEDBYUID) = CacheItem.AddedByUID) AndAlso
               (Not CacheItem.ClientID.HasValue OrElse row.Field(Of Integer?)(Fields.CLIENTID) = CacheItem.ClientID) AndAlso
               (Not CacheItem.ContactLogStatusID.HasValue OrElse row.Field(Of Integer?)(Fields.CONTACTLOGSTATUSID) = CacheItem.ContactLogStatusID) AndAlso
               (Not CacheItem.SupplierID.HasValue OrElse row.Field(Of Integer?)(Fields.SUPPLIERID) = CacheItem.SupplierID)
           Select row
           )
        ' Forces the query to run here, so a missing column or a wrong column type fails inside
        ' the Try and is wrapped.
        result = result.ToList()
      Catch ex As Exception
        Throw New Exception( _
            "Linq filtering exception for ContactLog_List" _
          , ex _
          )
      End Try

      ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is an
      ' empty clone with the same columns.
      If result IsNot Nothing AndAlso result.Count > 0 Then
        CacheItem.MasterData = result.CopyToDataTable
      Else
        CacheItem.MasterData = MyBase.MasterData.Clone
      End If
    Else
      ' Copy keeps both schema and rows in a separate table.
      CacheItem.MasterData = MyBase.MasterData.Copy
    End If

    Return CacheItem
  End Function

End Class
End Namespace
