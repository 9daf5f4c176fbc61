' Runs usp_ProcessDBUserProduct_Add with a ProductID and an IsUserProduct flag and returns a
' ProcResult that records the outcome instead of throwing. Execute builds the two parameters,
' opens a Connection with the credentials given to the constructor, and collects server info
' messages in _infoMessage through Proc_InfoMessage while the procedure runs. The Finally block
' copies those messages into the result, detaches the handler, clears the product caches through
' CacheExpiry and closes the connection. The outer Finally hides the hourglass on every return
' path.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.DBUserProduct_Add
Public Class API
    ''' <summary>
    ''' Set once in the constructor; every Execute opens its connection with these values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced by a new builder at the start of each Execute; Proc_InfoMessage appends to
    ''' whichever builder is current.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

#Region "Properties"

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBUserProduct_Add"

    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' A ProductID of Nothing is passed to CreateParameter as it is; IsUserProduct defaults to
    ''' False.
    ''' </summary>
    Public Function Execute(Optional ProductID As Integer? = Nothing, Optional IsUserProduct As Boolean = False) As ProcResult
        Dim parameters = New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' These parameters are built outside the inner Try, so an error here is not turned
            ' into a ProcResult: it reaches the caller, with the hourglass still hidden by the
            ' outer Finally.
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("IsUserProduct", SqlDbType.Bit, ParameterDirection.Input, IsUserProduct))
            Dim ProcResult As New ProcResult With {
                .ProcName = "usp_ProcessDBUserProduct_Add",
                .RootName = "DBUserProduct_Add",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
                }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim sqlCommand As New SqlClient.SqlCommand
            Dim startTicks As Int64 = Date.Now.Ticks
            Try
                ' Reset before connecting, so the Information in the result holds only this call's
                ' messages.
                _infoMessage = New Text.StringBuilder
                ' A failed OpenConn becomes an exception so that the general Catch records it in
                ' the ProcResult.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                sqlCommand.Connection = conn.Conn
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDBUserProduct_Add)
                sqlCommand.CommandText = ProcResult.ProcName
                sqlCommand.Parameters.AddRange(parameters.ToArray)
                ' Attached before ExecuteNonQuery so that messages raised during the procedure are
                ' captured.
                AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                sqlCommand.ExecuteNonQuery()

                ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                ProcResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Assigned in Finally, so a failed call still carries the messages collected
                ' before it failed.
                ProcResult.Information = _infoMessage
                ' Connection is only set after a successful open; the check avoids dereferencing
                ' Nothing when the open failed.
                If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs on success and failure alike, so the product caches are cleared after every
                ' attempt.
                DBUserProduct_Add.CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return ProcResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region "Private procedures"

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
