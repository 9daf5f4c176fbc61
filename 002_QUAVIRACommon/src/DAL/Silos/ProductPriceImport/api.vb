' Saves one product price import row through the stored procedure usp_SaveProductPriceImport and
' reports the outcome as a ProcResult. API.Save builds typed SQL parameters, opens a connection
' from the credentials given at construction, runs the procedure and reads back the ProductPriceID
' output. Errors in the database step are stored in the result by Finalise instead of being
' thrown. After every attempt, CacheExpiry clears the cached lists of the valid and invalid import
' data-layer objects.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ProductPriceImport

    Public Class API
        Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' The list is held in a BlockingCollection, so it can be read and added to from several
        ''' threads.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ProductPriceImport"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Save(isValid As Boolean,
                              ErrorMessage As String,
                              RowNo As Integer?,
                              ItemPrice As Decimal?,
                              ProductPriceID As Integer?) As Framework.ProcResult
            Dim result As New Framework.ProcResult
            Dim parameters As New System.Collections.Generic.List(Of SqlParameter)
            ' Stays Nothing in this method and is passed as is to each Finalise call.
            Dim webUserName As String = Nothing
            ' The shared activity timestamp is updated before any parameter or database work, so
            ' even a failed save counts as activity.
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("isValid", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, isValid))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ErrorMessage", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, ErrorMessage))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("RowNo", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, RowNo))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ItemPrice", System.Data.SqlDbType.Money, System.Data.ParameterDirection.Input, ItemPrice))
                ' InputOutput: the value passed in goes to the procedure, and whatever the
                ' procedure writes back is read out after execution.
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductPriceID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, ProductPriceID))
                result = New QUAVIRA.Common.DAL.Framework.ProcResult With {.ProcName = "usp_SaveProductPriceImport",
                                                                      .RootName = "ProductPriceImport",
                                                          .Parameters = parameters,
                                                          .ProcType = Constants.Enums.ProcType.SAVE}

                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection()
                Dim cmd As SqlCommand
                ' Ticks are taken before the connection opens, so the time recorded by Finalise
                ' includes opening the connection.
                Dim startTicks = DateTime.Now.Ticks

                Try
                    ' A failed open becomes an exception carrying the connection's error text, so
                    ' it reaches the general catch and ends up in the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password()) Then Throw New System.Exception(conn.ConnectionError)

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductPriceImport), .CommandText = result.ProcName}

                    cmd.Parameters.AddRange(parameters.ToArray())
                    cmd.ExecuteNonQuery()

                    ' A DBNull output is treated as a failure. The throw is caught below, so the
                    ' caller gets a finalised result with the exception rather than an exception.
                    If cmd.Parameters("@ProductPriceID").Value Is System.DBNull.Value Then Throw New System.Exception("No value was returned for ProductPriceID")
                    result.ReturnValue = CType(cmd.Parameters("@ProductPriceID").Value, System.Nullable(Of Integer))
                    result.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' SqlException is caught first so it goes into a different Finalise argument
                    ' than other exceptions.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As System.Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    ' This runs whether the save succeeded or failed, so both import caches are
                    ' emptied after every attempt.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                ' The outer Finally hides the hourglass even if building the parameters throws
                ' before the inner Try.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try


        End Function

    End Class

    Public Class CacheExpiry
        ''' <summary>
        ''' Clears every cached item in the valid and invalid import lists, so the next reads of
        ''' these lists start with no cached items.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
