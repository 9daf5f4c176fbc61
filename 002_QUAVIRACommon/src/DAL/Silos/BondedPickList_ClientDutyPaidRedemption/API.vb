' Runs the stored procedure usp_ProcessBondedPickList_ClientDutyPaidRedemption and reports the
' outcome in a ProcResult instead of throwing. Execute opens a connection with the credentials
' given to the constructor and collects the server's info messages through Proc_InfoMessage into
' _infoMessage. Whatever the outcome, it detaches the handler, expires the related caches and
' closes the connection.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList_ClientDutyPaidRedemption
Public Class API

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)

    Friend Property CacheName As String = "BondedPickList_ClientDutyPaidRedemption"

    ''' <summary>
    ''' This is the default property, so instance(id) tests whether the ID is cached. Any stops at
    ''' the first match.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Any())
        End Get
    End Property

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Private _infoMessage As Text.StringBuilder

    ''' <summary>
    ''' SQL errors and other errors raised inside the inner Try go into Finalise rather than being
    ''' thrown, so the caller has to check the returned ProcResult.
    ''' </summary>
    Public Function Execute(Optional ByVal BondedPickListID As Integer? = Nothing) As Framework.ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            parameters.Add(Helpers.ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))

            Dim procResult = New Framework.ProcResult() With
                    {
                        .ProcName = "usp_ProcessBondedPickList_ClientDutyPaidRedemption",
                        .RootName = "BondedPickList_ClientDutyPaidRedemption",
                        .Parameters = parameters,
                        .ProcType = Constants.Enums.ProcType.PROCESS
                    }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim connection As New Framework.Connection()
            Dim sqlCommand As New SqlClient.SqlCommand()
            ' Ticks are taken before the connection opens, so the elapsed time passed to Finalise
            ' includes the time spent opening it.
            Dim startTicks As Int64 = DateTime.Now.Ticks

            Try

                _infoMessage = New Text.StringBuilder
                ' A failed open is turned into an exception that carries ConnectionError, and the
                ' general Catch records it.
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                sqlCommand.Connection = connection.Conn
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_ClientDutyPaidRedemption)
                sqlCommand.CommandText = procResult.ProcName

                sqlCommand.Parameters.AddRange(parameters.ToArray())

                ' The handler is attached before the procedure runs, so PRINT and low-severity
                ' messages raised during the run are collected.
                AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                sqlCommand.ExecuteNonQuery()
                procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

            Finally
                ' This is set in Finally, so any messages collected before a failure are still
                ' returned.
                procResult.Information = _infoMessage
                ' The Connection stays Nothing when OpenConn failed, so there is no handler to
                ' remove in that case.
                If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' The caches are expired even when the procedure failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If connection IsNot Nothing Then connection.CloseConn()
                connection.Dispose()

            End Try

            Return procResult

        Finally

            ' The hourglass shown above is hidden on every exit path, including exceptions raised
            ' outside the inner Try.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub

End Class
End Namespace
