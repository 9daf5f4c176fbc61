' Runs the stored procedure usp_Permissions_ProcessDBUserPassword_IsCurrent with no parameters and
' returns a ProcResult that records the outcome instead of throwing. Execute opens a Connection
' with the credentials given to the constructor and attaches Proc_InfoMessage, so server info
' messages collect in _infoMessage while the procedure runs. The Finally block then copies those
' messages into the result, detaches the handler, clears the related silo caches through
' CacheExpiry and closes the connection. The outer Finally hides the hourglass on every return
' path.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.DBUserPassword_IsCurrent
Public Class API
    ''' <summary>
    ''' Set once in the constructor; every Execute call opens its connection with these values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced by a new builder at the start of each Execute, so messages from an earlier call do
    ''' not carry over; Proc_InfoMessage appends to whichever builder is current.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

#Region "Properties"

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBUserPassword_IsCurrent"

    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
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
    ''' Errors raised while connecting or running the procedure are caught and handed to Finalise,
    ''' with a SqlException in a different argument slot from other exceptions, so callers inspect
    ''' the returned ProcResult rather than catching.
    ''' </summary>
    Public Function Execute() As ProcResult
        Dim parameters = New List(Of SqlClient.SqlParameter)   ' No parameters,
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            Dim ProcResult As New ProcResult With {
                .ProcName = "usp_Permissions_ProcessDBUserPassword_IsCurrent",
                .RootName = "DBUserPassword_IsCurrent",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
                }
            ' With no callback assigned, the null-conditional call does nothing; the matching
            ' HideDALHourGlass sits in the outer Finally, so it runs even if a later step throws.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim sqlCommand As New SqlClient.SqlCommand
            ' Taken before the connection opens, so the start point passed to Finalise comes
            ' before connecting.
            Dim startTicks As Int64 = Date.Now.Ticks
            Try
                _infoMessage = New Text.StringBuilder
                ' OpenConn reports failure through its return value; throwing here sends that
                ' failure to the general Catch, so it ends up in the ProcResult like any other
                ' error.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                sqlCommand.Connection = conn.Conn
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUserPassword_IsCurrent)
                sqlCommand.CommandText = ProcResult.ProcName
                sqlCommand.Parameters.AddRange(parameters.ToArray)
                ' Attached before ExecuteNonQuery so that messages the procedure raises while
                ' running are captured.
                AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                sqlCommand.ExecuteNonQuery()

                ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                ProcResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ProcResult.Information = _infoMessage
                ' Connection is only assigned after OpenConn succeeds, so this check avoids
                ' dereferencing Nothing when the open failed.
                If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs in Finally, so the related caches are cleared after a failed call as well
                ' as a successful one.
                DBUserPassword_IsCurrent.CacheExpiry.ExpireProcessRelatedCache()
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
