' Holds one cached Movement_BrokingStock result with its three nullable filters. It turns those
' filters into stored-procedure parameters and can narrow a cached table to a later request.
' API.Get creates instances from request filters, caches the ones it loads, and calls ApplyLinq on
' the chosen one, so each caller gets its own filtered copy.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Movement_BrokingStock
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Nothing means no restriction on that column, both in the procedure call and in ApplyLinq.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property LocationID As Integer?
    Public Property ProductID As Integer?

    ''' <summary>
    ''' Builds a new list on every read: three Int input parameters in ClientID, LocationID,
    ''' ProductID order, with Nothing values passed through to ParameterHelper.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' A copy of SQLParameters, so it always holds three entries and the filtering branch of
    ''' ApplyLinq runs.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientID As Integer?, LocationID As Integer?, ProductID As Integer?)
        Me.ClientID = ClientID
        Me.LocationID = LocationID
        Me.ProductID = ProductID
    End Sub

    Public Function ApplyLinq(ClientID As Integer?, LocationID As Integer?, ProductID As Integer?) As CacheItem

        ' The constructor's values are overwritten with the request's filters; for example, a
        ' cached item for ClientID 5 asked for ClientID 5 and ProductID 9 returns ProductID 9.
        Dim result As New CacheItem(Me.ClientID, Me.LocationID, Me.ProductID)
        result.ClientID = ClientID
        result.LocationID = LocationID
        result.ProductID = ProductID
        ' Copies the cache metadata but not MasterData, which is built below.
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        'Linq Execution
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim qry As IEnumerable(Of DataRow)
            Try
                ' ToList runs the query inside this Try, so a filter error is wrapped.
                qry = From row In MasterData Where
                                (Not result.ClientID.HasValue OrElse row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID) _
                 AndAlso
                                (Not result.LocationID.HasValue OrElse row.Field(Of Integer?)(Fields.LOCATIONID) = result.LocationID) _
                 AndAlso
                                (Not result.ProductID.HasValue OrElse row.Field(Of Integer?)(Fields.PRODUCTID) = result.ProductID)
                Select row
                qry = qry.ToList()
            Catch ex As Exception
                ' Wraps any filtering failure, such as a column named in Fields that the table
                ' lacks.
                Throw New Exception("Linq filtering exception for Movement_BrokingStock", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows match, the schema is
            ' cloned with no rows instead.
            If qry IsNot Nothing AndAlso qry.Count > 0 Then
                result.MasterData = qry.CopyToDataTable
            Else
                'No Results
                result.MasterData = MasterData.Clone
            End If
        Else
            ' Copy includes both rows and schema, so the caller does not share the cached table.
            result.MasterData = MasterData.Copy
        End If

        Return result
    End Function


End Class
End Namespace
