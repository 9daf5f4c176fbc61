' Describes one cached result set for the client statement list: the filter values passed to its
' stored procedure and the rows that came back. SQLParameters turns the thirteen filter properties
' into input parameters, in the same order the full constructor takes them. ApplyLinq builds a new
' item from this one. It keeps the search text, the date range and the direct debit filter, swaps
' in nine new row-level filters, and narrows the inherited MasterData in memory, so no new
' database call is made. The Fields module supplies the column names that the filter reads from
' each DataRow.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Data
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.ClientStatement_List
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem
  ''' <summary>
  ''' DBSearchText, FromDate, ToDate and FilterDirectDebitScheduleTypeID are only sent to the
  ''' database, and ApplyLinq always carries them over unchanged.
  ''' </summary>
  Public Property DBSearchText As String
  Public Property FromDate As Date?
  Public Property ToDate As Date?
  Public Property ClientID As Integer?
  Public Property ClientTypeID As Integer?
  ''' <summary>
  ''' For the Boolean filters, False means "do not filter" and True keeps only rows whose matching
  ''' column is True. There is no way to ask for rows where the column is False.
  ''' </summary>
  Public Property IsNotSent As Boolean
  Public Property FilterDirectDebitScheduleTypeID As Integer?
  Public Property IsNotWWAgency As Boolean
  Public Property IsWWAgency As Boolean
  Public Property AccountManagerUID As Integer?
  Public Property LastSaleLocationID As Integer?
  Public Property HasPositiveStatementBalance As Boolean
  Public Property HasStatementContact As Boolean
  ''' <summary>
  ''' Each read builds a new list by calling ParameterHelper again, with parameter names that match
  ''' the property names.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
      parameters.Add(ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, Me.FromDate))
      parameters.Add(ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, Me.ToDate))
      parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
      parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ClientTypeID))
      parameters.Add(ParameterHelper.CreateParameter("IsNotSent", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotSent))
      parameters.Add(ParameterHelper.CreateParameter("FilterDirectDebitScheduleTypeID", SqlDbType.Int, ParameterDirection.Input, Me.FilterDirectDebitScheduleTypeID))
      parameters.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotWWAgency))
      parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsWWAgency))
      parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, Me.AccountManagerUID))
      parameters.Add(ParameterHelper.CreateParameter("LastSaleLocationID", SqlDbType.Int, ParameterDirection.Input, Me.LastSaleLocationID))
      parameters.Add(ParameterHelper.CreateParameter("HasPositiveStatementBalance", SqlDbType.Bit, ParameterDirection.Input, Me.HasPositiveStatementBalance))
      parameters.Add(ParameterHelper.CreateParameter("HasStatementContact", SqlDbType.Bit, ParameterDirection.Input, Me.HasStatementContact))
      Return parameters
    End Get
  End Property
  ''' <summary>
  ''' Each read calls SQLParameters again, so the two reads in ApplyLinq's guard build the parameter
  ''' list twice.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(Me.SQLParameters)
      Return parameters
    End Get
  End Property
  Public Sub New()
    MyBase.New()
  End Sub
  ''' <summary>
  ''' ApplyLinq calls this constructor by position, so reordering these arguments would silently
  ''' swap filters between properties.
  ''' </summary>
  Public Sub New(DBSearchText As String, FromDate As Date?, ToDate As Date?, ClientID As Integer?, ClientTypeID As Integer?, IsNotSent As Boolean, FilterDirectDebitScheduleTypeID As Integer?, IsNotWWAgency As Boolean, IsWWAgency As Boolean, AccountManagerUID As Integer?, LastSaleLocationID As Integer?, HasPositiveStatementBalance As Boolean, HasStatementContact As Boolean)
    MyBase.New()
    Me.DBSearchText = DBSearchText
    Me.FromDate = FromDate
    Me.ToDate = ToDate
    Me.ClientID = ClientID
    Me.ClientTypeID = ClientTypeID
    Me.IsNotSent = IsNotSent
    Me.FilterDirectDebitScheduleTypeID = FilterDirectDebitScheduleTypeID
    Me.IsNotWWAgency = IsNotWWAgency
    Me.IsWWAgency = IsWWAgency
    Me.AccountManagerUID = AccountManagerUID
    Me.LastSaleLocationID = LastSaleLocationID
    Me.HasPositiveStatementBalance = HasPositiveStatementBalance
    Me.HasStatementContact = HasStatementContact
  End Sub
  ''' <summary>
  ''' The nine arguments replace the matching filters on the new item. Its rows come only from this
  ''' item's MasterData, so the result can never hold rows that the stored procedure did not already
  ''' return for this item's search text and dates.
  ''' </summary>
  Public Function ApplyLinq(ClientID As Integer?, ClientTypeID As Integer?, IsNotSent As Boolean, IsNotWWAgency As Boolean, IsWWAgency As Boolean, AccountManagerUID As Integer?, LastSaleLocationID As Integer?, HasPositiveStatementBalance As Boolean, HasStatementContact As Boolean) As CacheItem
    ' Start from a full copy of the current filters, then overwrite only the ones that can be
    ' applied in memory.
    Dim _ci As New CacheItem(Me.DBSearchText, Me.FromDate, Me.ToDate, Me.ClientID, Me.ClientTypeID, Me.IsNotSent, Me.FilterDirectDebitScheduleTypeID, Me.IsNotWWAgency, Me.IsWWAgency, Me.AccountManagerUID, Me.LastSaleLocationID, Me.HasPositiveStatementBalance, Me.HasStatementContact)
    _ci.ClientID = ClientID
    _ci.ClientTypeID = ClientTypeID
    _ci.IsNotSent = IsNotSent
    _ci.IsNotWWAgency = IsNotWWAgency
    _ci.IsWWAgency = IsWWAgency
    _ci.AccountManagerUID = AccountManagerUID
    _ci.LastSaleLocationID = LastSaleLocationID
    _ci.HasPositiveStatementBalance = HasPositiveStatementBalance
    _ci.HasStatementContact = HasStatementContact
    ' Carry the cache identity, expiry and source details across, so the filtered item stays tied
    ' to the same cached query.
    _ci.CacheItemID = Me.CacheItemID
    _ci.CacheExpiryMins = Me.CacheExpiryMins
    _ci.ExpiryDateTime = Me.ExpiryDateTime
    _ci.ProcName = Me.ProcName
    _ci.RootName = Me.RootName
    _ci.RootDisplayName = Me.RootDisplayName
    _ci.IsMaxRows = Me.IsMaxRows
    ' SQLParameters adds thirteen entries, so this count is above zero whenever the list is built.
    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        ' A Nothing ID filter passes every row, and a set ID must equal the row's column. A False
        ' flag passes every row, while a True flag needs the column to be True. For example, with
        ' IsNotSent = True and ClientID = 5, a row with CLIENTID 5 and ISNOTSENT False is dropped,
        ' and a row with CLIENTID 5 and ISNOTSENT True is kept.
        rows = From row As DataRow In MasterData Where
                If(_ci.ClientID Is Nothing, True, If(_ci.ClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTID) = _ci.ClientID)) AndAlso
                If(_ci.ClientTypeID Is Nothing, True, If(_ci.ClientTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTTYPEID) = _ci.ClientTypeID)) AndAlso
                If(_ci.IsNotSent AndAlso (Not _ci.IsNotSent OrElse Not row.Field(Of Boolean)(Fields.ISNOTSENT)), False, True) AndAlso
                If(_ci.IsNotWWAgency AndAlso (Not _ci.IsNotWWAgency OrElse Not row.Field(Of Boolean)(Fields.ISNOTWWAGENCY)), False, True) AndAlso
                If(_ci.IsWWAgency AndAlso (Not _ci.IsWWAgency OrElse Not row.Field(Of Boolean)(Fields.ISWWAGENCY)), False, True) AndAlso
                If(_ci.AccountManagerUID Is Nothing, True, If(_ci.AccountManagerUID Is Nothing, False, row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = _ci.AccountManagerUID)) AndAlso
                If(_ci.LastSaleLocationID Is Nothing, True, If(_ci.LastSaleLocationID Is Nothing, False, row.Field(Of Integer?)(Fields.LASTSALELOCATIONID) = _ci.LastSaleLocationID)) AndAlso
                If(_ci.HasPositiveStatementBalance AndAlso (Not _ci.HasPositiveStatementBalance OrElse Not row.Field(Of Boolean)(Fields.HASPOSITIVESTATEMENTBALANCE)), False, True) AndAlso
                If(_ci.HasStatementContact AndAlso (Not _ci.HasStatementContact OrElse Not row.Field(Of Boolean)(Fields.HASSTATEMENTCONTACT)), False, True)
      Select row
        ' ToList runs the deferred query here, inside the Try. Any failure while reading rows,
        ' such as a DBNull in a column read as Boolean, is then caught and wrapped with the silo
        ' name.
        rows = rows.ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for ClientStatement_List", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so an empty match is handled separately.
      If rows IsNot Nothing AndAlso rows.Count > 0 Then
        _ci.MasterData = rows.CopyToDataTable
      Else
        ' Clone copies the schema without any rows, so callers get an empty table with the
        ' expected columns rather than Nothing.
        _ci.MasterData = Me.MasterData.Clone
      End If
    Else : _ci.MasterData = Me.MasterData.Copy
    End If
    Return _ci
  End Function
End Class
''' <summary>
''' These column names must match the names in the stored procedure's result set, because Field(Of
''' T) looks them up by name and throws if a column is missing.
''' </summary>
Public Module Fields
  Public AGE30DAYS As String = "AGE30DAYS"
  Public AGE60DAYS As String = "AGE60DAYS"
  Public AGE90DAYS As String = "AGE90DAYS"
  Public AGECURRENT As String = "AGECURRENT"
  Public AGEOLDERDAYS As String = "AGEOLDERDAYS"
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public CLIENTSTATEMENTID As String = "CLIENTSTATEMENTID"
  Public CLIENTTYPEID As String = "CLIENTTYPEID"
  Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
  Public DIRECTDEBITSCHEDULETYPENAME As String = "DIRECTDEBITSCHEDULETYPENAME"
  Public ISNOTSENT As String = "ISNOTSENT"
  Public ISSENT As String = "ISSENT"
  Public RECEIPTTOTAL As String = "RECEIPTTOTAL"
  Public SALETOTAL As String = "SALETOTAL"
  Public STATEMENTBALANCE As String = "STATEMENTBALANCE"
  Public STATEMENTDATE As String = "STATEMENTDATE"
  Public STATEMENTNOTEXT As String = "STATEMENTNOTEXT"
  Public FILTERDIRECTDEBITSCHEDULETYPEID As String = "FILTERDIRECTDEBITSCHEDULETYPEID"
  Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
  Public ISWWAGENCY As String = "ISWWAGENCY"
  Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"
  Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
  Public LASTSALELOCATIONID As String = "LASTSALELOCATIONID"
  Public LASTSALELOCATIONNAME As String = "LASTSALELOCATIONNAME"
  Public HASPOSITIVESTATEMENTBALANCE As String = "HASPOSITIVESTATEMENTBALANCE"
  Public HASSTATEMENTCONTACT As String = "HASSTATEMENTCONTACT"
End Module
End Namespace
