' Cache entry for ClientPriceGroup reads, carrying the ClientID and ClientPriceGroupID filter
' values on top of the framework CacheItem. SQLParameters turns those values into procedure
' parameters. ApplyLinq derives a new entry from already cached MasterData by filtering rows in
' memory on ClientPriceGroupID, copying the source's cache metadata so that no database call is
' needed.
Imports Newtonsoft.Json.Linq

Namespace DAL.Silos.ClientPriceGroup
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Public Property ClientID As Integer?
        Public Property ClientPriceGroupID As Integer?

        Public ReadOnly Property SQLParameters() As List(Of System.Data.SqlClient.SqlParameter)
            Get
                ' A new list is built on each read, so callers may change it without affecting
                ' later reads. Both parameters are always added, and null IDs are passed through
                ' to CreateParameter.
                Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of System.Data.SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ClientID As Integer?, ClientPriceGroupID As Integer?)
            Me.ClientID = ClientID
            Me.ClientPriceGroupID = ClientPriceGroupID
        End Sub

        ''' <summary>
        ''' ClientID is copied but not filtered on, and a null ClientPriceGroupID keeps every row.
        ''' Example: MasterData with group IDs 1, 2, 2 filtered by 2 gives two rows, while 5 gives
        ''' an empty table with the same columns.
        ''' </summary>
        Public Function ApplyLinq(ClientPriceGroupID As Integer?) As CacheItem
            Dim newCacheItem As New CacheItem(ClientID, Me.ClientPriceGroupID)
            newCacheItem.ClientPriceGroupID = ClientPriceGroupID
            newCacheItem.CacheItemID = CacheItemID
            newCacheItem.CacheExpiryMins = CacheExpiryMins
            ' Copying ExpiryDateTime makes the filtered item expire together with the source it
            ' came from.
            newCacheItem.ExpiryDateTime = ExpiryDateTime
            newCacheItem.ProcName = ProcName
            newCacheItem.RootName = RootName
            newCacheItem.RootDisplayName = RootDisplayName
            newCacheItem.IsMaxRows = IsMaxRows
            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim results As IEnumerable(Of DataRow)
                Try
                    results = (From row In MasterData Where (newCacheItem.ClientPriceGroupID.HasValue = False OrElse row.Field(Of Integer?)(Fields.CLIENTPRICEGROUPID) = newCacheItem.ClientPriceGroupID) Select row)
                    ' ToList runs the deferred query inside the Try, so column or cast errors are
                    ' wrapped here rather than surfacing later.
                    results = results.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ClientPriceGroup", ex)
                End Try

                If Not results Is Nothing AndAlso results.Count > 0 Then
                    newCacheItem.MasterData = results.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone
                    ' instead, which keeps the schema without rows.
                    newCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                newCacheItem.MasterData = Me.MasterData.Copy
            End If
            Return newCacheItem
        End Function
    End Class
End Namespace
