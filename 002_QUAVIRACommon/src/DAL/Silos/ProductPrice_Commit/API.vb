Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductPrice_Commit

  ''' <summary>
  ''' Contains the methods to help interact with the database for all returning type procs based on a the product price commit.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)

    Friend Property CacheName As String = "ProductPrice_Commit"


    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Any()
      End Get
    End Property


    ''' <summary>
    ''' Creates a new instance of the <see cref="API"/> object.
    ''' </summary>
    ''' <param name="appDbCredentials"></param>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Executes the ProductPrice_Commit process against the database.
    ''' </summary>
    Public Function Execute() As ProcResult
      ' Stays empty because the proc takes no parameters and commits whatever price changes are
      ' already staged.
      Dim SQLParameters As New Generic.List(Of SqlClient.SqlParameter)
      Dim webUserName As String = Nothing
      ' Set on entry, so a call that fails still counts as activity.
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        ' Built before the inner Try so that every catch can finalise and return it.
        Dim result As New ProcResult With {
          .ProcName = "usp_ProcessProductPrice_Commit",
          .RootName = "ProductPrice_Commit",
          .Parameters = SQLParameters,
          .ProcType = Constants.Enums.ProcType.PROCESS
        }
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As New SqlClient.SqlCommand
        ' Taken before the connection opens, so the elapsed time passed to Finalise includes
        ' opening it.
        Dim startTicks As Long = Date.Now.Ticks
        Try
          _infoMessage = New Text.StringBuilder
          ' open the connection
          If Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
            ' Caught by the general catch below, so a failed open comes back inside the result
            ' instead of escaping Execute.
            Throw New Exception(conn.ConnectionError)
          End If
          ' set up the stored procedure call
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProductPrice_Commit)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(SQLParameters.ToArray)
          ' Attached before the proc runs, so every server message it raises ends up in
          ' Information.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' execute the proc
          cmd.ExecuteNonQuery()
          ' finalise
          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
          ' return it with the exception details
          result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          ' return it with the exception details
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          result.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Runs in Finally, so caches are cleared even when the open or the proc failed.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If

          conn.Dispose()
        End Try

        Return result

      Finally
        ' Outer Finally hides the hourglass on every exit, including when building the result
        ' throws.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function


    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
