' Describes one cached result of the BondedPickList_List query. It holds the filter values that
' become stored-procedure parameters, and it can derive a narrower cached result in memory. A
' caller sets the filters through the constructor or the properties, then reads SQLParameters to
' run the query, and the loaded rows are kept in the inherited MasterData. ApplyLinq keeps this
' item's date range, swaps in new non-date filters, filters the MasterData rows against them, and
' returns a separate CacheItem with the same cache settings.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedPickList_List
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property BondedPickListTypeID As Integer?
    Public Property ClientID As Integer?
    Public Property FromLocationID As Integer?
    Public Property IsUnconfirmed As Boolean
    Public Property ToLocationID As Integer?
    Public Property BondedPickListRef As String

    ''' <summary>
    ''' Built fresh on each read, with one input parameter per filter in a fixed order, so adding to
    ''' the returned list does not change the item.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
            parameters.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
            parameters.Add(ParameterHelper.CreateParameter("BondedPickListTypeID", SqlDbType.Int, ParameterDirection.Input, BondedPickListTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, FromLocationID))
            parameters.Add(ParameterHelper.CreateParameter("IsUnconfirmed", SqlDbType.Bit, ParameterDirection.Input, IsUnconfirmed))
            parameters.Add(ParameterHelper.CreateParameter("ToLocationID", SqlDbType.Int, ParameterDirection.Input, ToLocationID))
            parameters.Add(ParameterHelper.CreateParameter("BondedPickListRef", SqlDbType.VarChar, ParameterDirection.Input, BondedPickListRef))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            ' Returns a new list holding the SqlParameter objects that a fresh SQLParameters read
            ' builds.
            Return New List(Of SqlParameter)(SQLParameters)
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal BondedPickListTypeID As Integer?, ByVal ClientID As Integer?, ByVal FromLocationID As Integer?, ByVal IsUnconfirmed As Boolean, ByVal ToLocationID As Integer?, ByVal BondedPickListRef As String)
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.BondedPickListTypeID = BondedPickListTypeID
        Me.ClientID = ClientID
        Me.FromLocationID = FromLocationID
        Me.IsUnconfirmed = IsUnconfirmed
        Me.ToLocationID = ToLocationID
        Me.BondedPickListRef = BondedPickListRef
    End Sub

    ''' <summary>
    ''' Only the date range comes from this item, and the dates are not applied to the rows here, so
    ''' the result holds rows already loaded for that range. Every other filter is replaced by the
    ''' arguments, even when an argument is Nothing.
    ''' </summary>
    Public Function ApplyLinq(ByVal BondedPickListTypeID As Integer?, ByVal ClientID As Integer?, ByVal FromLocationID As Integer?, ByVal IsUnconfirmed As Boolean, ByVal ToLocationID As Integer?, ByVal BondedPickListRef As String) As CacheItem
        Dim result As New CacheItem(Me.DateFrom, Me.DateTo, Me.BondedPickListTypeID, Me.ClientID, Me.FromLocationID, Me.IsUnconfirmed, Me.ToLocationID, Me.BondedPickListRef)
        result.BondedPickListTypeID = BondedPickListTypeID
        result.ClientID = ClientID
        result.FromLocationID = FromLocationID
        result.IsUnconfirmed = IsUnconfirmed
        result.ToLocationID = ToLocationID
        result.BondedPickListRef = BondedPickListRef
        ' The inherited cache settings are copied so the derived item reports the same ID, expiry,
        ' procedure and root names as its source.
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing filter matches every row. A set integer filter is compared with a
                ' nullable row value, so a row whose column is null gives Nothing and is dropped:
                ' with ClientID = 5, only rows with CLIENTID 5 remain. When IsUnconfirmed is True,
                ' only unconfirmed rows are kept; when it is False, all rows are kept. The
                ' reference match ignores case, and a null row reference counts as an empty
                ' string.
                rows = From row In MasterData
                       Where (
                           (result.BondedPickListTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.BONDEDPICKLISTTYPEID) = result.BondedPickListTypeID) AndAlso
                           (result.ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID) AndAlso
                           (result.FromLocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.FROMLOCATIONID) = result.FromLocationID) AndAlso
                           (((Not (result.IsUnconfirmed = True AndAlso (result.IsUnconfirmed <> row.Field(Of Boolean)(Fields.ISUNCONFIRMED)))))) AndAlso
                           (result.ToLocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.TOLOCATIONID) = result.ToLocationID) AndAlso
                           ((result.BondedPickListRef Is Nothing) OrElse (If(row.Field(Of String)(Fields.BONDEDPICKLISTREF), "").ToUpper = result.BondedPickListRef.ToUpper))
                       )
                       Select (row)
                ' The query is deferred, so ToList runs it here, and any cast or column error is
                ' raised inside the Try and wrapped.
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for BondedPickList_List", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches the result gets
            ' a Clone of MasterData, which has the same columns and zero rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone()
            End If
        Else
            ' Copy duplicates both the schema and the rows, so the result does not share a table
            ' with this item.
            result.MasterData = MasterData.Copy()
        End If
        Return result
    End Function
End Class
End Namespace
