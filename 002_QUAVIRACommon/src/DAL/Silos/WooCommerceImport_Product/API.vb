' Saves one product record through the usp_SaveWooCommerceImport_Product stored procedure and
' holds a cache list for this root. Save builds typed parameters, opens a connection with the
' credentials given to the constructor, runs the procedure and reads back the WooCommerceProductID
' output. It records success or failure on a ProcResult through Finalise. A Finally block then
' empties the export product cache and closes the connection. Exceptions raised inside the inner
' Try are handed to Finalise rather than rethrown there, and an outer Finally always hides the
' hourglass.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceImport_Product

    Public Class API

#Region " Fields "

        ''' <summary>
        ''' Set once in the constructor and used to open a fresh connection on every Save call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Cache "

        ''' <summary>
        ''' Holds the cache items for this root. CacheExists treats an id as present when at least
        ''' one entry has it.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "WooCommerceImport_Product"

        ''' <summary>
        ''' As the default property, api(id) is true when any cached item has that CacheItemID; it
        ''' scans the whole list on each call.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Any())
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Save "

        ''' <summary>
        ''' WooCommerceProductID is InputOutput: the caller's value is sent in, and the value the
        ''' procedure leaves in it becomes ReturnValue.
        ''' </summary>
        Public Function Save(ByVal [Name] As String, ByVal ProductText As String, ByVal SKU As String, ByVal [Status] As String, ByVal [Type] As String, ByVal WooCommerceProductID As Integer?) As Framework.ProcResult

            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            ' Stays Nothing throughout and is passed to every Finalise call.
            Dim webUserName As String = Nothing

            ' Stamped before any work, so it updates even when the save later fails.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                parameters.Add(ParameterHelper.CreateParameter("Name", SqlDbType.VarChar, ParameterDirection.Input, [Name]))
                parameters.Add(ParameterHelper.CreateParameter("ProductText", SqlDbType.VarChar, ParameterDirection.Input, ProductText))
                parameters.Add(ParameterHelper.CreateParameter("SKU", SqlDbType.VarChar, ParameterDirection.Input, SKU))
                parameters.Add(ParameterHelper.CreateParameter("Status", SqlDbType.VarChar, ParameterDirection.Input, [Status]))
                parameters.Add(ParameterHelper.CreateParameter("Type", SqlDbType.VarChar, ParameterDirection.Input, [Type]))
                parameters.Add(ParameterHelper.CreateParameter("WooCommerceProductID", SqlDbType.Int, ParameterDirection.InputOutput, WooCommerceProductID))
                Dim procResult As Framework.ProcResult = New Framework.ProcResult With
                {
                                                              .ProcName = "usp_SaveWooCommerceImport_Product",
                                                              .RootName = "WooCommerceImport_Product",
                                                              .Parameters = parameters,
                                                              .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE
                                                        }
                ' The null-conditional Invoke skips the call when no handler is assigned.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As Framework.Connection = New Framework.Connection
                ' Taken before the connection opens, so the time passed to Finalise includes
                ' connecting.
                Dim startTicks As Long = Date.Now.Ticks
                Try
                    ' A failed open becomes an exception, so the general Catch records it with the
                    ' connection's own error text.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    Dim cmd As SqlCommand = New SqlCommand With
                    {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveWooCommerceImport_Product),
                        .CommandText = procResult.ProcName
                    }

                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' The lookup by "@WooCommerceProductID" relies on the parameter carrying that
                    ' name. A DBNull output means the procedure set no id, and it is treated as a
                    ' failure.
                    If cmd.Parameters("@WooCommerceProductID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for WooCommerceProductID")
                    End If
                    procResult.ReturnValue = CType(cmd.Parameters("@WooCommerceProductID").Value, Integer?)

                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException is caught first so it reaches Finalise in its own argument
                    ' slot; any other exception goes in the slot before it.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally

                    ' Runs in Finally, so the export product cache is emptied after every save
                    ' attempt, whether it succeeded or failed, and before the connection is
                    ' closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try
                ' Returned after the inner Finally. Callers learn the outcome from procResult, not
                ' from an exception.
                Return procResult

            Finally

                ' Hides the hourglass even if building the parameters throws before the inner Try
                ' is reached.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
