Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.BondedPickList_OurDutyPaidRedemption
    ''' <summary>
    ''' _infoMessage is replaced on each Execute, so two concurrent calls on one instance would
    ''' append to the same buffer.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "BondedPickList_OurDutyPaidRedemption"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>Executes the [usp_ProcessBondedPickList_OurDutyPaidRedemption] procedure and returns a <see cref="ProcResult"/></summary>
        Public Function Execute(Optional BondedPickListID As Integer? = Nothing) As ProcResult
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            ' The activity time is set before the call runs, so it is updated even when the call
            ' fails.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                'build parameters based on original types (input, data type defined by sql param context) & directions (by sql param context) for all parameters instead of just populating ones passed
                'need to get all parameters even if they are output as we defined it in the return base type / list
                parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))
                'create the result
                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessBondedPickList_OurDutyPaidRedemption",
                    .RootName = "BondedPickList_OurDutyPaidRedemption",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.PROCESS}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim Conn As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                Try
                    ' A new buffer is created before the handler is attached, so Information holds
                    ' only this call's server messages.
                    _infoMessage = New StringBuilder
                    ' A failure to open is thrown here so the general handler records it in the
                    ' result instead of letting it escape.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                    cmd.Connection = Conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_OurDutyPaidRedemption)
                    'set the procedure name and parameters 
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage ' Register to receive InfoMessage events (PRINT statements from the DB)
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    ' SqlException must be caught before Exception, or the general handler would
                    ' take it and it would be recorded in the other error slot.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Information is set even on failure, so it keeps any messages printed before
                    ' the error.
                    result.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Caches are expired whether the procedure succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                End Try
                Return result
            Finally
                ' The outer Finally hides the hourglass even if building the result throws.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub


    End Class

End Namespace
