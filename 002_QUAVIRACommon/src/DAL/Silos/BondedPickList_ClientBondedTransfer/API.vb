Imports QUAVIRA.Common.DAL.Framework

Imports QUAVIRA.Common.DAL.Constants.Enums

Imports QUAVIRA.Common.Helpers

Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Silos.BondedPickList_ClientBondedTransfer

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace DAL.Silos.BondedPickList_ClientBondedTransfer
    ''' <summary>
    ''' Process records in the client bonded transfer table, based on a bonded product pick list, and insert bonded stock sale details,
    ''' bonded stock purchase vouchers, and update the current stock quantities for individual bond and product combinations.
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Credentials may be Nothing when built by code generation. They are read inside the inner
        ''' Try, so a missing value comes back in the ProcResult instead of being thrown.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)

        Friend Property CacheName As String = "BondedPickList_ClientBondedTransfer"

        Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>Initialises a new instance of the Silos.BondedPickList_ClientBondedTransfer.API class.</summary>
        ''' <param name="appDbCredentials">Application database credentials.</param>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            ' the appDbCredentials variable will be null when object built by code generation. When initiated by a user, the credentials must be supplied.
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>Process records in the client bonded transfer table, based on a bonded product pick list, and insert bonded stock sale details, bonded stock purchase vouchers, and update the current stock quantities for individual bond and product combinations.</summary>
        ''' <param name="BondedPickListID">Primary key of the bonded product pick list record.</param>
        Public Function Execute(
         Optional ByVal BondedPickListID As Int32? = Nothing
         ) As ProcResult


            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' add parameters
                parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))


                ' execute proc
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_ProcessBondedPickList_ClientBondedTransfer",
                    .RootName = "BondedPickList_ClientBondedTransfer",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                ' Taken before opening the connection, so the recorded duration includes connect
                ' time (ticks are 100 ns; 10,000,000 per second).
                Dim startTicks As Int64 = DateTime.Now.Ticks

                Try
                    _infoMessage = New StringBuilder
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_ClientBondedTransfer)
                        .CommandText = procResult.ProcName
                        .Parameters.AddRange(parameters.ToArray())

                        ' Attach Proc_InfoMessage event to capture the debug messages from the stored procedure
                        ' Must be attached before ExecuteNonQuery to catch PRINT output. It must
                        ' also be removed in Finally because it hangs on the connection.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        .ExecuteNonQuery()
                    End With

                    ' obtain the output parameter after the command has been executed
                    procResult.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    ' Keep SqlException ahead of Exception, or database errors fall into the
                    ' general branch.
                    procResult.Finalise(webUserName, startTicks, , , sqlEx)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Append debug information messages
                    procResult.Information = _infoMessage
                    ' Delete the attached event so that it will not impact other events
                    If cmd.Connection IsNot Nothing Then
                        ' Connection stays Nothing when opening failed, since it is assigned only
                        ' after a successful open.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs after failures too, so related caches are cleared after every attempted
                    ' run.
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' close connection
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try


        End Function
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            ' This handler is for debug purpose, which get the PRINTed message in stored procedure 
            ' and appends it into a Stringbuilder
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
