Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceImport_Tag

    ''' <summary>
    ''' Saves WooCommerce import tags through a stored procedure and keeps a list of cache entries
    ''' keyed by id, which the default property checks.
    ''' </summary>
    Public Class API

#Region " Fields "

        ''' <summary>
        ''' Set only in the constructor; each Save call opens a new connection with these
        ''' credentials.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Cache "

        ''' <summary>
        ''' Holds the cache items for this root. CacheExists needs at least one entry with the id.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "WooCommerceImport_Tag"

        ''' <summary>
        ''' As the Default property, an instance can be indexed directly, so api(5) returns whether
        ''' any cache entry has id 5.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Scans the whole list, so it returns False on an empty list, and an id held by
                ' several entries still counts as present.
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
        ''' Every failure is reported through the returned ProcResult, not thrown, so callers must
        ''' check it.
        ''' </summary>
        Public Function Save(ByVal TagName As String, ByVal WooCommerceTagID As Integer?) As Framework.ProcResult

            ' The same list is given to the ProcResult and to the command, so the ProcResult holds
            ' the very parameter objects the procedure writes the ID back into.
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' Set before the Try, so the activity time moves forward even when the save fails.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                parameters.Add(ParameterHelper.CreateParameter("TagName", SqlDbType.VarChar, ParameterDirection.Input, TagName))
                ' InputOutput: the procedure must write back the tag ID. A null output becomes a
                ' failed ProcResult.
                parameters.Add(ParameterHelper.CreateParameter("WooCommerceTagID", SqlDbType.Int, ParameterDirection.InputOutput, WooCommerceTagID))
                Dim procResult As Framework.ProcResult = New Framework.ProcResult With
                {
                                                              .ProcName = "usp_SaveWooCommerceImport_Tag",
                                                              .RootName = "WooCommerceImport_Tag",
                                                              .Parameters = parameters,
                                                              .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE
                                                        }
                ' The ?. makes this a no-op when no hourglass handler is attached.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As Framework.Connection = New Framework.Connection
                ' Taken before opening, so the timing includes connecting.
                Dim startTicks As Long = Date.Now.Ticks
                Try
                    ' A failed open becomes an ordinary Exception, which the generic Catch below
                    ' records in the ProcResult.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    Dim cmd As SqlCommand = New SqlCommand With
                    {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveWooCommerceImport_Tag),
                        .CommandText = procResult.ProcName
                    }

                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    If cmd.Parameters("@WooCommerceTagID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for WooCommerceTagID")
                    End If
                    ' The ID the procedure wrote back becomes the ProcResult's ReturnValue.
                    procResult.ReturnValue = CType(cmd.Parameters("@WooCommerceTagID").Value, Integer?)

                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' This Catch must stay above the generic one because SqlException derives from
                    ' Exception; SQL errors go into a different Finalise argument than other
                    ' errors.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally

                    ' Clears the export tag cache even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    ' Runs in the Finally, so the connection is closed and disposed on success and
                    ' on every failure path.
                    conn.Dispose()

                End Try
                ' Returned only after one of the three Finalise calls has recorded the outcome and
                ' timing.
                Return procResult

            Finally

                ' The outer Finally hides the hourglass even if something in the inner Finally,
                ' such as the cache expiry, throws.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
