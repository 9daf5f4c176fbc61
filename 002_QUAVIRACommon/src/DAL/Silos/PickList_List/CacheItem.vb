' Holds one pick-list query: its six filter values, the procedure parameters built from them, and
' the result table from Framework.CacheItem. API.Get caches instances as they are fetched. It then
' calls ApplyLinq to give each caller a new item filtered in memory, leaving the cached table
' untouched.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PickList_List
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property FromLocationID As Int32?
    Public Property IsUnconfirmed As Boolean
    Public Property PickListRef As String
    Public Property ToLocationID As Int32?

    ''' <summary>
    ''' Built again on each read from the current filter values, always as six input parameters in
    ''' the same order.
    ''' </summary>
    Public ReadOnly Property SQLParameters As Generic.List(Of SqlClient.SqlParameter)
        Get
            Return New Generic.List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, FromLocationID),
                ParameterHelper.CreateParameter("IsUnconfirmed", SqlDbType.Bit, ParameterDirection.Input, IsUnconfirmed),
                ParameterHelper.CreateParameter("PickListRef", SqlDbType.VarChar, ParameterDirection.Input, PickListRef),
                ParameterHelper.CreateParameter("ToLocationID", SqlDbType.Int, ParameterDirection.Input, ToLocationID)
            }
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim param As New Generic.List(Of SqlClient.SqlParameter)
            param.AddRange(SQLParameters)
            Return param
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(
        DateFrom As Date?,
        DateTo As Date?,
        FromLocationID As Int32?,
        IsUnconfirmed As Boolean,
        PickListRef As String,
        ToLocationID As Int32?
    )
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.FromLocationID = FromLocationID
        Me.IsUnconfirmed = IsUnconfirmed
        Me.PickListRef = PickListRef
        Me.ToLocationID = ToLocationID
    End Sub

    Public Function ApplyLinq(
        FromLocationID As Int32?,
        IsUnconfirmed As Boolean,
        PickListRef As String,
        ToLocationID As Int32?
    ) As CacheItem

        ' The constructor copies this entry's filters, then the With block overrides the four
        ' local filters with the caller's. So only DateFrom and DateTo come from the cached entry,
        ' and MasterData is set below.
        Dim cacheItem As New CacheItem(DateFrom, DateTo, Me.FromLocationID, Me.IsUnconfirmed, Me.PickListRef, Me.ToLocationID) With {
            .FromLocationID = FromLocationID,
            .IsUnconfirmed = IsUnconfirmed,
            .PickListRef = PickListRef,
            .ToLocationID = ToLocationID,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' Each clause keeps every row when its filter is Nothing or False. PickListRef
                ' compares upper-cased text and treats a null column as an empty string, so a
                ' request for "pl-7" keeps a row holding "PL-7".
                rows = (From row As DataRow In MasterData
                                Where ((cacheItem.FromLocationID Is Nothing OrElse (row.Field(Of Int32?)(Fields.FROMLOCATIONID) = cacheItem.FromLocationID)) _
                                    AndAlso ((Not cacheItem.IsUnconfirmed) OrElse (cacheItem.IsUnconfirmed AndAlso row.Field(Of Boolean)(Fields.ISUNCONFIRMED))) _
                                    AndAlso ((cacheItem.PickListRef Is Nothing OrElse (cacheItem.PickListRef IsNot Nothing AndAlso If(row.Field(Of String)(Fields.PICKLISTREF), "").ToUpper() = cacheItem.PickListRef.ToUpper()))) _
                                    AndAlso ((cacheItem.ToLocationID Is Nothing OrElse (row.Field(Of Int32?)(Fields.TOLOCATIONID) = cacheItem.ToLocationID))) _
                                )
                                Select row)
                ' The query runs lazily; ToList forces it inside the Try, so an error from a
                ' column value is wrapped with the silo name.
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for PickList_List", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows match, an empty Clone
            ' keeps the columns instead.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                cacheItem.MasterData = rows.CopyToDataTable
            Else
                cacheItem.MasterData = MasterData.Clone
            End If
        Else
            cacheItem.MasterData = MasterData.Copy
        End If

        Return cacheItem
    End Function
End Class
End Namespace
