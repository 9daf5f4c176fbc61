' Saves one sales order delivery address through the usp_SaveSalesOrder_DeliveryAddress stored
' procedure and reports the outcome in a ProcResult instead of throwing. Save builds the SQL
' parameters and opens a connection with the credentials given to the constructor. It then runs
' the procedure and reads SalesOrderID back from its InputOutput parameter. Success and each
' caught failure both go through ProcResult.Finalise, and save-related cache expiry runs in a
' Finally block after every attempt. Each instance also holds its own cache list, named
' SalesOrder_DeliveryAddress, which CacheExists searches by ID.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.SalesOrder_DeliveryAddress
Public Class API
    ' Class incorporates DB layer functions and cache
    ' This class incorporates the DB Save function and the Caching system
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Starts empty in the constructor; within this class only CacheExists reads it.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. Each
    ''' call scans the whole list.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Stores the credentials for every later Save; each Save opens and closes its own connection
    ''' with them.
    ''' </summary>
    Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)

        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "SalesOrder_DeliveryAddress"
        _appDbCredentials = appDbCredentials

    End Sub

#Region "Save"

    ''' <summary>
    ''' SalesOrderID is the only InputOutput parameter, and the value the procedure returns for it
    ''' becomes ProcResult.ReturnValue on success.
    ''' </summary>
    Public Function Save(Address1 As String, Address2 As String, Address3 As String, Country As String, County As String, Postcode As String, SalesOrderID As Integer?, Town As String) As ProcResult

        'Updates the base table SalesOrder_DeliveryAddress

        Dim parameters As New List(Of SqlClient.SqlParameter)
        ' Never assigned, so Finalise always receives Nothing for the user name.
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        ' The outer Try is there so that the hourglass is hidden even when building the parameters
        ' throws before the inner block is reached.
        Try

            parameters.Add(ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
            parameters.Add(ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
            parameters.Add(ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
            parameters.Add(ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, ParameterDirection.Input, Country))
            parameters.Add(ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
            parameters.Add(ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, ParameterDirection.Input, Postcode))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
            parameters.Add(ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))

            Dim procResult As New ProcResult With
                {
                    .ProcName = "usp_SaveSalesOrder_DeliveryAddress",
                    .RootName = "SalesOrder_DeliveryAddress",
                    .Parameters = parameters,
                    .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE
            }

            If Not RENNONOR.ShowDALHourGlass Is Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                ' A failed open is turned into an exception so that the generic Catch below
                ' records it in the result instead of letting it reach the caller.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd = New SqlClient.SqlCommand With
                        {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrder_DeliveryAddress),
                            .CommandText = procResult.ProcName
                        }
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                ' A procedure that completes without setting SalesOrderID is treated as a failure
                ' and reaches Finalise through the generic Catch.
                If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderID")
                procResult.ReturnValue = cmd.Parameters("@SalesOrderID").Value

                procResult.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlClient.SqlException
                ' SqlException is caught before Exception because it is the narrower type; the two
                ' are passed to Finalise in different argument positions.
                procResult.Finalise(webUserName, startTicks, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, , ex)
            Finally
                ' Runs after success and failure alike, so the caches are expired even when
                ' nothing was saved.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' Errors raised inside the inner Try come back here inside the result, so callers must
            ' inspect it rather than rely on catching exceptions.
            Return procResult

        Finally
            If Not RENNONOR.HideDALHourGlass Is Nothing Then RENNONOR.HideDALHourGlass.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
